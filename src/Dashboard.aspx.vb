Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports NursingSchoolSystem.NursingSchoolSystem.Utilities

Partial Public Class Dashboard
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Runs before any session value is read or any statistic is queried.
        AuthGuard.Protect()
        ' Only the first request fills the labels. On postbacks such as the logout click, view
        ' state keeps their text and the three count queries are not run again.
        If Not IsPostBack Then
            ' The session may lack these keys, for example after a timeout, so fallback text is
            ' shown.
            lblFullName.Text = If(Session("FULL_NAME") IsNot Nothing, Session("FULL_NAME").ToString(), "Unknown User")
            lblRole.Text = If(Session("ROLE") IsNot Nothing, Session("ROLE").ToString(), "N/A")

            LoadDashboardStats()
        End If
    End Sub

    Private Sub LoadDashboardStats()
        Try
            lblTotalStudents.Text = DashboardDAL.GetTotalStudents().ToString()
            lblResultsUploaded.Text = DashboardDAL.GetResultsUploaded().ToString()
            ' All three calls share one Try block, so a failure in any of them resets all three
            ' labels below.
            lblTranscriptsGenerated.Text = DashboardDAL.GetTranscriptsGenerated().ToString()
        Catch ex As Exception
            ' Log error properly
            Logger.WriteLog(0, "Error loading dashboard stats: " & ex.Message)

            ' Display default values on error
            lblTotalStudents.Text = "0"
            lblResultsUploaded.Text = "0"
            lblTranscriptsGenerated.Text = "0"
        End Try
    End Sub

    Protected Sub btnLogout_Click(sender As Object, e As EventArgs)
        ' Stays 0 when the session has no user id, and then no logout entry is written.
        Dim userId As Integer = 0
        If Session("USER_ID") IsNot Nothing Then
            userId = Convert.ToInt32(Session("USER_ID"))
            Logger.WriteLog(userId, "User logged out")
        End If

        ' Clear session
        Session.Clear()
        ' Clear empties the values for the rest of this request, and Abandon ends the session once
        ' the request completes.
        Session.Abandon()

        ' SweetAlert before redirect
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "logoutAlert",
            "Swal.fire({icon:'success',title:'Logged out',text:'You have successfully logged out!',timer:1500,showConfirmButton:false}).then(()=>{window.location='Login.aspx';});",
            True)
    End Sub

End Class
