' Tests the course-offering page end to end. Each test makes a course with a fresh random code and
' drives the page as the super administrator. It then checks three things: the page's message, the
' course_offerings rows and the activity_logs rows. Offerings reads a course's offerings back as
' one string of level/semester pairs, so the whole table state can be compared in a single
' assertion.
Imports Xunit

Public Class CourseOfferingTests

    Private Shared Function NewCourse() As String
        ' 'O' plus the first eight hex digits of a new GUID, giving a code unlikely to clash with
        ' other tests.
        Dim code = "O" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
        Db.Scalar("INSERT INTO courses(course_code, course_title, default_credit_hour) VALUES(@p0, @p0, 3)", code)
        Return code
    End Function

    Private Shared Function Offerings(code As String) As String
        ' Yields for example "2/1,3/1": one level/semester pair per offering, joined in level
        ' order.
        Return Db.Scalar("SELECT GROUP_CONCAT(CONCAT(co.level_id, '/', co.semester_id) ORDER BY co.level_id) FROM course_offerings co
                          INNER JOIN courses c ON co.course_id=c.course_id WHERE c.course_code=@p0", code)?.ToString()
    End Function

    Private Shared Function Logged(action As String) As Integer
        ' The pattern has no wildcards, so this counts rows whose action equals the given text.
        Return Db.Count("SELECT COUNT(*) FROM activity_logs WHERE action LIKE @p0", action)
    End Function

    <Fact>
    Public Sub Assign_SavesAndLogs_AndRefusesAMissingChoiceOrADuplicate()
        Dim site = SiteClient.AsSuperAdmin()
        Dim code = NewCourse()
        site.Get("CourseOffering.aspx")
        Dim choice = New With {.ddlCourse = site.OptionValue("ddlCourse", code), .ddlLevel = "1", .ddlSemester = "2"}
        ' Posting level "0" must bring the required-fields warning and store nothing.
        site.Click("btnSave", New With {.ddlCourse = choice.ddlCourse, .ddlLevel = "0", .ddlSemester = "2"})
        Assert.Contains("alert-warning'>All fields are required.", site.Html)
        site.Click("btnSave", choice)
        Assert.Contains("alert-success'>Course assigned successfully.", site.Html)
        Assert.Equal("1/2", Offerings(code))
        Assert.Equal(1, Logged("Assigned new course offering: " & code))
        ' Saving the same course, level and semester a second time must be refused and leave the
        ' single offering.
        site.Click("btnSave", choice)
        Assert.Contains("alert-danger'>This course is already assigned to the selected level & semester.", site.Html)
        Assert.Equal("1/2", Offerings(code))
    End Sub

    <Fact>
    Public Sub EditInTheGrid_RefusesADuplicate_SavesAFreeCombination_AndDeleteRemoves()
        Dim site = SiteClient.AsSuperAdmin()
        Dim code = NewCourse()
        ' Seeds two offerings in semester 1, at levels 1 and 2, by cross joining the course with a
        ' two-row derived table.
        Db.Scalar("INSERT INTO course_offerings(course_id, level_id, semester_id) SELECT course_id, l, 1 FROM courses, (SELECT 1 l UNION SELECT 2) x WHERE course_code=@p0", code)
        Dim id = Db.Scalar("SELECT offering_id FROM course_offerings co INNER JOIN courses c ON co.course_id=c.course_id WHERE course_code=@p0 AND level_id=1", code)
        site.Get("CourseOffering.aspx")
        site.Command(code, "Edit")
        Assert.Contains("ddlLevelEdit", site.Html)
        ' Moving the level-1 offering to level 2 collides with the seeded level-2 offering.
        site.Command(code, "Update", New With {.ddlLevelEdit = "2"})
        Assert.Contains("alert-danger'>Duplicate assignment exists.", site.Html)
        Assert.Equal("1/1,2/1", Offerings(code))
        ' Level 3 is free, so the edit is saved and the pairs become 2/1 and 3/1.
        site.Command(code, "Update", New With {.ddlLevelEdit = "3"})
        Assert.Contains("alert-success'>Course offering updated successfully.", site.Html)
        Assert.Equal("2/1,3/1", Offerings(code))
        Assert.Equal(1, Logged("Updated course offering ID " & id.ToString()))
        site.Command(code, "Delete")
        Assert.Contains("alert-success'>Course offering deleted.", site.Html)
        Assert.Equal("3/1", Offerings(code))
        ' The first grid row for the code is now the level-2 offering, inserted just after the
        ' level-1 one by the same statement, so its ID is taken as id + 1.
        Assert.Equal(1, Logged("Deleted course offering ID " & (CInt(id) + 1).ToString()))
    End Sub

End Class
