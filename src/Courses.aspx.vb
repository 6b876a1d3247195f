' Lists courses and adds new ones for users whose role is in a fixed allow-list. Each request
' first passes AuthGuard.Protect and then AuthorizeAccess, which looks up the session user's role
' in the database and redirects any role not listed. The add handler validates the form and
' rejects an existing course code. It then inserts the course, logs the action, resets the form
' and rebinds the grid.
Imports System
Imports System.Linq
Imports MySql.Data.MySqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports NursingSchoolSystem.NursingSchoolSystem.Utilities

Public Class Courses
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Contains compares role names exactly and case-sensitively, so a stored role of "admin" would
    ''' not match "Admin".
    ''' </summary>
    Private ReadOnly AllowedRoles() As String =
    {"SuperAdmin", "Principal", "Academic_Head", "Admin", "Registrar"}

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        AuthGuard.Protect()
        ' The role is checked on every request, postbacks included, so a user whose role changes
        ' is redirected on their next click. Response.Redirect ends the request before any loading
        ' or event handler runs.
        AuthorizeAccess()

        If Not IsPostBack Then
            LoadCourses()
        End If
    End Sub

    ' ==============================================================================================================
    ' AUTHORIZE ACCESS BASED ON ROLE
    ' ==============================================================================================================
    Private Sub AuthorizeAccess()
        Dim role As String = GetCurrentUserRole()
        If Not AllowedRoles.Contains(role) Then
            Response.Redirect("Unauthorized.aspx")
        End If
    End Sub

    Private Function GetCurrentUserRole() As String
        ' Queries the role on each call instead of storing it in session. When no user row
        ' matches, ExecuteScalar returns no value and Convert.ToString gives text that is not an
        ' allowed role, so AuthorizeAccess redirects.
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Using cmd As New MySqlCommand("
                SELECT r.role_name
                FROM users u
                INNER JOIN roles r ON u.role_id = r.role_id
                WHERE u.user_id=@uid", con)
                cmd.Parameters.AddWithValue("@uid", Session("USER_ID"))
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' ==============================================================================================================
    ' LOAD COURSES
    ' ==============================================================================================================
    Private Sub LoadCourses()
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            ' is_clinical is turned into display text in SQL: 1 shows Yes, and anything else,
            ' including 0 or NULL, shows No.
            Using cmd As New MySqlCommand("
                SELECT course_code,
                       course_title,
                       default_credit_hour,
                       default_weeks,
                       CASE
                         WHEN is_clinical = 1 THEN 'Yes'
                         ELSE 'No'
                       END AS is_clinical
                FROM courses
                ORDER BY course_code", con)
                gvCourses.DataSource = cmd.ExecuteReader()
                gvCourses.DataBind()
            End Using
        End Using
    End Sub


    ' ==============================================================================================================
    ' ADD COURSE
    ' ==============================================================================================================
    Protected Sub btnAddCourse_Click(sender As Object, e As EventArgs)
        Dim courseCode As String = txtCourseCode.Text.Trim()
        Dim courseTitle As String = txtCourseTitle.Text.Trim()

        ' Code and title are trimmed first, so input made only of spaces counts as missing.
        If String.IsNullOrWhiteSpace(courseCode) OrElse String.IsNullOrWhiteSpace(courseTitle) Then
            ShowMessage("Course code and title are required.", "danger")
            Exit Sub
        End If

        Dim creditHour As Integer
        ' TryParse rejects empty or non-numeric text but accepts any Int32, including 0 or
        ' negative values.
        If Not Integer.TryParse(txtCreditHour.Text, creditHour) Then
            ShowMessage("Invalid credit hour.", "danger")
            Exit Sub
        End If

        Dim weeks As Integer
        If Not Integer.TryParse(txtWeeks.Text, weeks) Then
            ShowMessage("Invalid weeks value.", "danger")
            Exit Sub
        End If

        ' The clinical list's values must be text that Convert.ToBoolean accepts, such as "True"
        ' or "False"; any other value throws here.
        Dim isClinical As Boolean = Convert.ToBoolean(ddlClinical.SelectedValue)

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            ' Check for duplicate code
            Using checkCmd As New MySqlCommand("SELECT COUNT(*) FROM courses WHERE course_code=@code", con)
                ' An existing course code blocks the insert. Whether two codes match follows the
                ' database's own comparison rules for course_code.
                checkCmd.Parameters.AddWithValue("@code", courseCode)
                If Convert.ToInt32(checkCmd.ExecuteScalar()) > 0 Then
                    ShowMessage("Course code already exists.", "warning")
                    Exit Sub
                End If
            End Using

            ' Insert new course
            Using cmd As New MySqlCommand("
                INSERT INTO courses
                (course_code, course_title,
                 default_credit_hour, default_weeks,
                 is_clinical)
                VALUES(@code,@title,@ch,@weeks,@clinical)", con)
                cmd.Parameters.AddWithValue("@code", courseCode)
                cmd.Parameters.AddWithValue("@title", courseTitle)
                cmd.Parameters.AddWithValue("@ch", creditHour)
                cmd.Parameters.AddWithValue("@weeks", weeks)
                cmd.Parameters.AddWithValue("@clinical", isClinical)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Audit log
        LogAction("Added course: " & courseCode & " - " & courseTitle)

        ShowMessage("Course added successfully.", "success")

        ' Reset form
        ClearForm()
        ' Reached only after a successful insert; the log, message, form reset and rebind all
        ' follow it.
        LoadCourses()
    End Sub


    ' ==============================================================================================================
    ' AUDIT LOG
    ' ==============================================================================================================
    Private Sub LogAction(actionText As String)
        ' Same audit write as on the course offering page: the user from the session, the client
        ' address from the request, and the server's machine name.
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Using cmd As New MySqlCommand("
                INSERT INTO activity_logs
                (user_id, action, ip_address, machine_name)
                VALUES(@uid,@action,@ip,@machine)", con)
                cmd.Parameters.AddWithValue("@uid", Session("USER_ID"))
                cmd.Parameters.AddWithValue("@action", actionText)
                cmd.Parameters.AddWithValue("@ip", Request.UserHostAddress)
                cmd.Parameters.AddWithValue("@machine", Environment.MachineName)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' ==============================================================================================================
    ' CLEAR FORM
    ' ==============================================================================================================
    Private Sub ClearForm()
        txtCourseCode.Text = ""
        txtCourseTitle.Text = ""
        txtCreditHour.Text = ""
        ' Weeks goes back to 16 instead of blank, and the clinical list goes back to its first
        ' item, ready for the next entry.
        txtWeeks.Text = "16"
        ddlClinical.SelectedIndex = 0
    End Sub

    ' ==============================================================================================================
    ' MESSAGE DISPLAY
    ' ==============================================================================================================
    Private Sub ShowMessage(message As String, type As String)
        ' type selects the alert-* CSS class suffix, and message is placed into the HTML as given.
        litMessage.Text = $"<div class='alert alert-{type}'>{message}</div>"
    End Sub

End Class
