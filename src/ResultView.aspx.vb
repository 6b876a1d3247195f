Imports MySql.Data.MySqlClient
Imports System.Text

''' <summary>
''' Code-behind for the result lookup page: dropdowns are filled once, then a search builds the
''' report HTML into litReport, either for one chosen semester or for every semester in which the
''' student has results.
''' </summary>
Public Class ResultView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included, and AuthGuard.Protect is called before any
    ''' dropdown is loaded.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        NursingSchoolSystem.Utilities.AuthGuard.Protect()
        ' Dropdowns are bound only on the first request; on postback their items and the staff
        ' member's selections come back from view state, and rebinding here would reset the
        ' selections before btnSearch_Click reads them.
        If Not IsPostBack Then
            LoadSessions()
            LoadLevels()
            LoadSemesters()
        End If
    End Sub

    '===============================
    ' LOAD DROPDOWNS
    '===============================
    Private Sub LoadSessions()
        ' Sessions are sorted by descending id, so the highest session_id is listed first and is
        ' selected by default after binding.
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("SELECT session_id, session_name FROM academic_sessions ORDER BY session_id DESC", conn)
            ddlSession.DataSource = cmd.ExecuteReader()
            ddlSession.DataTextField = "session_name"
            ddlSession.DataValueField = "session_id"
            ddlSession.DataBind()
        End Using
    End Sub

    ''' <summary>
    ''' Levels are listed in ascending id order; the id is the value later passed to
    ''' GetSemesterBlock as levelId.
    ''' </summary>
    Private Sub LoadLevels()
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("SELECT level_id, level_name FROM levels ORDER BY level_id", conn)
            ddlLevel.DataSource = cmd.ExecuteReader()
            ddlLevel.DataTextField = "level_name"
            ddlLevel.DataValueField = "level_id"
            ddlLevel.DataBind()
        End Using
    End Sub

    ''' <summary>
    ''' Semesters follow the same pattern as levels: ascending id order, with the id as the value.
    ''' </summary>
    Private Sub LoadSemesters()
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("SELECT semester_id, semester_name FROM semesters ORDER BY semester_id", conn)
            ddlSemester.DataSource = cmd.ExecuteReader()
            ddlSemester.DataTextField = "semester_name"
            ddlSemester.DataValueField = "semester_id"
            ddlSemester.DataBind()
        End Using
    End Sub

    '===============================
    ' SEARCH BUTTON
    '===============================
    Protected Sub btnSearch_Click(sender As Object, e As EventArgs)

        ' A blank or whitespace-only index number stops here, so LoadStudentHeader never queries
        ' with an empty value.
        If String.IsNullOrWhiteSpace(txtMatric.Text) Then
            litReport.Text = "<div style='color:red;'>Enter an Index Number.</div>"
            Exit Sub
        End If

        ' LoadStudentHeader must run first because its result in lblMatric decides whether any
        ' report is built.
        LoadStudentHeader()

        ' An empty lblMatric means no student matched, because LoadStudentHeader clears it on a
        ' miss and has already put the not-found message in litReport.
        If lblMatric.Text = "" Then
            Exit Sub
        End If

        If chkFullTranscript.Checked Then
            GenerateFullTranscript()
        Else
            GenerateSingleSemester()
        End If

    End Sub

    '===============================
    ' LOAD STUDENT INFO
    '===============================
    Private Sub LoadStudentHeader()
        ' Reads the single student row matching the trimmed index number and fills the three
        ' header labels; when no row matches, the labels are blanked and only the error message is
        ' shown.
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()

            Dim cmd As New MySqlCommand("
                SELECT full_name, matric_no, admission_year
                FROM students
                WHERE matric_no = @matric", conn)

            cmd.Parameters.AddWithValue("@matric", txtMatric.Text.Trim())

            Using reader = cmd.ExecuteReader()
                If reader.Read() Then
                    lblName.Text = reader("full_name").ToString()
                    lblMatric.Text = reader("matric_no").ToString()
                    lblBatch.Text = reader("admission_year").ToString()
                Else
                    lblName.Text = ""
                    lblMatric.Text = ""
                    lblBatch.Text = ""
                    litReport.Text = "<div style='color:red;'>Student not found.</div>"
                End If
            End Using
        End Using
    End Sub

    '===============================
    ' SINGLE SEMESTER VIEW
    '===============================
    Private Sub GenerateSingleSemester()

        ' Produces one semester block from the three dropdown selections; each SelectedValue must
        ' be a number, since CInt converts it.
        Dim sb As New StringBuilder()

        sb.Append(GetSemesterBlock(
            CInt(ddlSession.SelectedValue),
            CInt(ddlLevel.SelectedValue),
            CInt(ddlSemester.SelectedValue)
        ))

        ' Setting litReport replaces any earlier report or message with this single block.
        litReport.Text = sb.ToString()

    End Sub

    '===============================
    ' FULL TRANSCRIPT VIEW
    '===============================
    Private Sub GenerateFullTranscript()

        Dim sb As New StringBuilder()

        ' Finds every distinct session, level and semester combination that has results for this
        ' student, then appends one block per combination.
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()

            Dim dt As New DataTable()

            ' The sort uses only level and semester, so if the same level and semester appear
            ' under two sessions, this query does not fix their relative order.
            Dim cmd As New MySqlCommand("
                SELECT DISTINCT r.session_id, co.level_id, co.semester_id
                FROM results r
                INNER JOIN students s ON r.student_id = s.student_id
                INNER JOIN course_offerings co ON r.offering_id = co.offering_id
                WHERE s.matric_no = @matric
                ORDER BY co.level_id, co.semester_id", conn)

            cmd.Parameters.AddWithValue("@matric", txtMatric.Text.Trim())

            Dim adapter As New MySqlDataAdapter(cmd)
            adapter.Fill(dt)

            ' Each GetSemesterBlock call opens its own connection and runs three queries while
            ' this connection is still inside its Using block.
            For Each row As DataRow In dt.Rows

                sb.Append(GetSemesterBlock(
                    CInt(row("session_id")),
                    CInt(row("level_id")),
                    CInt(row("semester_id"))
                ))

            Next

        End Using

        ' With no result rows, the StringBuilder stays empty, so litReport is cleared and no
        ' blocks are shown.
        litReport.Text = sb.ToString()

    End Sub

    '===============================
    ' BUILD SEMESTER BLOCK
    '===============================
    Private Function GetSemesterBlock(sessionId As Integer, levelId As Integer, semesterId As Integer) As String

        ' Builds one card for a session, level and semester: a title line, a course table, and a
        ' summary row shown only when semester_gpa has a matching record.
        Dim sb As New StringBuilder()

        Using conn As MySqlConnection = DatabaseHelper.GetConnection()

            '===============================
            ' GET SEMESTER TITLE
            '===============================
            Dim infoQuery As New MySqlCommand("
            SELECT l.level_name, sem.semester_name, s.session_name
            FROM levels l, semesters sem, academic_sessions s
            WHERE l.level_id = @level
              AND sem.semester_id = @semester
              AND s.session_id = @session", conn)

            infoQuery.Parameters.AddWithValue("@level", levelId)
            infoQuery.Parameters.AddWithValue("@semester", semesterId)
            infoQuery.Parameters.AddWithValue("@session", sessionId)

            Dim levelName As String = ""
            Dim semesterName As String = ""
            Dim sessionName As String = ""

            Using r = infoQuery.ExecuteReader()
                If r.Read() Then
                    levelName = r("level_name").ToString()
                    semesterName = r("semester_name").ToString()
                    sessionName = r("session_name").ToString()
                End If
            End Using

            sb.Append("<div class='card semester-block shadow-sm'>")
            ' With names "L", "S" and "X" the title reads "L - S (X)"; when the lookup finds
            ' nothing it reads " -  ()".
            sb.Append("<div class='semester-title'>" & levelName & " - " & semesterName & " (" & sessionName & ")</div>")
            sb.Append("<div class='card-body p-0'>")

            sb.Append("<div class='table-responsive'>")
            sb.Append("<table class='table table-striped courses-table mb-0'>")
            sb.Append("<thead class='table-light'><tr>")
            sb.Append("<th>Course Title</th>")
            sb.Append("<th>Course Code</th>")
            sb.Append("<th>CH</th>")
            sb.Append("<th>GP</th>")
            sb.Append("<th>Grade</th>")
            sb.Append("<th>TGP</th>")
            sb.Append("<th>Weeks</th>")
            sb.Append("</tr></thead>")
            sb.Append("<tbody>")

            '===============================
            ' COURSES
            '===============================
            Dim cmd As New MySqlCommand("
            SELECT c.course_code,
                   c.course_title,
                   r.credit_hour,
                   r.grade,
                   r.grade_point,
                   r.total_grade_point,
                   c.default_weeks
            FROM results r
            INNER JOIN students st ON r.student_id = st.student_id
            INNER JOIN course_offerings co ON r.offering_id = co.offering_id
            INNER JOIN courses c ON co.course_id = c.course_id
            WHERE st.matric_no = @matric
              AND r.session_id = @session
              AND co.level_id = @level
              AND co.semester_id = @semester
            ORDER BY c.course_code", conn)

            ' The student is matched again by the trimmed text box value, not by lblMatric, so
            ' each block uses the same value the search began with.
            cmd.Parameters.AddWithValue("@matric", txtMatric.Text.Trim())
            cmd.Parameters.AddWithValue("@session", sessionId)
            cmd.Parameters.AddWithValue("@level", levelId)
            cmd.Parameters.AddWithValue("@semester", semesterId)

            Using reader = cmd.ExecuteReader()
                ' One table row is written per result, in course code order; a semester with no
                ' results leaves only the header row.
                While reader.Read()
                    sb.Append("<tr>")
                    sb.Append("<td>" & reader("course_title").ToString() & "</td>")
                    sb.Append("<td>" & reader("course_code").ToString() & "</td>")
                    sb.Append("<td>" & reader("credit_hour").ToString() & "</td>")
                    sb.Append("<td>" & reader("grade_point").ToString() & "</td>")
                    sb.Append("<td>" & reader("grade").ToString() & "</td>")
                    sb.Append("<td>" & reader("total_grade_point").ToString() & "</td>")
                    sb.Append("<td>" & reader("default_weeks").ToString() & "</td>")
                    sb.Append("</tr>")
                End While
            End Using

            sb.Append("</tbody></table>")
            sb.Append("</div>")

            '===============================
            ' SUMMARY
            '===============================
            Dim summary As New MySqlCommand("
            SELECT total_credit_hours,
                   total_grade_points,
                   gpa,
                   cgpa,
                   sgpa_grade
            FROM semester_gpa sg
            INNER JOIN students st ON sg.student_id = st.student_id
            WHERE st.matric_no = @matric
              AND sg.session_id = @session
              AND sg.level_id = @level
              AND sg.semester_id = @semester", conn)

            summary.Parameters.AddWithValue("@matric", txtMatric.Text.Trim())
            summary.Parameters.AddWithValue("@session", sessionId)
            summary.Parameters.AddWithValue("@level", levelId)
            summary.Parameters.AddWithValue("@semester", semesterId)

            ' If no semester_gpa row exists for this student and period, the summary div is left
            ' out entirely and the card closes straight after the table.
            Using r = summary.ExecuteReader()
                If r.Read() Then
                    sb.Append("<div class='summary-card'>")

                    ' Each summary value is concatenated into the markup as returned by the
                    ' reader.
                    sb.Append("<span>Total CH: " & r("total_credit_hours") & "</span>")
                    sb.Append("<span>Total GP: " & r("total_grade_points") & "</span>")
                    sb.Append("<span>GPA: " & r("gpa") & "</span>")
                    sb.Append("<span>CGPA: " & r("cgpa") & "</span>")
                    sb.Append("<span>Class: " & r("sgpa_grade") & "</span>")

                    sb.Append("</div>")
                End If
            End Using

            ' These two closing tags match the card-body and card divs opened before the table,
            ' and they are written whether or not a summary was added.
            sb.Append("</div>") ' card-body
            sb.Append("</div>") ' card

        End Using

        Return sb.ToString()

    End Function

End Class
