Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports System.Linq

''' <summary>
''' Role and user administration page: every request re-checks the caller's role, and the
''' SuperAdmin role is filtered out of every list and action for anyone who does not hold it.
''' </summary>
Public Class RoleManagement
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs before the button click handlers on a postback, so the access check here guards
    ''' every action. The lists are bound only on the first request; after that, view state
    ''' keeps them until a handler reloads them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        NursingSchoolSystem.Utilities.AuthGuard.Protect()
        AuthorizeAccess()
        If Not IsPostBack Then
            LoadUsers()
            LoadRoles()
            LoadLogs()
        End If
    End Sub

    ' ============================================================
    ' Authorization
    ' ============================================================
    Private Sub AuthorizeAccess()

        ' Response.Redirect with a single argument ends the request, so a missing session
        ' never reaches the role lookup below.
        If Session("USER_ID") Is Nothing Then
            Response.Redirect("Login.aspx")
        End If

        Dim currentRole = GetCurrentUserRole()

        ' Admin role included
        Dim allowedRoles = {"SuperAdmin", "Principal", "Academic_Head", "Admin"}

        ' Contains is an exact, case-sensitive match against the role name read from the
        ' database. Any role outside these four is sent away before any list or button handler
        ' runs.
        If Not allowedRoles.Contains(currentRole) Then
            Response.Redirect("Unauthorized.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Reads the signed-in user's role name by joining users to roles. Both AuthorizeAccess and
    ''' every read of CurrentUserRole call it afresh, so each check reflects the database at
    ''' that moment.
    ''' </summary>
    Private Function GetCurrentUserRole() As String

        Using con = DatabaseHelper.GetConnection()
            Using cmd As New MySqlCommand("
                SELECT r.role_name 
                FROM users u
                INNER JOIN roles r ON u.role_id = r.role_id
                WHERE u.user_id=@uid", con)

                cmd.Parameters.AddWithValue("@uid", Session("USER_ID"))

                ' ExecuteScalar returns the first column of the first row, and the user_id
                ' filter is expected to match a single user. With no row it returns Nothing,
                ' read as an empty role name, which no allowed list holds.
                Return Convert.ToString(cmd.ExecuteScalar())

            End Using
        End Using

    End Function

    ' ============================================================
    ' Load Users
    ' ============================================================
    Private Sub LoadUsers()

        ' Fills the user dropdown with active users only, showing full_name and posting back
        ' user_id.
        Using con = DatabaseHelper.GetConnection()

            Dim sql As String = "
            SELECT u.user_id, u.full_name
            FROM users u
            INNER JOIN roles r ON u.role_id = r.role_id
            WHERE u.is_active = 1"

            ' Exclude SuperAdmin unless current user is SuperAdmin
            If CurrentUserRole <> "SuperAdmin" Then
                ' Appended to the existing WHERE with AND. For a non-SuperAdmin, users who
                ' already hold SuperAdmin are never listed, so they cannot be picked for
                ' reassignment.
                sql &= " AND r.role_name <> 'SuperAdmin'"
            End If

            Using cmd As New MySqlCommand(sql, con)

                ' The reader is consumed by DataBind while the command and connection are
                ' still open, so binding must stay inside these Using blocks.
                ddlUsers.DataSource = cmd.ExecuteReader()
                ddlUsers.DataTextField = "full_name"
                ddlUsers.DataValueField = "user_id"
                ddlUsers.DataBind()

            End Using

        End Using

    End Sub

    ' ============================================================
    ' Load Roles
    ' ============================================================
    Private Sub LoadRoles()

        Using con = DatabaseHelper.GetConnection()

            Dim sql As String = "SELECT role_id, role_name FROM roles"

            If CurrentUserRole <> "SuperAdmin" Then
                ' This is the only clause, so it uses WHERE rather than AND. It keeps
                ' SuperAdmin out of the role dropdown that btnAssignRole_Click reads.
                sql &= " WHERE role_name <> 'SuperAdmin'"
            End If

            Using cmd As New MySqlCommand(sql, con)

                ddlRoles.DataSource = cmd.ExecuteReader()
                ddlRoles.DataTextField = "role_name"
                ddlRoles.DataValueField = "role_id"
                ddlRoles.DataBind()

            End Using

        End Using

    End Sub

    ' ============================================================
    ' Load Logs
    ' ============================================================
    Private Sub LoadLogs()

        Using con = DatabaseHelper.GetConnection()

            Dim sql As String = "
            SELECT 
                l.log_time,
                u.full_name,
                r.role_name,
                l.action,
                l.ip_address
            FROM activity_logs l
            LEFT JOIN users u ON l.user_id = u.user_id
            LEFT JOIN roles r ON u.role_id = r.role_id"

            ' If not SuperAdmin, hide SuperAdmin logs
            If CurrentUserRole <> "SuperAdmin" Then
                ' A NULL role name never satisfies the <> comparison. For non-SuperAdmins,
                ' this drops log rows whose user or role is missing from the LEFT JOINs, as
                ' well as SuperAdmin rows.
                sql &= " WHERE r.role_name <> 'SuperAdmin'"
            End If

            ' The limit applies after the filter, so a non-SuperAdmin still sees up to 50 of
            ' the newest rows visible to them.
            sql &= " ORDER BY l.log_time DESC LIMIT 50"

            Using cmd As New MySqlCommand(sql, con)

                gvLogs.DataSource = cmd.ExecuteReader()
                gvLogs.DataBind()

            End Using

        End Using

    End Sub

    ' ============================================================
    ' Add New Role (Prevent duplicates)
    ' ============================================================
    Protected Sub btnAddRole_Click(sender As Object, e As EventArgs)

        ' Trimmed so that "  Nurse  " and "Nurse" are treated as the same name in both the
        ' duplicate check and the insert.
        Dim roleName = txtRoleName.Text.Trim()

        If String.IsNullOrWhiteSpace(roleName) Then
            litMessage.Text = "<div class='alert alert-danger'>Role name is required.</div>"
            Exit Sub
        End If

        ' Runs before any database work, so a refused request writes nothing and logs nothing.
        If CurrentUserRole <> "SuperAdmin" AndAlso roleName = "SuperAdmin" Then
            litMessage.Text = "<div class='alert alert-danger'>You are not allowed to create SuperAdmin role.</div>"
            Exit Sub
        End If

        Using con = DatabaseHelper.GetConnection()

            ' Check duplicate
            Using check As New MySqlCommand("SELECT COUNT(*) FROM roles WHERE role_name = @name", con)
                check.Parameters.AddWithValue("@name", roleName)
                ' COUNT(*) always returns a number, so exist is 0 for a new name. Exit Sub
                ' inside the Using blocks still disposes the command and the connection.
                Dim exist = Convert.ToInt32(check.ExecuteScalar())

                If exist > 0 Then
                    litMessage.Text = "<div class='alert alert-warning'>Role already exists.</div>"
                    Exit Sub
                End If
            End Using

            Using cmd As New MySqlCommand("INSERT INTO roles(role_name, description) VALUES(@name,@desc)", con)
                cmd.Parameters.AddWithValue("@name", roleName)
                cmd.Parameters.AddWithValue("@desc", txtRoleDesc.Text.Trim())
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As MySqlException
                    ' MySQL's duplicate-entry error, raised if the database itself
                    ' rejects the name after the count check passed. Any other database error
                    ' is rethrown.
                    If ex.Number = MySqlErrorCode.DuplicateKeyEntry Then
                        litMessage.Text = "<div class='alert alert-warning'>Role already exists.</div>"
                        Exit Sub
                    End If
                    Throw
                End Try
            End Using

        End Using


        ' Reached only after a successful insert, so refused or duplicate attempts are never
        ' logged.
        LogAction("Created new role: " & roleName)

        litMessage.Text = "<div class='alert alert-success'>Role added successfully.</div>"

        ' Reloads the role dropdown so the new role appears in this same response, and reloads
        ' the grid so it shows the log entry just written.
        LoadRoles()
        LoadLogs()

    End Sub

    ' ============================================================
    ' Assign Role
    ' ============================================================
    Protected Sub btnAssignRole_Click(sender As Object, e As EventArgs)

        ' LoadRoles binds the role name as the text and role_id as the value. The name
        ' enforces the SuperAdmin rule, while the id is what gets written to users.
        Dim selectedRoleName = ddlRoles.SelectedItem.Text

        ' Checked here as well as by LoadRoles' filter, which only shapes what the list
        ' offers.
        If CurrentUserRole <> "SuperAdmin" AndAlso selectedRoleName = "SuperAdmin" Then
            litMessage.Text = "<div class='alert alert-danger'>You cannot assign SuperAdmin role.</div>"
            Exit Sub
        End If

        Using con = DatabaseHelper.GetConnection()
            ' Both ids come from the selected dropdown values. If the user id matches no row,
            ' nothing changes, but the action is still logged below.
            Using cmd As New MySqlCommand("UPDATE users SET role_id=@role WHERE user_id=@uid", con)
                cmd.Parameters.AddWithValue("@role", ddlRoles.SelectedValue)
                cmd.Parameters.AddWithValue("@uid", ddlUsers.SelectedValue)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Records the target's user id, not their name.
        LogAction("Assigned role '" & selectedRoleName & "' to user ID " & ddlUsers.SelectedValue)

        litMessage.Text = "<div class='alert alert-success'>Role assigned successfully.</div>"

        ' Only the logs are reloaded. The user dropdown is not rebuilt, so a reassigned user
        ' keeps their place in the list until the next first-time load.
        LoadLogs()

    End Sub

    ' ============================================================
    ' Log Action
    ' ============================================================
    Private Sub LogAction(actionText As String)

        ' Writes one activity row per change, credited to the signed-in user from the session
        ' rather than to the user affected.
        Using con = DatabaseHelper.GetConnection()

            Using cmd As New MySqlCommand("
                INSERT INTO activity_logs(user_id, action, ip_address, machine_name)
                VALUES(@uid,@action,@ip,@machine)", con)

                cmd.Parameters.AddWithValue("@uid", Session("USER_ID"))
                cmd.Parameters.AddWithValue("@action", actionText)
                cmd.Parameters.AddWithValue("@ip", Request.UserHostAddress)
                ' Environment.MachineName is the name of the server running this page, whereas
                ' UserHostAddress is the client's address as seen by the request.
                cmd.Parameters.AddWithValue("@machine", Environment.MachineName)

                cmd.ExecuteNonQuery()

            End Using

        End Using

    End Sub

    ' ============================================================
    ' Helper Property
    ' ============================================================
    Private ReadOnly Property CurrentUserRole As String
        Get
            ' Nothing is cached, so every read queries the database. A role-add postback runs
            ' the lookup four times: once in AuthorizeAccess, once in the click check, and
            ' once each in LoadRoles and LoadLogs.
            Return GetCurrentUserRole()
        End Get
    End Property

End Class
