' Drives the user and role management pages through SiteClient, which acts like a signed-in
' browser, and checks each result both in the returned HTML and in the database through Db. Each
' test signs in as a chosen role and sets up its own user or role, using random suffixes where
' names must be new. It then performs one page action and asserts the visible message, the stored
' rows and, where relevant, the activity log. CanSignIn confirms that a saved password or active
' flag really controls sign-in.
Imports Xunit

Public Class UsersAndRolesTests

    ''' <summary>
    ''' Turns a role name into its key so tests can post it as a dropdown value; ToString is needed
    ''' because posted form values are strings.
    ''' </summary>
    Private Shared Function RoleId(role As String) As String
        Return Db.Scalar("SELECT role_id FROM roles WHERE role_name=@p0", role).ToString()
    End Function

    Private Shared Function UserId(username As String) As String
        Return Db.Scalar("SELECT user_id FROM users WHERE username=@p0", username).ToString()
    End Function

    ''' <summary>
    ''' A fresh client starts with no session, and sign-in counts as accepted only when it lands on
    ''' Dashboard.aspx, so any other landing page reads as refused.
    ''' </summary>
    Private Shared Function CanSignIn(username As String, password As String) As Boolean
        Dim site As New SiteClient()
        site.SignIn(username, password)
        Return site.Url.AbsolutePath.EndsWith("/Dashboard.aspx")
    End Function

    <Fact>
    Public Sub AddUser_RefusesMismatchedPasswords_AndTheNewUserSignsIn()
        Dim site = SiteClient.AsSuperAdmin()
        ' Eight hex characters from a new GUID keep the username apart from earlier runs and other
        ' tests.
        Dim username = "add" & Guid.NewGuid().ToString("N").Substring(0, 8)
        site.Get("UsersManagement.aspx")
        ' The confirm value deliberately differs from the password, so this first submission must
        ' be refused.
        Dim form = New With {.txtFullName = "Ama Owusu", .txtUsername = username, .ddlRole = RoleId("Registrar"), .txtPassword = "Pass1", .txtConfirmPassword = "Pass2"}
        site.Click("btnAddUser", form)
        Assert.Contains("toastr.error('Passwords do not match!');", site.Html)
        ' Proves the refusal stored nothing, not just that an error toast appeared.
        Assert.Equal(0, Db.Count("SELECT COUNT(*) FROM users WHERE username=@p0", username))
        ' Resends the same fields with only the confirm value corrected; this second click is the
        ' one that should create the user.
        site.Click("btnAddUser", New With {form.txtFullName, form.txtUsername, form.ddlRole, form.txtPassword, .txtConfirmPassword = "Pass1"})
        Assert.Contains("toastr.success('User added successfully!');", site.Html)
        Assert.Contains("<td>" & username & "</td>", site.Html)
        ' The trailing % lets the match accept any text the log adds after the username.
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM activity_logs WHERE action LIKE @p0", "Added new user 'Ama Owusu' with username '" & username & "'%"))
        Assert.True(CanSignIn(username, "Pass1"))
        ' The stored value must differ from what Db.Hash gives for the same password.
        Assert.NotEqual(Db.Hash("Pass1"), Db.Scalar("SELECT password_hash FROM users WHERE username=@p0", username))
    End Sub

    <Fact>
    Public Sub EditUser_ShowsTheCurrentRole_SavesRoleAndActiveFlag_AndAnInactiveUserCannotSignIn()
        Dim site = SiteClient.AsSuperAdmin()
        Dim username = Db.AddUser("Registrar", "Secret1")
        site.Get("UsersManagement.aspx")
        site.Command(username, "Edit")
        ' Edit mode must preselect the user's current role; NameOf_ gives the posted field name
        ' for the control.
        Assert.Equal(RoleId("Registrar"), site.FormFields()(site.NameOf_("ddlRoleEdit")))
        ' Posting Nothing for the checkbox leaves it unchecked, so the account should be saved as
        ' inactive.
        site.Command(username, "Update", New With {.ddlRoleEdit = RoleId("Principal"), .chkActiveEdit = CType(Nothing, String)})
        Assert.Contains("toastr.success('User updated successfully!');", site.Html)
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM users WHERE username=@p0 AND role_id=@p1 AND is_active=0", username, RoleId("Principal")))
        ' The password is still correct here, so failing shows that the inactive flag blocks
        ' sign-in.
        Assert.False(CanSignIn(username, "Secret1"))
    End Sub

    <Fact>
    Public Sub DeleteUser_RemovesTheAccountAndLogsIt()
        Dim site = SiteClient.AsSuperAdmin()
        Dim username = Db.AddUser("Registrar", "Secret1")
        ' Read before deletion because the log names the user by id and the row is gone
        ' afterwards.
        Dim id = UserId(username)
        site.Get("UsersManagement.aspx")
        site.Command(username, "Delete")
        Assert.Contains("toastr.success('User deleted successfully!');", site.Html)
        Assert.DoesNotContain("<td>" & username & "</td>", site.Html)
        Assert.Equal(0, Db.Count("SELECT COUNT(*) FROM users WHERE username=@p0", username))
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM activity_logs WHERE action=@p0", "Deleted user_id " & id))
    End Sub

    <Fact>
    Public Sub ChangePassword_OpensTheModal_AndOnlyTheNewPasswordWorks()
        Dim site = SiteClient.AsSuperAdmin()
        Dim username = Db.AddUser("Registrar", "OldPass1")
        site.Get("UsersManagement.aspx")
        site.Command(username, "Change Password")
        Assert.Contains("$('#passwordModal').modal('show');", site.Html)
        ' The save button depends on this hidden field to know whose password it changes.
        Assert.Equal(UserId(username), site.FormFields()(site.NameOf_("hfPasswordUserId")))
        site.Click("btnSavePassword", New With {.txtNewPassword = "NewPass1", .txtConfirmNewPassword = "NewPass1"})
        Assert.Contains("$('#passwordModal').modal('hide');", site.Html)
        Assert.False(CanSignIn(username, "OldPass1"))
        Assert.True(CanSignIn(username, "NewPass1"))
    End Sub

    <Fact>
    Public Sub SuperAdminAccounts_AreListedAndTheirPasswordsChangedForASuperAdminOnly()
        Dim site = SiteClient.AsSuperAdmin()
        site.Get("UsersManagement.aspx")
        Assert.Contains("<td>superadmin</td>", site.Html)
        Dim admin = SiteClient.AsNewUser("Admin")
        admin.Get("UsersManagement.aspx")
        Assert.DoesNotContain("<td>superadmin</td>", admin.Html)
        Assert.Contains("Change Password", admin.Html)
        Dim target = Db.AddUser("SuperAdmin", "Secret1")
        ' The Admin posts a SuperAdmin's id straight into the hidden field, skipping the list that
        ' hides such accounts, so the handler itself must refuse.
        admin.Click("btnSavePassword", New With {.hfPasswordUserId = UserId(target), .txtNewPassword = "NewPass1", .txtConfirmNewPassword = "NewPass1"})
        Assert.Contains("toastr.error(", admin.Html)
        ' The old password still works, showing nothing was saved.
        Assert.True(CanSignIn(target, "Secret1"))
    End Sub

    <Theory>
    <InlineData("SuperAdmin", "", "danger'>Role name is required.")>
    <InlineData("Admin", "SuperAdmin", "danger'>You are not allowed to create SuperAdmin role.")>
    <InlineData("SuperAdmin", "Registrar", "warning'>Role already exists.")>
    Public Sub AddRole_RefusesWhatTheHandlerRefuses(signedInRole As String, roleName As String, message As String)
        Dim site = SiteClient.AsNewUser(signedInRole)
        site.Get("RoleManagement.aspx")
        Dim before = Db.Count("SELECT COUNT(*) FROM roles")
        site.Click("btnAddRole", New With {.txtRoleName = roleName, .txtRoleDesc = "x"})
        Assert.Contains("<div class='alert alert-" & message, site.Html)
        Assert.Equal(before, Db.Count("SELECT COUNT(*) FROM roles"))
    End Sub

    <Fact>
    Public Sub AddAndAssignRole_AreSavedAndListedInTheLog()
        Dim site = SiteClient.AsSuperAdmin()
        Dim role = "Tutor" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim username = Db.AddUser("Registrar", "Secret1")
        site.Get("RoleManagement.aspx")
        ' The padding spaces check that the name is trimmed, as the exact match on the next query
        ' requires.
        site.Click("btnAddRole", New With {.txtRoleName = "  " & role & "  ", .txtRoleDesc = "Tutors"})
        Assert.Contains("alert-success'>Role added successfully.", site.Html)
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM roles WHERE role_name=@p0 AND description='Tutors'", role))
        ' The new role's key is unknown in advance, so OptionValue reads it from the dropdown by
        ' its text.
        site.Click("btnAssignRole", New With {.ddlUsers = UserId(username), .ddlRoles = site.OptionValue("ddlRoles", role)})
        Assert.Contains("alert-success'>Role assigned successfully.", site.Html)
        Assert.Equal(RoleId(role), Db.Scalar("SELECT role_id FROM users WHERE username=@p0", username).ToString())
        Assert.Contains("<td>Created new role: " & role & "</td>", site.Html)
        ' &#39; is the HTML-encoded apostrophe the page shows around the role name.
        Assert.Contains("<td>Assigned role &#39;" & role & "&#39; to user ID " & UserId(username) & "</td>", site.Html)
    End Sub

End Class
