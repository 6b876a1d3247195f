Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

''' <summary>Result sheets and result rows that the results tests start from.</summary>
Public Module ResultsData

    Public Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    End Function

    ''' <summary>Adds a course, its sheet alias and its offering at the level and semester; returns the alias.</summary>
    Public Function AddOffering(levelId As Integer, semesterId As Integer, Optional title As String = Nothing) As String
        Dim alias_name = Unique("AL")
        Db.Scalar("INSERT INTO courses(course_code, course_title, default_credit_hour) VALUES(@p0, @p1, 3);
                   INSERT INTO course_aliases(course_id, alias_name) VALUES(LAST_INSERT_ID(), @p0);
                   INSERT INTO course_offerings(course_id, level_id, semester_id) SELECT course_id, @p2, @p3 FROM courses WHERE course_code=@p0",
                  alias_name, If(title, "Course " & alias_name), levelId, semesterId)
        Return alias_name
    End Function

    ''' <summary>
    ''' A sheet as the upload reads it: two title rows, the aliases in row 3, GR/CV/CH/GP under
    ''' each in row 4, then a student a row (index number, name, GR, CV, CH, GP per course, TGP,
    ''' TCRH, GPA, Class). Numbers are written as numeric cells.
    ''' </summary>
    Public Function Sheet(xls As Boolean, aliases As String(), ParamArray students As Object()()) As Byte()
        Dim book As IWorkbook = If(xls, New HSSFWorkbook(), CType(New XSSFWorkbook(), IWorkbook))
        Dim ws = book.CreateSheet("Results")
        ws.CreateRow(0).CreateCell(0).SetCellValue("SCHOOL OF NURSING")
        ws.CreateRow(1).CreateCell(0).SetCellValue("SEMESTER RESULTS")
        Dim aliasRow = ws.CreateRow(2)
        Dim header As New List(Of String) From {"INDEX NO", "NAME"}
        For i = 0 To aliases.Length - 1
            aliasRow.CreateCell(2 + 4 * i).SetCellValue(aliases(i))
            header.AddRange({"GR", "CV", "CH", "GP"})
        Next
        header.AddRange({"TGP", "TCRH", "GPA", "CLASS"})
        For r = 0 To students.Length
            Dim row = ws.CreateRow(3 + r)
            Dim values = If(r = 0, header.Cast(Of Object)().ToArray(), students(r - 1))
            For c = 0 To values.Length - 1
                If TypeOf values(c) Is String Then row.CreateCell(c).SetCellValue(CStr(values(c))) Else If values(c) IsNot Nothing Then row.CreateCell(c).SetCellValue(CDbl(values(c)))
            Next
        Next
        Using stream As New MemoryStream()
            book.Write(stream)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>Adds a student with one result and semester totals in each given (session, level, semester).</summary>
    Public Function AddStudentResults(name As String, ParamArray semesters As Integer()()) As String
        Dim matric = Unique("IDX")
        Db.Scalar("INSERT INTO students(matric_no, full_name, admission_year) VALUES(@p0, @p1, '2024')", matric, name)
        For Each s In semesters
            Dim alias_name = AddOffering(s(1), s(2), "Course L" & s(1) & "S" & s(2) & " " & matric)
            Db.Scalar("INSERT INTO results(student_id, offering_id, session_id, credit_hour, grade, grade_point, total_grade_point)
                       SELECT s.student_id, co.offering_id, @p2, 3, 'B+', 3.5, 10.5 FROM students s, course_offerings co
                       INNER JOIN courses c ON co.course_id=c.course_id WHERE s.matric_no=@p0 AND c.course_code=@p1;
                       INSERT INTO semester_gpa(student_id, level_id, semester_id, session_id, total_credit_hours, total_grade_points, gpa, cgpa, sgpa_grade)
                       SELECT student_id, @p3, @p4, @p2, 3, 10.5, 3.5, 3.5, 'Second Class Upper' FROM students WHERE matric_no=@p0",
                      matric, alias_name, s(0), s(1), s(2))
        Next
        Return matric
    End Function

End Module
