Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Login
    Inherits System.Web.UI.Page

    Protected Sub btnLogin_Click(sender As Object, e As EventArgs)
        Dim username As String = txtUsername.Text.Trim()
        ' The password is trimmed too, so leading or trailing spaces typed by the user are
        ' ignored.
        Dim password As String = txtPassword.Text.Trim()

        ' A returned row means the credentials were accepted, and Nothing means they were
        ' rejected.
        Dim userRow As DataRow = AuthBLL.Login(username, password)

        If userRow IsNot Nothing Then
            ' These session keys are the ones Dashboard reads for the user's name, role and logout
            ' logging.
            Session("USER_ID") = userRow("user_id")
            Session("FULL_NAME") = userRow("full_name")
            Session("ROLE") = userRow("role_name")
            Session("IS_SUPERADMIN") = (userRow("role_name").ToString() = "SuperAdmin")
            Response.Redirect("~/Dashboard.aspx")
        Else
            ' SweetAlert for invalid login
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "loginError", "showLoginError('Invalid username or password!');", True)
        End If

    End Sub

End Class
