' Code-behind for a user administration page. It lists users with their roles in a GridView, adds
' users, edits a user's role and active flag inline, deletes users, and resets passwords through a
' modal. Each action opens its own connection from DatabaseHelper.GetConnection, records an
' activity_logs row through LogAction, and then calls LoadUsers so the grid shows the database's
' current state. The session ROLE decides whether SuperAdmin accounts are listed or editable.
' Feedback reaches the browser as toastr or modal scripts registered for the next render.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data
Imports MySql.Data.MySqlClient
Imports NursingSchoolSystem.NursingSchoolSystem.Utilities

Public Class UsersManagement
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The guard runs first, so anonymous requests are redirected before any query. Roles and users
    ''' bind only on the first request, because rebinding on postbacks would discard the grid's edit
    ''' state and the selected values that the event handlers read.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        AuthGuard.Protect()

        If Not IsPostBack Then
            LoadRoles()
            LoadUsers()
        End If
    End Sub

    ' ---------------- Load Roles into DropDownList ----------------
    Private Sub LoadRoles()
        ' The reader binds straight to ddlRole, so DataBind must consume it before Using closes
        ' the connection.
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("SELECT role_id, role_name FROM roles", con)
            Dim dr As MySqlDataReader = cmd.ExecuteReader()

            ddlRole.DataSource = dr
            ddlRole.DataTextField = "role_name"
            ddlRole.DataValueField = "role_id"
            ddlRole.DataBind()
        End Using
    End Sub

    ' ---------------- Load Users with Roles ----------------
    Private Sub LoadUsers()
        ' A missing ROLE compares as an empty string, which differs from SuperAdmin, so such
        ' callers also get the filter below.
        Dim loggedInRole As String = Session("ROLE")
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim sql As String = "SELECT u.user_id, u.full_name, u.username, u.is_active, u.role_id, r.role_name FROM users u INNER JOIN roles r ON u.role_id = r.role_id"
            ' Hide SuperAdmin from other roles
            If loggedInRole <> "SuperAdmin" Then
                sql &= " WHERE r.role_name <> 'SuperAdmin'"
            End If

            Dim cmd As New MySqlCommand(sql, con)
            ' The row handlers read user_id and role_id from DataKeys by name, so the grid's
            ' DataKeyNames must include both.
            gvUsers.DataSource = cmd.ExecuteReader()
            gvUsers.DataBind()
        End Using
    End Sub

    ' ---------------- Add New User ----------------
    Protected Sub btnAddUser_Click(sender As Object, e As EventArgs)
        ' Both fields are trimmed before comparing, and the trimmed text is what gets hashed, so
        ' surrounding spaces never become part of a password.
        If txtPassword.Text.Trim() <> txtConfirmPassword.Text.Trim() Then
            toastrError("Passwords do not match!")
            Return
        End If

        Dim hashedPassword As String = ComputeHash(txtPassword.Text.Trim())

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("INSERT INTO users (full_name, username, password_hash, role_id) VALUES (@name,@username,@pass,@role)", con)
            cmd.Parameters.AddWithValue("@name", txtFullName.Text.Trim())
            cmd.Parameters.AddWithValue("@username", txtUsername.Text.Trim())
            cmd.Parameters.AddWithValue("@pass", hashedPassword)
            cmd.Parameters.AddWithValue("@role", ddlRole.SelectedValue)
            cmd.ExecuteNonQuery()
        End Using

        ' CInt turns a missing session entry into 0 rather than throwing, so such a log row would
        ' carry user 0.
        LogAction(CInt(Session("user_id")), $"Added new user '{txtFullName.Text.Trim()}' with username '{txtUsername.Text.Trim()}'.")
        ' An exception above skips everything from here on, so the form is cleared and success is
        ' reported only after the insert completes.
        LoadUsers()
        txtFullName.Text = ""
        txtUsername.Text = ""
        txtPassword.Text = ""
        txtConfirmPassword.Text = ""
        toastrSuccess("User added successfully!")
    End Sub

    ' ---------------- Hash Password ----------------
    Private Function ComputeHash(password As String) As String
        ' Each call returns a different string for the same password, because the salt is random.
        Return PasswordHasher.HashPassword(password)
    End Function

    ' ---------------- GridView Edit / Update / Delete ----------------
    Protected Sub gvUsers_RowEditing(sender As Object, e As GridViewEditEventArgs)

        ' EditIndex must be set before LoadUsers, so that the rebind renders this row with its
        ' edit template; only then can FindControl locate ddlRoleEdit.
        gvUsers.EditIndex = e.NewEditIndex
        LoadUsers()
        Dim ddl As DropDownList = CType(gvUsers.Rows(e.NewEditIndex).FindControl("ddlRoleEdit"), DropDownList)

        ' Bind roles
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("SELECT role_id, role_name FROM roles", con)
            ddl.DataSource = cmd.ExecuteReader()
            ddl.DataTextField = "role_name"
            ddl.DataValueField = "role_id"
            ddl.DataBind()
        End Using

        ' Set current role
        ddl.SelectedValue = gvUsers.DataKeys(e.NewEditIndex).Values("role_id").ToString()

    End Sub

    ''' <summary>
    ''' Setting EditIndex to -1 and rebinding returns every row to its read-only template.
    ''' </summary>
    Protected Sub gvUsers_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs)
        gvUsers.EditIndex = -1
        LoadUsers()
    End Sub

    ''' <summary>
    ''' The edit controls still hold the user's choices, because Page_Load does not rebind on
    ''' postback. The method writes the role and active flag, logs them using the dropdown's display
    ''' text, leaves edit mode and rebinds.
    ''' </summary>
    Protected Sub gvUsers_RowUpdating(sender As Object, e As GridViewUpdateEventArgs)
        Dim userId = gvUsers.DataKeys(e.RowIndex).Values("user_id")
        Dim ddlRole As DropDownList = CType(gvUsers.Rows(e.RowIndex).FindControl("ddlRoleEdit"), DropDownList)
        Dim chkActive As CheckBox = CType(gvUsers.Rows(e.RowIndex).FindControl("chkActiveEdit"), CheckBox)

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("UPDATE users SET role_id=@role, is_active=@active WHERE user_id=@id", con)
            cmd.Parameters.AddWithValue("@role", ddlRole.SelectedValue)
            cmd.Parameters.AddWithValue("@active", chkActive.Checked)
            cmd.Parameters.AddWithValue("@id", userId)
            cmd.ExecuteNonQuery()
        End Using
        LogAction(CInt(Session("user_id")), $"Updated user_id {userId} - Role: {ddlRole.SelectedItem.Text}, Active: {chkActive.Checked}")

        gvUsers.EditIndex = -1
        LoadUsers()
        toastrSuccess("User updated successfully!")
    End Sub

    ''' <summary>
    ''' Deletes by the row's user_id key, logs the id, and rebinds; EditIndex is left as it was.
    ''' </summary>
    Protected Sub gvUsers_RowDeleting(sender As Object, e As GridViewDeleteEventArgs)
        Dim userId = gvUsers.DataKeys(e.RowIndex).Values("user_id")

        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("DELETE FROM users WHERE user_id=@id", con)
            cmd.Parameters.AddWithValue("@id", userId)
            cmd.ExecuteNonQuery()
        End Using
        LogAction(CInt(Session("user_id")), $"Deleted user_id {userId}")

        LoadUsers()
        toastrSuccess("User deleted successfully!")
    End Sub

    ' ---------------- Change Password ----------------
    Protected Sub btnChangePassword_Click(sender As Object, e As EventArgs)
        ' The sender must be a LinkButton whose CommandArgument carries the target user_id; CType
        ' throws for any other control.
        Dim btn As LinkButton = CType(sender, LinkButton)
        Dim userId As String = btn.CommandArgument
        ' The hidden field carries the id across to the later postback handled by
        ' btnSavePassword_Click.
        hfPasswordUserId.Value = userId
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "openModal", "$('#passwordModal').modal('show');", True)
    End Sub

    ''' <summary>
    ''' Targets the id that btnChangePassword_Click stored in hfPasswordUserId. In order, it
    ''' validates the two password entries, refuses SuperAdmin targets for callers who are not
    ''' SuperAdmin, stores a fresh salted hash, logs the change, rebinds the grid and closes the
    ''' modal.
    ''' </summary>
    Protected Sub btnSavePassword_Click(sender As Object, e As EventArgs)
        Dim userId As String = hfPasswordUserId.Value
        Dim newPass As String = txtNewPassword.Text.Trim()
        Dim confirmPass As String = txtConfirmNewPassword.Text.Trim()
        If newPass <> confirmPass Then
            toastrError("Passwords do not match!")
            Return
        End If
        ' SuperAdmin accounts are hidden from other roles (LoadUsers), so their passwords are too
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("SELECT r.role_name FROM users u INNER JOIN roles r ON u.role_id = r.role_id WHERE u.user_id=@id", con)
            cmd.Parameters.AddWithValue("@id", userId)
            ' AndAlso skips the query entirely for SuperAdmin callers. For an unknown id,
            ' ExecuteScalar yields Nothing, which Convert.ToString turns into an empty string.
            ' Such an id therefore passes this check, and the UPDATE below then matches no row.
            If Session("ROLE") <> "SuperAdmin" AndAlso Convert.ToString(cmd.ExecuteScalar()) = "SuperAdmin" Then
                toastrError("You cannot change a SuperAdmin password!")
                Return
            End If
        End Using
        Dim hashedPass As String = ComputeHash(newPass)
        Using con As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("UPDATE users SET password_hash=@pass WHERE user_id=@id", con)
            cmd.Parameters.AddWithValue("@pass", hashedPass)
            cmd.Parameters.AddWithValue("@id", userId)
            cmd.ExecuteNonQuery()
        End Using
        ' Only the target id is logged, never the password.
        LogAction(CInt(Session("user_id")), $"Changed password for user_id {userId}")
        LoadUsers()
        txtNewPassword.Text = ""
        txtConfirmNewPassword.Text = ""
        hfPasswordUserId.Value = ""
        ' Close modal
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeModal", "$('#passwordModal').modal('hide');", True)

        toastrSuccess("Password updated successfully!")
    End Sub

    ' ---------------- Toastr Alerts ----------------
    Private Sub toastrSuccess(msg As String)
        ' Both toastr helpers register under the key toastr, and a second registration with the
        ' same type and key is ignored, so at most one toast shows per request. Messages go
        ' unescaped inside single quotes, so callers pass literals without apostrophes.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "toastr", $"toastr.success('{msg}');", True)
    End Sub

    Private Sub toastrError(msg As String)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "toastr", $"toastr.error('{msg}');", True)
    End Sub

    ' ---------------- Log Activity ----------------
    Private Sub LogAction(userId As Integer, actionDesc As String)
        ' Unlike Logger.WriteLog, this does not catch failures, so a logging error surfaces after
        ' the main change has already been written. Here machine_name records the client's host
        ' name from the request.
        Using c As MySqlConnection = DatabaseHelper.GetConnection()
            Dim cmd As New MySqlCommand("INSERT INTO activity_logs (user_id, action, ip_address, machine_name) VALUES (@uid,@act,@ip,@host)", c)
            cmd.Parameters.AddWithValue("@uid", userId)
            cmd.Parameters.AddWithValue("@act", actionDesc)
            cmd.Parameters.AddWithValue("@ip", Request.UserHostAddress)
            cmd.Parameters.AddWithValue("@host", Request.UserHostName)
            cmd.ExecuteNonQuery()
        End Using
    End Sub


End Class
