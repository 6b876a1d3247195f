' Tests the two result pages. ViewResults searches results by name or index number under optional
' session, level and semester filters, and it suggests names for a prefix. ResultView reports one
' student for one semester or as a full transcript. Each test seeds its own student through
' ResultsData, with one B+ result (3 credit hours, 3.5 points) for each given session, level and
' semester. This lets the expected grid text be written out in full.
Imports System.Net.Http
Imports Xunit

Public Class ResultLookupTests

    ''' <summary>
    ''' Filters not given post "0"; the first test relies on that meaning any session, level or
    ''' semester.
    ''' </summary>
    Private Shared Function Search(site As SiteClient, text As String, Optional session As String = "0", Optional level As String = "0", Optional semester As String = "0") As String
        site.Get("ViewResults.aspx")
        Return site.Click("btnSearch", New With {.txtSearch = text, .ddlSession = session, .ddlLevel = level, .ddlSemester = semester})
    End Function

    Private Shared Function Report(site As SiteClient, matric As String, full As Boolean, Optional session As String = "1", Optional level As String = "1", Optional semester As String = "1") As String
        site.Get("ResultView.aspx")
        ' Nothing removes the checkbox from the posted form, as an unchecked box would be, while
        ' "on" marks it checked.
        Return site.Click("btnSearch", New With {.txtMatric = matric, .ddlSession = session, .ddlLevel = level, .ddlSemester = semester, .chkFullTranscript = If(full, "on", Nothing)})
    End Function

    <Fact>
    Public Sub ViewResults_FindsByNameAndByIndexNumber_WithTheFilters()
        Dim site = SiteClient.AsSuperAdmin()
        Dim name = ResultsData.Unique("Adwoa ")
        ' Each array is session, level, semester: results in session 1 at level 1 semester 1, and
        ' in session 2 at level 2 semester 1.
        Dim matric = ResultsData.AddStudentResults(name, {1, 1, 1}, {2, 2, 1})
        ' Searching by the name from its fourth character on, with level 1, must find only the
        ' level-1 result.
        Search(site, name.Substring(3), level:="1")
        Assert.Contains("<td>" & name & "</td><td>" & matric & "</td><td>Course L1S1 " & matric & "</td><td>B+</td><td>3.50</td><td>Level 100</td><td>First Semester</td><td>2024/2025</td>", site.Html.Replace(vbLf, "").Replace(vbCr, ""))
        Assert.DoesNotContain("Course L2S1", site.Html)
        Search(site, matric, session:="2")
        Assert.Contains("Course L2S1 " & matric, site.Html)
        Assert.DoesNotContain("Course L1S1", site.Html)
        ' This student has nothing at level 3, so the page must answer with the SweetAlert info
        ' message.
        Search(site, matric, level:="3")
        Assert.Contains("Swal.fire('No results','No records found for the selected criteria','info');", site.Html)
    End Sub

    <Fact>
    Public Sub ViewResults_SuggestionsAnswerNamesForAPrefix_ToSignedInStaffOnly()
        Dim site = SiteClient.AsSuperAdmin()
        Dim name = ResultsData.Unique("Suggest ")
        Dim matric = ResultsData.AddStudentResults(name)
        ' The name is "Suggest " plus 8 hex digits (16 characters) and the index number is "IDX"
        ' plus 8 (11), so these prefixes take 12 and 9 characters; each must return the name.
        For Each prefix In {name.Substring(0, 12), matric.Substring(0, 9)}
            site.Send(New HttpRequestMessage(HttpMethod.Post, New Uri(New Uri(SiteClient.BaseUrl), "ViewResults.aspx/GetStudentSuggestions")) With
                      {.Content = New StringContent("{""prefix"":""" & prefix & """}", Text.Encoding.UTF8, "application/json")})
            ' A page method's JSON reply wraps the returned list in a "d" property.
            Assert.Equal("{""d"":[""" & name & """]}", site.Html)
        Next
        Dim anonymous As New SiteClient()
        anonymous.Send(New HttpRequestMessage(HttpMethod.Post, New Uri(New Uri(SiteClient.BaseUrl), "ViewResults.aspx/GetStudentSuggestions")) With
                       {.Content = New StringContent("{""prefix"":""" & name & """}", Text.Encoding.UTF8, "application/json")})
        ' A client with no session gets an empty list with a success status, not an error or a
        ' redirect.
        Assert.Equal("{""d"":[]}", anonymous.Html)
    End Sub

    <Fact>
    Public Sub ResultView_OneSemester_ShowsItsCoursesAndSummary()
        Dim site = SiteClient.AsSuperAdmin()
        Dim matric = ResultsData.AddStudentResults("Efua Sarpong", {1, 1, 1}, {2, 2, 1})
        Report(site, matric, False)
        Assert.Equal("Efua Sarpong", site.Text("lblName"))
        ' AddStudentResults stores admission_year as '2024'.
        Assert.Equal("2024", site.Text("lblBatch"))
        Assert.Contains("<div class='semester-title'>Level 100 - First Semester (2024/2025)</div>", site.Html)
        Assert.Contains("<td>Course L1S1 " & matric & "</td>", site.Html)
        ' Credit 3.00 and point 3.50 with grade B+ give a total of 10.50 (3 × 3.5).
        Assert.Contains("<td>3.00</td><td>3.50</td><td>B+</td><td>10.50</td><td>16</td>", site.Html)
        Assert.Contains("<span>GPA: 3.50</span>", site.Html)
        Assert.DoesNotContain("Course L2S1", site.Html)
    End Sub

    <Fact>
    Public Sub ResultView_FullTranscript_ShowsEverySemesterWithItsGpa()
        Dim site = SiteClient.AsSuperAdmin()
        Dim matric = ResultsData.AddStudentResults("Kwame Ofori", {1, 1, 1}, {2, 2, 1})
        ' Session 2 and level 3 match neither seeded semester, so both appearing shows that the
        ' full transcript ignores the filters.
        Report(site, matric, True, session:="2", level:="3")
        Dim first = site.Html.IndexOf("Level 100 - First Semester (2024/2025)")
        Dim second = site.Html.IndexOf("Level 200 - First Semester (2025/2026)")
        ' IndexOf gives -1 when the text is missing, so first > 0 also proves the first heading
        ' was found.
        Assert.True(first > 0 AndAlso second > first, "both semesters in order")
        ' Splitting on the GPA span gives one more piece than there are matches, so Length - 1
        ' counts them: one per semester.
        Assert.Equal(2, site.Html.Split("<span>GPA: 3.50</span>").Length - 1)
        Assert.Contains("Course L2S1 " & matric, site.Html)
    End Sub

    <Theory>
    <InlineData("NOSUCHINDEX", "Student not found.")>
    <InlineData("   ", "Enter an Index Number.")>
    Public Sub ResultView_UnknownOrEmptyIndexNumber_SaysSo(matric As String, message As String)
        Dim site = SiteClient.AsSuperAdmin()
        Report(site, matric, False)
        Assert.Contains("<div style='color:red;'>" & message & "</div>", site.Html)
        ' No semester block may be drawn when the lookup fails.
        Assert.DoesNotContain("<div class='card semester-block", site.Html)
    End Sub

End Class
