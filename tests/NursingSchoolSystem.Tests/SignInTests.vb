' Tests signing in and out. A good password reaches the dashboard, which shows the user's name,
' role and the live table counts. A wrong password or an inactive account shows the error and
' keeps no session. A visit with no session, or one made after logout, lands on Login.aspx.
Imports Xunit

Public Class SignInTests

    <Fact>
    Public Sub RightPassword_DashboardShowsNameRoleAndCounts()
        Dim site = SiteClient.AsSuperAdmin()
        Assert.EndsWith("/Dashboard.aspx", site.Url.AbsolutePath)
        ' Adds a student after sign-in, so the compared total includes a row that the earlier
        ' dashboard load did not see.
        Db.Scalar("INSERT INTO students(matric_no, full_name) VALUES(@p0, 'Count Me')", Guid.NewGuid().ToString())
        site.Get("Dashboard.aspx")
        Assert.Equal("System Administrator", site.Text("lblFullName"))
        Assert.Equal("SuperAdmin", site.Text("lblRole"))
        Assert.Equal(Db.Count("SELECT COUNT(*) FROM students").ToString(), site.Text("lblTotalStudents"))
        Assert.Equal(Db.Count("SELECT COUNT(*) FROM results").ToString(), site.Text("lblResultsUploaded"))
        Assert.Equal(Db.Count("SELECT COUNT(*) FROM transcripts").ToString(), site.Text("lblTranscriptsGenerated"))
    End Sub

    <Theory>
    <InlineData(True, "wrong")>
    <InlineData(False, "Secret1")>
    Public Sub WrongPasswordOrInactiveAccount_ShowsTheErrorAndKeepsNoSession(active As Boolean, password As String)
        Dim site As New SiteClient()
        ' AddUser stores the SHA-256 hash of Secret1, so (True, "wrong") fails only on the
        ' password and (False, "Secret1") only on is_active.
        site.SignIn(Db.AddUser("Admin", "Secret1", active), password)
        Assert.Contains("showLoginError('Invalid username or password!');", site.Html)
        site.Get("Dashboard.aspx")
        Assert.EndsWith("/Login.aspx", site.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ProtectedPage_WithoutSession_GoesToLogin()
        Dim site As New SiteClient()
        ' The extensionless route must redirect to the login page too.
        site.Get("Dashboard")
        Assert.EndsWith("/Login.aspx", site.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub Logout_WritesItsLogRowAndEndsTheSession()
        Dim site = SiteClient.AsSuperAdmin()
        Dim before = Db.Count("SELECT COUNT(*) FROM activity_logs WHERE action='User logged out'")
        site.Click("btnLogout")
        Assert.Contains("You have successfully logged out!", site.Html)
        ' The logout must write exactly one new log row.
        Assert.Equal(before + 1, Db.Count("SELECT COUNT(*) FROM activity_logs WHERE action='User logged out'"))
        site.Get("Dashboard.aspx")
        Assert.EndsWith("/Login.aspx", site.Url.AbsolutePath)
    End Sub

End Class
