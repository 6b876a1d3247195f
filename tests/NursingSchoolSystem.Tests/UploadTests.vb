' Tests the semester results upload. A file is first previewed: the preview must refuse a missing
' file, a non-Excel name or a sheet with no student rows, and otherwise show a summary. The upload
' button then writes students, results and semester totals. Sheets are built in memory by
' ResultsData.Sheet, and the session, level and semester are all posted as 1, so course aliases
' must belong to offerings at level 1, semester 1. A signed-in Admin writes to the database, while
' the super administrator's upload is a dry run that changes nothing.
Imports Xunit

Public Class UploadTests

    Private Shared Function Preview(site As SiteClient, fileName As String, file As Byte()) As String
        site.Get("UploadSemesterResults.aspx")
        ' With fileName Nothing, Click posts a plain form with no file part, which is the
        ' missing-file case.
        Return site.Click("btnPreview", New With {.ddlSession = "1", .ddlLevel = "1", .ddlSemester = "1"}, fileName, file)
    End Function

    Private Shared Function Upload(site As SiteClient, fileName As String, file As Byte()) As String
        Preview(site, fileName, file)
        ' The upload button is clicked on the page the preview returned, posting back that page's
        ' form.
        Return site.Click("btnUpload")
    End Function

    <Theory>
    <InlineData(Nothing, "Please select an Excel file.")>
    <InlineData("results.csv", "Only Excel files (.xls, .xlsx) are supported.")>
    <InlineData("results.xlsx", "Worksheet does not have enough rows.")>
    Public Sub Preview_RefusesNoFileAnotherTypeAndTooFewRows(fileName As String, message As String)
        Dim site = SiteClient.AsNewUser("Admin")
        ' The sheet has its title, alias and header rows but no student rows; only the .xlsx case
        ' gets far enough to read it.
        Preview(site, fileName, ResultsData.Sheet(False, {"X"}))
        Assert.Contains("title:'" & message & "'", site.Html)
        ' After any refusal the upload button must be rendered disabled.
        Assert.Contains("disabled", Text.RegularExpressions.Regex.Match(site.Html, "<input[^>]*btnUpload[^>]*>").Value)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Preview_GoodSheet_ShowsTheSummaryAndTheIncompleteStudents(xls As Boolean)
        Dim site = SiteClient.AsNewUser("Admin")
        ' The third student's GPA is Nothing, so Sheet writes no cell there and the preview must
        ' list that student as incomplete.
        Dim file = ResultsData.Sheet(xls, {"ANAT", "PHYS"},
            New Object() {"P001", "Ama Mensah", "A", 4, 3, 4, "B", 3, 2, 3, 18, 5, 3.6, "First Class"},
            New Object() {"P002", "Kofi Asare", "B", 3, 3, 3, "B", 3, 2, 3, 15, 5, 3.0, "Second Class"},
            New Object() {"P003", "Esi Owusu", "C", 2, 3, 2, "C", 2, 2, 2, 10, 5, Nothing, "Pass"})
        Preview(site, If(xls, "results.xls", "results.xlsx"), file)
        Assert.Contains("title:'Preview loaded successfully with summary.'", site.Html)
        Assert.Contains("Total Students: 3<br/>", site.Html)
        ' Two aliases in row 3 give two courses, and the grid columns take names such as PHYS_GP.
        Assert.Contains("Total Courses Detected: 2<br/>", site.Html)
        Assert.Contains("Courses: ANAT, PHYS<br/>", site.Html)
        Assert.Contains("Students with incomplete cumulative info:<br/>P003 - Esi Owusu<br/>", site.Html)
        Assert.Contains("<th scope=""col"">PHYS_GP</th>", site.Html)
        Assert.Contains("<td>Kofi Asare</td>", site.Html)
    End Sub

    <Fact>
    Public Sub Upload_AsAdmin_WritesStudentsResultsAndTotals_AndASecondUploadUpdatesThem()
        Dim site = SiteClient.AsNewUser("Admin")
        Dim course = ResultsData.AddOffering(1, 1)
        Dim index = ResultsData.Unique("U")
        ' One course: grade A, CV 4, CH 3, GP 4, then TGP 12 (3 × 4), TCRH 3 and GPA 4.0.
        Upload(site, "r.xlsx", ResultsData.Sheet(False, {course}, New Object() {index, "Yaw Darko", "A", 4, 3, 4, 12, 3, 4.0, "First Class"}))
        Assert.Contains("[INSERT] Student", site.Html)
        Assert.Contains("title: 'Upload Completed'", site.Html)
        Assert.Contains("Processed 1 rows. 0 errors.", site.Html)
        Dim result = "SELECT CONCAT(r.grade, ' ', r.credit_hour, ' ', r.grade_point, ' ', r.total_grade_point) FROM results r INNER JOIN students s ON r.student_id=s.student_id WHERE s.matric_no=@p0"
        ' updated_at IS NULL reads 1 after the first insert and 0 once the second upload has
        ' updated the row.
        Dim totals = "SELECT CONCAT(total_credit_hours, ' ', total_grade_points, ' ', gpa, ' ', sgpa_grade, ' ', updated_at IS NULL) FROM semester_gpa g INNER JOIN students s ON g.student_id=s.student_id WHERE s.matric_no=@p0"
        Assert.Equal("Yaw Darko", Db.Scalar("SELECT full_name FROM students WHERE matric_no=@p0", index).ToString())
        Assert.Equal("A 3.00 4.00 12.00", Db.Scalar(result, index).ToString())
        Assert.Equal("3.00 12.00 4.00 First Class 1", Db.Scalar(totals, index).ToString())

        ' Same student and course with grade B: one student row must remain, and both the result
        ' and the totals must be overwritten.
        Upload(site, "r.xlsx", ResultsData.Sheet(False, {course}, New Object() {index, "Yaw Darko", "B", 3, 3, 3, 9, 3, 3.0, "Second Class"}))
        Assert.Contains("[UPDATE] Result for '" & course & "' updated", site.Html)
        Assert.Contains("[TOTALS] Semester totals updated", site.Html)
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM students WHERE matric_no=@p0", index))
        Assert.Equal("B 3.00 3.00 9.00", Db.Scalar(result, index).ToString())
        Assert.Equal("3.00 9.00 3.00 Second Class 0", Db.Scalar(totals, index).ToString())
    End Sub

    <Fact>
    Public Sub Upload_UnmappedAlias_WarnsAndCountsAnError()
        Dim site = SiteClient.AsNewUser("Admin")
        Dim course = ResultsData.AddOffering(1, 1)
        Dim index = ResultsData.Unique("U")
        ' NOSUCH has no alias, so only the first course's result is stored and one error is
        ' counted.
        Upload(site, "r.xlsx", ResultsData.Sheet(False, {course, "NOSUCH"}, New Object() {index, "Abla Tetteh", "A", 4, 3, 4, "B", 3, 2, 3, 18, 5, 3.6, "First Class"}))
        Assert.Contains("[WARNING] Course 'NOSUCH' not mapped for level 1, semester 1.", site.Html)
        Assert.Contains("title: 'Completed with Errors'", site.Html)
        Assert.Contains("Processed 1 rows. 1 errors.", site.Html)
        Assert.Equal(1, Db.Count("SELECT COUNT(*) FROM results r INNER JOIN students s ON r.student_id=s.student_id WHERE s.matric_no=@p0", index))
    End Sub

    <Fact>
    Public Sub Upload_AsSuperAdmin_IsADryRunThatWritesNothing()
        Dim site = SiteClient.AsSuperAdmin()
        Dim course = ResultsData.AddOffering(1, 1)
        Dim index = ResultsData.Unique("U")
        Upload(site, "r.xlsx", ResultsData.Sheet(False, {course}, New Object() {index, "Dry Run", "A", 4, 3, 4, 12, 3, 4.0, "First Class"}))
        Assert.Contains("[DRY-RUN] Student", site.Html)
        Assert.Contains("[DRY-RUN] Semester totals would be inserted/updated", site.Html)
        Assert.Equal(0, Db.Count("SELECT COUNT(*) FROM students WHERE matric_no=@p0", index))
        ' The dry run must also leave no totals row with student_id 0.
        Assert.Equal(0, Db.Count("SELECT COUNT(*) FROM semester_gpa WHERE student_id=0"))
    End Sub

End Class
