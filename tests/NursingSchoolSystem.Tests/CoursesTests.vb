' Tests adding a course on the courses page. A valid entry must show in the grid, be stored with
' its values and write one log row. Each refused input must leave the courses table unchanged. The
' last tests check that a role outside the page's allowed list ends on Unauthorized.aspx, whether
' it is held before the visit or given after the page was loaded.
Imports Xunit

Public Class CoursesTests

    Private Shared Function NewCode() As String
        Return "C" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    End Function

    ''' <summary>
    ''' Loads the page first so that Click posts back its current form; the defaults make a valid
    ''' entry.
    ''' </summary>
    Private Shared Function AddCourse(site As SiteClient, code As String, Optional creditHour As String = "3", Optional weeks As String = "16", Optional clinical As String = "False") As String
        site.Get("Courses.aspx")
        site.Click("btnAddCourse", New With {.txtCourseCode = code, .txtCourseTitle = "Title " & code, .txtCreditHour = creditHour, .txtWeeks = weeks, .ddlClinical = clinical})
        Return site.Html
    End Function

    <Fact>
    Public Sub AddCourse_ShowsInTheGridAndWritesItsLogRow()
        Dim site = SiteClient.AsSuperAdmin()
        Dim code = NewCode()
        AddCourse(site, code, "4", "12", "True")
        Assert.Contains("alert alert-success'>Course added successfully.", site.Html)
        ' Line breaks are stripped so the row's cells match as one string; clinical "True" must
        ' show as "Yes".
        Assert.Contains("<td>" & code & "</td><td>Title " & code & "</td><td>4</td><td>12</td><td>Yes</td>", site.Html.Replace(vbCrLf, "").Replace(vbLf, ""))
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM courses WHERE course_code=@p0 AND default_credit_hour=4 AND default_weeks=12 AND is_clinical=1", code))
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM activity_logs WHERE action=@p0", "Added course: " & code & " - Title " & code))
        ' The weeks box must read 16 again after the save, although 12 was posted.
        Assert.Equal("16", site.FormFields()(site.NameOf_("txtWeeks")))
    End Sub

    <Theory>
    <InlineData("", "3", "16", "danger'>Course code and title are required.")>
    <InlineData("new", "three", "16", "danger'>Invalid credit hour.")>
    <InlineData("new", "3", "x", "danger'>Invalid weeks value.")>
    <InlineData("existing", "3", "16", "warning'>Course code already exists.")>
    Public Sub AddCourse_RefusesWhatTheHandlerRefuses(code As String, creditHour As String, weeks As String, message As String)
        Dim site = SiteClient.AsSuperAdmin()
        ' A non-empty code in the data only marks the case and is replaced by a fresh code, while
        ' "" stays empty to hit the required check.
        If code <> "" Then code = NewCode()
        ' For the duplicate case the course is added once first, so the second add meets its code.
        If code <> "" AndAlso message.Contains("exists") Then AddCourse(site, code)
        ' Counting the whole table shows that the refused post added no row at all.
        Dim before = Db.Count("SELECT COUNT(*) FROM courses")
        AddCourse(site, code, creditHour, weeks)
        Assert.Contains("<div class='alert alert-" & message, site.Html)
        Assert.Equal(before, Db.Count("SELECT COUNT(*) FROM courses"))
    End Sub

    <Fact>
    Public Sub AddCourse_PostedAfterTheRoleWasWithdrawn_IsSentToUnauthorized()
        Dim username = Db.AddUser("Registrar", "Secret1")
        Dim site As New SiteClient()
        site.SignIn(username, "Secret1")
        site.Get("Courses.aspx")
        ' After the page is loaded under Registrar, the user is moved to a new role named after
        ' the username, so the later postback runs under a role the page does not allow.
        Db.Scalar("INSERT INTO roles(role_name) VALUES(@p0)", username)
        Db.Scalar("UPDATE users SET role_id=(SELECT role_id FROM roles WHERE role_name=@p0) WHERE username=@p0", username)
        Dim code = NewCode()
        site.Click("btnAddCourse", New With {.txtCourseCode = code, .txtCourseTitle = "Title", .txtCreditHour = "3", .txtWeeks = "16"})
        Assert.EndsWith("/Unauthorized.aspx", site.Url.AbsolutePath)
        ' No course with the posted code may exist, so the redirect came before any insert.
        Assert.Equal(0, Db.Count("SELECT COUNT(*) FROM courses WHERE course_code=@p0", code))
    End Sub

    <Theory>
    <InlineData("Courses.aspx")>
    <InlineData("RoleManagement.aspx")>
    Public Sub RoleOutsideTheAllowedList_IsSentToUnauthorized(page As String)
        Dim site As New SiteClient()
        ' A fresh role that no page lists, so even a plain visit must redirect.
        site.SignIn(Db.AddUserInNewRole("Secret1"), "Secret1")
        site.Get(page)
        Assert.EndsWith("/Unauthorized.aspx", site.Url.AbsolutePath)
    End Sub

End Class
