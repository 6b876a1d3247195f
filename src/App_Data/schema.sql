-- Nursing School System database (MySQL / MariaDB). Loaded into an empty database.

CREATE TABLE roles (
    role_id INT AUTO_INCREMENT PRIMARY KEY,
    role_name VARCHAR(50) NOT NULL UNIQUE,
    description VARCHAR(255)
);

CREATE TABLE users (
    user_id INT AUTO_INCREMENT PRIMARY KEY,
    full_name VARCHAR(150) NOT NULL,
    username VARCHAR(50) NOT NULL,
    password_hash VARCHAR(255) NOT NULL,
    role_id INT NOT NULL,
    is_active TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE activity_logs (
    log_id INT AUTO_INCREMENT PRIMARY KEY,
    user_id INT,
    action TEXT,
    ip_address VARCHAR(64),
    machine_name VARCHAR(100),
    log_time DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The upload and ResultView use matric_no and full_name; ResultDAL and StudentDAL read the same
-- values as index_number and student_name.
CREATE TABLE students (
    student_id INT AUTO_INCREMENT PRIMARY KEY,
    matric_no VARCHAR(50) NOT NULL,
    full_name VARCHAR(150),
    admission_year VARCHAR(20),
    index_number VARCHAR(50) AS (matric_no) VIRTUAL,
    student_name VARCHAR(150) AS (full_name) VIRTUAL
);

CREATE TABLE courses (
    course_id INT AUTO_INCREMENT PRIMARY KEY,
    course_code VARCHAR(20) NOT NULL,
    course_title VARCHAR(150) NOT NULL,
    default_credit_hour INT NOT NULL,
    default_weeks INT NOT NULL DEFAULT 16,
    is_clinical TINYINT(1) NOT NULL DEFAULT 0
);

-- Maps a course alias used in the result sheets to its course.
CREATE TABLE course_aliases (
    alias_id INT AUTO_INCREMENT PRIMARY KEY,
    course_id INT NOT NULL,
    alias_name VARCHAR(50) NOT NULL
);

CREATE TABLE levels (
    level_id INT AUTO_INCREMENT PRIMARY KEY,
    level_name VARCHAR(50) NOT NULL
);

CREATE TABLE semesters (
    semester_id INT AUTO_INCREMENT PRIMARY KEY,
    semester_name VARCHAR(50) NOT NULL
);

CREATE TABLE academic_sessions (
    session_id INT AUTO_INCREMENT PRIMARY KEY,
    session_name VARCHAR(50) NOT NULL
);

-- ResultDAL names academic_sessions as sessions.
CREATE VIEW sessions AS SELECT session_id, session_name FROM academic_sessions;

CREATE TABLE course_offerings (
    offering_id INT AUTO_INCREMENT PRIMARY KEY,
    course_id INT NOT NULL,
    level_id INT NOT NULL,
    semester_id INT NOT NULL
);

-- The upload writes a result by offering_id; course_name, level_id and semester_id follow that
-- offering (set by the triggers below) and score is the grade point, for ResultDAL.
CREATE TABLE results (
    result_id INT AUTO_INCREMENT PRIMARY KEY,
    student_id INT NOT NULL,
    offering_id INT NOT NULL,
    session_id INT NOT NULL,
    credit_value DECIMAL(8,2),
    credit_hour DECIMAL(8,2),
    grade VARCHAR(10),
    grade_point DECIMAL(8,2),
    total_grade_point DECIMAL(8,2),
    uploaded_by INT,
    course_name VARCHAR(150),
    level_id INT,
    semester_id INT,
    score DECIMAL(8,2) AS (grade_point) VIRTUAL
);

CREATE TRIGGER results_offering_insert BEFORE INSERT ON results FOR EACH ROW
    SET NEW.course_name = (SELECT c.course_title FROM course_offerings co INNER JOIN courses c ON co.course_id = c.course_id WHERE co.offering_id = NEW.offering_id),
        NEW.level_id = (SELECT level_id FROM course_offerings WHERE offering_id = NEW.offering_id),
        NEW.semester_id = (SELECT semester_id FROM course_offerings WHERE offering_id = NEW.offering_id);

CREATE TRIGGER results_offering_update BEFORE UPDATE ON results FOR EACH ROW
    SET NEW.course_name = (SELECT c.course_title FROM course_offerings co INNER JOIN courses c ON co.course_id = c.course_id WHERE co.offering_id = NEW.offering_id),
        NEW.level_id = (SELECT level_id FROM course_offerings WHERE offering_id = NEW.offering_id),
        NEW.semester_id = (SELECT semester_id FROM course_offerings WHERE offering_id = NEW.offering_id);

CREATE TABLE semester_gpa (
    gpa_id INT AUTO_INCREMENT PRIMARY KEY,
    student_id INT NOT NULL,
    level_id INT NOT NULL,
    semester_id INT NOT NULL,
    session_id INT NOT NULL,
    total_credit_hours DECIMAL(8,2),
    total_grade_points DECIMAL(8,2),
    gpa DECIMAL(4,2),
    cgpa DECIMAL(4,2),
    sgpa_grade VARCHAR(50),
    updated_at DATETIME NULL,
    UNIQUE (student_id, level_id, semester_id, session_id)
);

CREATE TABLE transcripts (
    transcript_id INT AUTO_INCREMENT PRIMARY KEY,
    student_id INT NOT NULL,
    generated_at DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- What no page maintains.
INSERT INTO roles (role_name, description) VALUES
    ('SuperAdmin', 'Full access'), ('Principal', 'Principal'), ('Academic_Head', 'Academic head'),
    ('Admin', 'Administrator'), ('Registrar', 'Registrar');
INSERT INTO levels (level_name) VALUES ('Level 100'), ('Level 200'), ('Level 300');
INSERT INTO semesters (semester_name) VALUES ('First Semester'), ('Second Semester');
INSERT INTO academic_sessions (session_name) VALUES ('2024/2025'), ('2025/2026');
-- Signs in as superadmin / Admin@123.
INSERT INTO users (full_name, username, password_hash, role_id)
    SELECT 'System Administrator', 'superadmin', '100000:GqABYMHb7G3YQPKRHqsK8Q==:tkAMlFNt7q67ks/aS9Hbw1EXr+GliRkTEWhj+L9sEgw=', role_id
    FROM roles WHERE role_name = 'SuperAdmin';
