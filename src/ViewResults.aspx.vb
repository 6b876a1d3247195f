' Code-behind for a results search page. On first load it fills the session, level and semester
' dropdowns from ResultBLL, each headed by an All item with the value 0. The search button sends
' the trimmed text and the three selected ids to ResultBLL.GetStudentResults and binds the
' returned table to the grid. Empty results and exceptions are reported through Swal.fire popups.
' A session-enabled page method serves student suggestions from StudentBLL.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Script.Services
Imports NursingSchoolSystem.NursingSchoolSystem.Utilities

Public Class ViewResults
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        AuthGuard.Protect()

        If Not IsPostBack Then
            BindDropdowns()
        End If
    End Sub

    Private Sub BindDropdowns()
        ' Load Academic Sessions
        Dim dtSessions As DataTable = ResultBLL.GetAcademicSessions()
        ddlSession.Items.Clear()
        ' The All entry carries 0, which btnSearch_Click forwards unchanged to GetStudentResults.
        ddlSession.Items.Add(New ListItem("All", "0"))
        For Each row As DataRow In dtSessions.Rows
            ddlSession.Items.Add(New ListItem(row("session_name").ToString(), row("session_id").ToString()))
        Next

        ' Load Levels
        Dim dtLevels As DataTable = ResultBLL.GetLevels()
        ddlLevel.Items.Clear()
        ddlLevel.Items.Add(New ListItem("All", "0"))
        For Each row As DataRow In dtLevels.Rows
            ddlLevel.Items.Add(New ListItem(row("level_name").ToString(), row("level_id").ToString()))
        Next

        ' Load Semesters
        Dim dtSemesters As DataTable = ResultBLL.GetSemesters()
        ddlSemester.Items.Clear()
        ddlSemester.Items.Add(New ListItem("All", "0"))
        For Each row As DataRow In dtSemesters.Rows
            ddlSemester.Items.Add(New ListItem(row("semester_name").ToString(), row("semester_id").ToString()))
        Next
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As EventArgs)
        Try
            Dim searchText As String = txtSearch.Text.Trim()
            ' Bound values are 0 or ids, so the conversion normally succeeds; any failure lands in
            ' the Catch below.
            Dim sessionId As Integer = Convert.ToInt32(ddlSession.SelectedValue)
            Dim levelId As Integer = Convert.ToInt32(ddlLevel.SelectedValue)
            Dim semesterId As Integer = Convert.ToInt32(ddlSemester.SelectedValue)

            ' Fetch results from BLL
            Dim dt As DataTable = ResultBLL.GetStudentResults(searchText, sessionId, levelId, semesterId)
            gvResults.DataSource = dt
            gvResults.DataBind()

            ' The grid is bound even when the table is empty, so rows from an earlier search
            ' disappear.
            If dt.Rows.Count = 0 Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alert", "Swal.fire('No results','No records found for the selected criteria','info');", True)
            End If
        Catch ex As Exception
            ' The message is JavaScript-escaped because it sits inside a single-quoted string.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alert", $"Swal.fire('Error','{HttpUtility.JavaScriptStringEncode(ex.Message)}','error');", True)
        End Try
    End Sub

    ' AJAX auto-suggest for student search, for signed-in staff only, as the page itself is
    <WebMethod(EnableSession:=True)>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json)>
    Public Shared Function GetStudentSuggestions(prefix As String) As List(Of String)
        ' Page methods skip Page_Load, so AuthGuard never runs for them. This check returns an
        ' empty list instead of redirecting, and it works only because EnableSession makes Session
        ' available.
        If HttpContext.Current.Session("USER_ID") Is Nothing Then Return New List(Of String)()
        Return StudentBLL.SearchStudents(prefix)
    End Function
End Class
