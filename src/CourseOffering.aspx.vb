' Manages which courses are offered at which level and semester. The pickers and the offerings
' grid are filled once on first load. After that, each button or grid event writes to
' course_offerings and rebinds the grid through LoadOfferings. A course/level/semester triple is
' kept unique by a COUNT(*) check before each insert or update, which leaves out the row being
' edited. hfOfferingId carries the form's mode between postbacks: 0 means a save inserts, and any
' other value updates that offering. Each successful write is followed by LogAction and a status
' message shown through ShowMessage.
Imports System
Imports MySql.Data.MySqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports NursingSchoolSystem.NursingSchoolSystem.Utilities

Public Class CourseOffering
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, before any list is loaded or any event
        ' handler acts.
        AuthGuard.Protect()

        ' Lists are bound only on the first request. On postbacks the dropdowns and grid keep
        ' their items through view state, and rebinding here would replace the user's selections
        ' before btnSave_Click reads them.
        If Not IsPostBack Then
            LoadDropdowns()
            LoadOfferings()
        End If
    End Sub

    ' ==============================================================================================================
    ' LOAD ALL DROPDOWNS
    ' ==============================================================================================================
    Private Sub LoadDropdowns()

        ' All three lists share one connection, so each reader is closed before the next query
        ' runs, because a MySqlConnection allows only one open data reader at a time.
        Using con As MySqlConnection = DatabaseHelper.GetConnection()

            ' Courses
            Dim cmdCourse As New MySqlCommand(
                "SELECT course_id, course_code, course_title, is_clinical FROM courses ORDER BY course_code", con)
            Using rdrCourse As MySqlDataReader = cmdCourse.ExecuteReader()
                ddlCourse.DataSource = rdrCourse
                ddlCourse.DataTextField = "course_code"
                ddlCourse.DataValueField = "course_id"
                ddlCourse.DataBind()
            End Using
            ' The placeholder is inserted after DataBind because binding replaces the item list.
            ' Its value "0" is the sentinel btnSave_Click rejects as nothing chosen.
            ddlCourse.Items.Insert(0, New ListItem("--Select Course--", "0"))

            ' Levels
            Dim cmdLevel As New MySqlCommand(
                "SELECT level_id, level_name FROM levels", con)
            Using rdrLevel As MySqlDataReader = cmdLevel.ExecuteReader()
                ddlLevel.DataSource = rdrLevel
                ddlLevel.DataTextField = "level_name"
                ddlLevel.DataValueField = "level_id"
                ddlLevel.DataBind()
            End Using
            ddlLevel.Items.Insert(0, New ListItem("--Select Level--", "0"))

            ' Semesters
            Dim cmdSemester As New MySqlCommand(
                "SELECT semester_id, semester_name FROM semesters", con)
            ddlSemester.DataSource = cmdSemester.ExecuteReader()
            ddlSemester.DataTextField = "semester_name"
            ddlSemester.DataValueField = "semester_id"
            ddlSemester.DataBind()
            ddlSemester.Items.Insert(0, New ListItem("--Select Semester--", "0"))

        End Using
    End Sub

    ' ==============================================================================================================
    ' SAVE COURSE ASSIGNMENT (NEW OR UPDATE)
    ' ==============================================================================================================
    Protected Sub btnSave_Click(sender As Object, e As EventArgs)
        ' A save is stopped with a warning, before any connection is opened, if any of the three
        ' lists is still on its "0" placeholder.
        If ddlCourse.SelectedValue = "0" Or ddlLevel.SelectedValue = "0" Or ddlSemester.SelectedValue = "0" Then
            ShowMessage("All fields are required.", "warning")
            Exit Sub
        End If

        ' The hidden field decides the mode: 0 inserts a new offering, and a positive id updates
        ' that offering.
        Dim offeringId As Integer = Convert.ToInt32(hfOfferingId.Value)

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            ' Check for duplicate assignment
            Dim cmdCheck As New MySqlCommand("
                SELECT COUNT(*) FROM course_offerings 
                WHERE course_id=@course AND level_id=@level AND semester_id=@sem
                " & If(offeringId > 0, " AND offering_id<>@offeringId", ""), con)
            ' The exclusion clause is appended only in update mode, so the offering does not count
            ' as its own duplicate. For example, re-saving offering 7 with its unchanged course,
            ' level and semester matches only row 7, which is filtered out, giving 0. @offeringId
            ' is added in both modes but is referenced only when the clause is present.
            cmdCheck.Parameters.AddWithValue("@course", ddlCourse.SelectedValue)
            cmdCheck.Parameters.AddWithValue("@level", ddlLevel.SelectedValue)
            cmdCheck.Parameters.AddWithValue("@sem", ddlSemester.SelectedValue)
            cmdCheck.Parameters.AddWithValue("@offeringId", offeringId)
            Dim exists As Integer = Convert.ToInt32(cmdCheck.ExecuteScalar())
            ' On a duplicate the method exits without rebinding the grid, and the form keeps its
            ' selections and mode.
            If exists > 0 Then
                ShowMessage("This course is already assigned to the selected level & semester.", "danger")
                Exit Sub
            End If

            If offeringId = 0 Then
                ' INSERT NEW OFFERING
                Dim cmdInsert As New MySqlCommand("
                    INSERT INTO course_offerings (course_id, level_id, semester_id)
                    VALUES(@course,@level,@sem)", con)
                cmdInsert.Parameters.AddWithValue("@course", ddlCourse.SelectedValue)
                cmdInsert.Parameters.AddWithValue("@level", ddlLevel.SelectedValue)
                cmdInsert.Parameters.AddWithValue("@sem", ddlSemester.SelectedValue)
                cmdInsert.ExecuteNonQuery()

                ' The log text uses the course list's display text, which is the course_code bound
                ' in LoadDropdowns.
                LogAction("Assigned new course offering: " & ddlCourse.SelectedItem.Text)
                ShowMessage("Course assigned successfully.", "success")
            Else
                ' UPDATE EXISTING OFFERING
                Dim cmdUpdate As New MySqlCommand("
                    UPDATE course_offerings 
                    SET course_id=@course, level_id=@level, semester_id=@sem
                    WHERE offering_id=@offeringId", con)
                cmdUpdate.Parameters.AddWithValue("@course", ddlCourse.SelectedValue)
                cmdUpdate.Parameters.AddWithValue("@level", ddlLevel.SelectedValue)
                cmdUpdate.Parameters.AddWithValue("@sem", ddlSemester.SelectedValue)
                cmdUpdate.Parameters.AddWithValue("@offeringId", offeringId)
                cmdUpdate.ExecuteNonQuery()

                LogAction("Updated course offering ID " & offeringId)
                ShowMessage("Course offering updated successfully.", "success")

                ' Reset hidden ID and button text
                hfOfferingId.Value = "0"
                ' Resetting hfOfferingId to 0 along with the button caption puts the form back
                ' into insert mode, so the next save adds an offering instead of overwriting this
                ' one.
                btnSave.Text = "Assign Course"
            End If

        End Using
        ' Reached only after a successful insert or update; rebinding shows the change in the
        ' grid.
        LoadOfferings()
    End Sub



    ' ==============================================================================================================
    ' LOAD COURSE OFFERINGS
    ' ==============================================================================================================
    Private Sub LoadOfferings()
        ' The inner joins drop any offering whose course, level or semester row no longer exists,
        ' so such offerings are not listed. Rows are ordered by level id, then semester id, then
        ' course code. The edit, update and delete handlers read offering_id, course_id, level_id
        ' and semester_id from the grid's DataKeys, so these columns must stay in the select.
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("
                SELECT co.offering_id, c.course_id, c.course_code, c.course_title, c.is_clinical,
                       l.level_id, l.level_name, s.semester_id, s.semester_name
                FROM course_offerings co
                INNER JOIN courses c ON co.course_id=c.course_id
                INNER JOIN levels l ON co.level_id=l.level_id
                INNER JOIN semesters s ON co.semester_id=s.semester_id
                ORDER BY l.level_id, s.semester_id, c.course_code", con)

            gvOfferings.DataSource = cmd.ExecuteReader()
            gvOfferings.DataBind()
        End Using
    End Sub
    ''' <summary>
    ''' EditIndex is set and the grid rebound first, so the chosen row is rendered from its edit
    ''' template. Only after that do Rows(e.NewEditIndex) and FindControl return the edit dropdowns.
    ''' Each dropdown is then filled from its own table and preselected with the row's current id
    ''' from DataKeys.
    ''' </summary>
    Protected Sub gvOfferings_RowEditing(sender As Object, e As GridViewEditEventArgs)
        gvOfferings.EditIndex = e.NewEditIndex
        'WE LOAD OFFERING BEFORE ROW IS RENDERED
        LoadOfferings()
        Dim row As GridViewRow = gvOfferings.Rows(e.NewEditIndex)

        ' ========================
        ' Course Dropdown
        ' ========================
        Dim ddlCoursesEdit As DropDownList = DirectCast(row.FindControl("ddlCourseEdit"), DropDownList)

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            ' Unlike the main form, the edit lists get no "0" placeholder, so RowUpdating has
            ' nothing to reject and does no required-field check.
            Dim cmdCourse As New MySqlCommand("SELECT course_id, course_code FROM courses ORDER BY course_code", con)

            ddlCoursesEdit.DataSource = cmdCourse.ExecuteReader()
            ddlCoursesEdit.DataTextField = "course_code"
            ddlCoursesEdit.DataValueField = "course_id"
            ddlCoursesEdit.DataBind()
        End Using

        ' Set selected value (VERY IMPORTANT)
        ddlCoursesEdit.SelectedValue =
        gvOfferings.DataKeys(e.NewEditIndex)("course_id").ToString()

        ' ========================
        ' Level Dropdown
        ' ========================
        Dim ddlLevelsEdit As DropDownList = DirectCast(row.FindControl("ddlLevelEdit"), DropDownList)

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmdLevel As New MySqlCommand("SELECT level_id, level_name FROM levels", con)

            ddlLevelsEdit.DataSource = cmdLevel.ExecuteReader()
            ddlLevelsEdit.DataTextField = "level_name"
            ddlLevelsEdit.DataValueField = "level_id"
            ddlLevelsEdit.DataBind()
        End Using

        ddlLevelsEdit.SelectedValue =
        gvOfferings.DataKeys(e.NewEditIndex)("level_id").ToString()

        ' ========================
        ' Semester Dropdown
        ' ========================
        Dim ddlSemestersEdit As DropDownList = DirectCast(row.FindControl("ddlSemesterEdit"), DropDownList)

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmdSemester As New MySqlCommand("SELECT semester_id, semester_name FROM semesters", con)

            ddlSemestersEdit.DataSource = cmdSemester.ExecuteReader()
            ddlSemestersEdit.DataTextField = "semester_name"
            ddlSemestersEdit.DataValueField = "semester_id"
            ddlSemestersEdit.DataBind()
        End Using

        ddlSemestersEdit.SelectedValue =
        gvOfferings.DataKeys(e.NewEditIndex)("semester_id").ToString()
    End Sub

    ''' <summary>
    ''' EditIndex -1 puts no row in edit mode. Rebinding renders every row from its item template
    ''' again and discards unsaved edits.
    ''' </summary>
    Protected Sub gvOfferings_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs)
        gvOfferings.EditIndex = -1
        LoadOfferings()
    End Sub
    ''' <summary>
    ''' The row's edit dropdowns still hold the values the user posted back, because Page_Load does
    ''' not rebind on postback before this handler reads them. The offering id comes from that row's
    ''' DataKeys.
    ''' </summary>
    Protected Sub gvOfferings_RowUpdating(sender As Object, e As GridViewUpdateEventArgs)
        Dim offeringId As Integer =
                Convert.ToInt32(gvOfferings.DataKeys(e.RowIndex)("offering_id"))

        Dim row As GridViewRow = gvOfferings.Rows(e.RowIndex)

        Dim ddlCoursesEdit As DropDownList =
                DirectCast(row.FindControl("ddlCourseEdit"), DropDownList)

        Dim ddlLevelsEdit As DropDownList =
                DirectCast(row.FindControl("ddlLevelEdit"), DropDownList)

        Dim ddlSemestersEdit As DropDownList =
                DirectCast(row.FindControl("ddlSemesterEdit"), DropDownList)

        Using con As MySqlConnection = DatabaseHelper.GetConnection()

            ' Duplicate check
            Dim cmdCheck As New MySqlCommand("
                SELECT COUNT(*) FROM course_offerings 
                WHERE course_id=@course AND level_id=@level AND semester_id=@sem AND offering_id<>@offeringId", con)

            ' This duplicate check always leaves out the edited offering itself, as update mode
            ' does in btnSave_Click.
            cmdCheck.Parameters.AddWithValue("@course", ddlCoursesEdit.SelectedValue)
            cmdCheck.Parameters.AddWithValue("@level", ddlLevelsEdit.SelectedValue)
            cmdCheck.Parameters.AddWithValue("@sem", ddlSemestersEdit.SelectedValue)
            cmdCheck.Parameters.AddWithValue("@offeringId", offeringId)

            Dim exists As Integer = Convert.ToInt32(cmdCheck.ExecuteScalar())

            If exists > 0 Then
                ' The row stays in edit mode here, because EditIndex is reset only after a
                ' successful update.
                ShowMessage("Duplicate assignment exists.", "danger")
                Exit Sub
            End If

            ' Update query
            Dim cmdUpdate As New MySqlCommand("
                UPDATE course_offerings
                SET course_id=@course, level_id=@level, semester_id=@sem
                WHERE offering_id=@offeringId", con)

            cmdUpdate.Parameters.AddWithValue("@course", ddlCoursesEdit.SelectedValue)
            cmdUpdate.Parameters.AddWithValue("@level", ddlLevelsEdit.SelectedValue)
            cmdUpdate.Parameters.AddWithValue("@sem", ddlSemestersEdit.SelectedValue)
            cmdUpdate.Parameters.AddWithValue("@offeringId", offeringId)

            cmdUpdate.ExecuteNonQuery()

            LogAction("Updated course offering ID " & offeringId)
            ShowMessage("Course offering updated successfully.", "success")

        End Using

        ' Edit mode is left before rebinding, so the refreshed grid shows the saved values in
        ' read-only rows.
        gvOfferings.EditIndex = -1
        LoadOfferings()
    End Sub

    ' ==============================================================================================================
    ' DELETE COURSE OFFERING
    ' ==============================================================================================================
    Protected Sub gvOfferings_RowDeleting(sender As Object, e As GridViewDeleteEventArgs)
        ' The id comes from DataKeys, not from cell text. The delete runs as soon as this handler
        ' is called, and it is logged afterwards.
        Dim offeringId As Integer = Convert.ToInt32(gvOfferings.DataKeys(e.RowIndex)("offering_id"))

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmdDelete As New MySqlCommand("DELETE FROM course_offerings WHERE offering_id=@id", con)
            cmdDelete.Parameters.AddWithValue("@id", offeringId)
            cmdDelete.ExecuteNonQuery()

            LogAction("Deleted course offering ID " & offeringId)
            ShowMessage("Course offering deleted.", "success")
        End Using

        LoadOfferings()
    End Sub

    ' ==============================================================================================================
    ' AUDIT LOG
    ' ==============================================================================================================
    Private Sub LogAction(actionText As String)
        ' Writes one audit row on its own connection after the main change has already run, so a
        ' logging failure does not undo that change. The user id comes from the session and the
        ' address from the request. The machine name is that of the server running this code.
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("
                INSERT INTO activity_logs(user_id, action, ip_address, machine_name)
                VALUES(@uid,@action,@ip,@machine)", con)
            cmd.Parameters.AddWithValue("@uid", Session("USER_ID"))
            cmd.Parameters.AddWithValue("@action", actionText)
            cmd.Parameters.AddWithValue("@ip", Request.UserHostAddress)
            cmd.Parameters.AddWithValue("@machine", Environment.MachineName)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' ==============================================================================================================
    ' MESSAGE DISPLAY
    ' ==============================================================================================================
    Private Sub ShowMessage(msg As String, type As String)
        ' type becomes the suffix of the alert CSS class; for example, "danger" yields class
        ' 'alert alert-danger'. msg is placed into the HTML as given.
        litMessage.Text = $"<div class='alert alert-{type}'>{msg}</div>"
    End Sub

End Class
