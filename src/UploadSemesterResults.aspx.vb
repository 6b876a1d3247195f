Imports MySql.Data.MySqlClient
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel
Imports System.IO
Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports NursingSchoolSystem.NursingSchoolSystem.Utilities

''' <summary>
''' Preview reads the first worksheet into a DataTable and keeps it in Session("PreviewData").
''' Upload reads that table back and writes students, per-course results and semester totals over
''' one connection.
''' </summary>
Public Class UploadSemesterResults
    Inherits System.Web.UI.Page

    ' ---------- Page Load ----------
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, before any dropdown or button work.
        AuthGuard.Protect()
        ' Dropdowns are filled only on the first request. On postback their items and selections
        ' come back from view state, so reloading them here would reset the staff's choices before
        ' the click handlers read them.
        If Not IsPostBack Then
            LoadDropdowns()
            ' Upload stays disabled until a preview succeeds and fills Session("PreviewData").
            btnUpload.Enabled = False
        End If
    End Sub

    ' ---------- Load Dropdowns ----------
    Private Sub LoadDropdowns()
        ' Each list gets its own connection, and each binding reads its data reader once, straight
        ' through.
        Using con = DatabaseHelper.GetConnection()
            ' Sessions are listed highest id first, so the default selection is the largest
            ' session_id.
            Dim sessCmd As New MySqlCommand("SELECT session_id, session_name FROM academic_sessions ORDER BY session_id DESC", con)
            Dim sessReader = sessCmd.ExecuteReader()
            ddlSession.DataSource = sessReader
            ddlSession.DataTextField = "session_name"
            ddlSession.DataValueField = "session_id"
            ddlSession.DataBind()
            con.Close()
        End Using

        Using con = DatabaseHelper.GetConnection()
            Dim lvlCmd As New MySqlCommand("SELECT level_id, level_name FROM levels", con)
            Dim lvlReader = lvlCmd.ExecuteReader()
            ddlLevel.DataSource = lvlReader
            ddlLevel.DataTextField = "level_name"
            ddlLevel.DataValueField = "level_id"
            ddlLevel.DataBind()
            con.Close()
        End Using

        Using con = DatabaseHelper.GetConnection()
            Dim semCmd As New MySqlCommand("SELECT semester_id, semester_name FROM semesters", con)
            Dim semReader = semCmd.ExecuteReader()
            ddlSemester.DataSource = semReader
            ddlSemester.DataTextField = "semester_name"
            ddlSemester.DataValueField = "semester_id"
            ' The Using block disposes the connection here even without an explicit Close.
            ddlSemester.DataBind()
        End Using
    End Sub

    ' ---------- Preview ----------
    Protected Sub btnPreview_Click(sender As Object, e As EventArgs)
        If Not fuExcel.HasFile Then
            ShowAlert("Please select an Excel file.", "warning")
            Return
        End If

        ' Lower-casing lets ".XLSX" pass. The extension alone picks the parser below.
        Dim ext = Path.GetExtension(fuExcel.FileName).ToLower()
        If ext <> ".xls" AndAlso ext <> ".xlsx" Then
            ShowAlert("Only Excel files (.xls, .xlsx) are supported.", "error")
            Exit Sub
        End If

        Dim dt As New DataTable()
        Dim courseAliases As New List(Of String)()

        Try
            Using stream = fuExcel.FileContent
                Dim workbook As IWorkbook
                ' .xlsx goes to XSSF and .xls to HSSF. If the content does not match the
                ' extension, the parser throws and the Catch below reports it.
                If ext = ".xlsx" Then
                    workbook = New XSSFWorkbook(stream, False)
                Else
                    workbook = New HSSFWorkbook(stream)
                End If

                If workbook.NumberOfSheets = 0 Then
                    ShowAlert("The Excel file has no worksheet.", "error")
                    Exit Sub
                End If

                ' Only the first worksheet is read; any other sheets are ignored.
                Dim sheet = workbook.GetSheetAt(0)
                ' LastRowNum is zero-based, so this demands at least five rows: header rows 0 to 3
                ' and a data row at index 4.
                If sheet.LastRowNum < 4 Then
                    ShowAlert("Worksheet does not have enough rows.", "error")
                    Exit Sub
                End If

                dt.Columns.Add("IndexNumber")
                dt.Columns.Add("FullName")

                ' Row 2 holds course aliases and row 3 the sub-headers. A row that was never
                ' written comes back as Nothing, and using it throws into the Catch.
                Dim rowHeaderAliases = sheet.GetRow(2)
                Dim rowHeaderGrades = sheet.GetRow(3)

                ' Columns 0 and 1 are index number and name, so course blocks start at column 2.
                Dim colIndex As Integer = 2
                ' Example: GR at columns 2, 6 and 10 with something else at 14 gives three courses
                ' in columns 2 to 13, and the scan stops at 14.
                While colIndex < rowHeaderGrades.LastCellNum
                    Dim gradeCell = rowHeaderGrades.GetCell(colIndex)
                    ' A missing header cell gives Nothing, which compares unequal to "GR" and ends
                    ' the scan.
                    Dim grade = If(gradeCell IsNot Nothing, gradeCell.ToString().Trim().ToUpper(), Nothing)

                    ' Stop at the first column that is not a GRADE column (GR)
                    If grade <> "GR" Then Exit While

                    Dim aliasCell = rowHeaderAliases.GetCell(colIndex)
                    Dim alias_name As String = aliasCell?.ToString()
                    ' A blank alias is named after its column, such as "Course6". The same alias
                    ' twice would add a duplicate column name and throw, ending in the
                    ' read-failure alert.
                    If String.IsNullOrWhiteSpace(alias_name) Then alias_name = "Course" & colIndex

                    dt.Columns.Add(alias_name & "_GR") ' Grade
                    dt.Columns.Add(alias_name & "_CV") ' Credit Value
                    dt.Columns.Add(alias_name & "_CH") ' Credit Hour
                    dt.Columns.Add(alias_name & "_GP") ' Grade Point
                    ' courseAliases keeps header order, which the data loop relies on to walk the
                    ' same column positions.
                    courseAliases.Add(alias_name)

                    ' Move by 4 because each course block has GR, CV, CH, GP
                    colIndex += 4
                End While

                ' Add cumulative columns after all course blocks
                dt.Columns.Add("TGP")
                dt.Columns.Add("TCRH")
                dt.Columns.Add("GPA")
                dt.Columns.Add("Class")

                ' ---------- Data Rows ----------
                For row = 4 To sheet.LastRowNum
                    ' GetRow returns Nothing for rows never written. Rows with a blank index cell
                    ' are skipped too, so gaps in the sheet add no preview rows.
                    Dim dataRow = sheet.GetRow(row)
                    If dataRow Is Nothing OrElse String.IsNullOrWhiteSpace(dataRow.GetCell(0)?.ToString()) Then
                        Continue For
                    End If

                    Dim newRow = dt.NewRow()
                    ' ?.ToString() leaves a missing cell as Nothing, which the DataRow stores as
                    ' DBNull. The summary and SafeDecimal both treat that as empty.
                    newRow("IndexNumber") = dataRow.GetCell(0)?.ToString()
                    newRow("FullName") = dataRow.GetCell(1)?.ToString()

                    ' Reset to column 2 so each row is read at the same block positions the header
                    ' scan found.
                    colIndex = 2
                    For Each alias_name In courseAliases
                        newRow(alias_name & "_GR") = dataRow.GetCell(colIndex)?.ToString()                     ' Grade
                        newRow(alias_name & "_CV") = dataRow.GetCell(colIndex + 1)?.ToString()                 ' Credit Value
                        newRow(alias_name & "_CH") = dataRow.GetCell(colIndex + 2)?.ToString()                 ' Credit Hour
                        newRow(alias_name & "_GP") = dataRow.GetCell(colIndex + 3)?.ToString()                 ' Grade Point
                        colIndex += 4
                    Next

                    ' After the course loop colIndex points just past the last block, e.g. column
                    ' 14 for three courses. TGP, TCRH, GPA and Class are read from there in that
                    ' order.
                    newRow("TGP") = dataRow.GetCell(colIndex)?.ToString()
                    newRow("TCRH") = dataRow.GetCell(colIndex + 1)?.ToString()
                    newRow("GPA") = dataRow.GetCell(colIndex + 2)?.ToString()
                    newRow("Class") = dataRow.GetCell(colIndex + 3)?.ToString()

                    dt.Rows.Add(newRow)
                Next
            End Using
        Catch ex As Exception
            ' Any read error, including a mislabelled file or a duplicate alias, lands here before
            ' Session or the grid change.
            ShowAlert("Failed to read Excel file: " & ex.Message, "error")
            Exit Sub
        End Try

        ' Save & Bind Preview
        Session("PreviewData") = dt
        ' The table just stored in Session is what btnUpload_Click processes, so previewing
        ' another file replaces it.
        gvPreview.DataSource = dt
        gvPreview.DataBind()
        ' Enabling Upload here ties it to a successful read, since every failure above returns
        ' first.
        btnUpload.Enabled = True

        ' ---------- Build Summary ----------
        Dim summary As New StringBuilder()
        summary.AppendLine("<b>Preview Summary</b><br/>")
        summary.AppendLine($"Total Students: {dt.Rows.Count}<br/>")
        summary.AppendLine($"Total Courses Detected: {courseAliases.Count}<br/>")
        summary.AppendLine("Cumulative Columns: TGP, TCRH, GPA, Class<br/>")
        summary.AppendLine($"Columns in Preview: {dt.Columns.Count}<br/>")
        ' Aliases come from the uploaded file, so they are HTML-encoded before going into the
        ' literal.
        summary.AppendLine("Courses: " & String.Join(", ", courseAliases.Select(Function(a) HttpUtility.HtmlEncode(a))) & "<br/><br/>")

        ' Detect missing/empty cells
        Dim emptyCellCount = 0
        ' Every column counts, course blocks and cumulative cells alike, so one student missing a
        ' whole course block adds four.
        For Each row As DataRow In dt.Rows
            For Each col As DataColumn In dt.Columns
                If String.IsNullOrWhiteSpace(row(col).ToString()) Then
                    emptyCellCount += 1
                End If
            Next
        Next
        summary.AppendLine($"Total Empty/Missing Cells: {emptyCellCount}<br/>")

        ' Students with incomplete summary info (cumulative)
        Dim incompleteStudents As New List(Of String)
        For Each row As DataRow In dt.Rows
            ' A student is listed if any one of the four cumulative cells is blank.
            If String.IsNullOrWhiteSpace(row("TGP").ToString()) _
           Or String.IsNullOrWhiteSpace(row("TCRH").ToString()) _
           Or String.IsNullOrWhiteSpace(row("GPA").ToString()) _
           Or String.IsNullOrWhiteSpace(row("Class").ToString()) Then
                incompleteStudents.Add(HttpUtility.HtmlEncode(row("IndexNumber").ToString() & " - " & row("FullName").ToString()))
            End If
        Next
        If incompleteStudents.Count > 0 Then
            summary.AppendLine("Students with incomplete cumulative info:<br/>" &
                           String.Join("<br/>", incompleteStudents) & "<br/>")
        End If

        ' Display preview summary
        litSummary.Text = $"<div class='summary-box'>{summary}</div>"

        ' This is the only ShowAlert reached on a successful preview.
        ShowAlert("Preview loaded successfully with summary.", "success")
    End Sub

    ' ---------- Upload ----------
    Protected Sub btnUpload_Click(sender As Object, e As EventArgs)
        ' dryRun is fixed at False, so below only isSuperAdmin decides whether writes happen. For
        ' a super-admin every write branch only logs a [DRY-RUN] line.
        Dim dryRun As Boolean = False ' default false
        litSummary.Text = ""          ' reset summary

        ' Upload works only from the table stored by the last preview, not from the file control.
        Dim sourceDT = TryCast(Session("PreviewData"), DataTable)
        If sourceDT Is Nothing Then
            ShowAlert("Please preview the file first.", "warning")
            Exit Sub
        End If

        ' Convert.ToInt32 and Convert.ToBoolean turn a missing session value into 0 and False, so
        ' an absent IS_SUPERADMIN lets writes go ahead.
        Dim sessionid As Integer = Convert.ToInt32(ddlSession.SelectedValue)
        Dim levelid As Integer = Convert.ToInt32(ddlLevel.SelectedValue)
        Dim semesterid As Integer = Convert.ToInt32(ddlSemester.SelectedValue)
        Dim uploadedBy As Integer = Convert.ToInt32(Session("USER_ID"))
        Dim isSuperAdmin As Boolean = Convert.ToBoolean(Session("IS_SUPERADMIN"))

        Dim summary As New StringBuilder()
        ' Clone copies only the column layout, so errorDT holds failed rows in the same shape as
        ' the preview.
        Dim errorDT As DataTable = sourceDT.Clone()

        ' Show processing alert
        Dim processingScript As String = "
Swal.fire({
    title: 'Processing...',
    html: 'Uploading and inserting data, please wait...',
    allowOutsideClick: false,
    didOpen: () => { Swal.showLoading(); }
});
"
        ' Startup scripts run once the response reaches the browser. The later DoneAlert Swal.fire
        ' call replaces this box.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ProcessingAlert", processingScript, True)

        ' One connection serves every lookup and write for all rows. Exceptions here are not
        ' caught, so a failure midway leaves earlier rows already saved.
        Using con = DatabaseHelper.GetConnection()

            For Each dataRow As DataRow In sourceDT.Rows
                Dim indexNumber = dataRow("IndexNumber").ToString()
                Dim fullName = dataRow("FullName").ToString()
                Dim studentId As Integer = 0 ' initialize before logic

                ' Check if student exists
                Dim getStudentCmd As New MySqlCommand("SELECT student_id FROM students WHERE matric_no=@idx", con)
                getStudentCmd.Parameters.AddWithValue("@idx", indexNumber)
                ' ExecuteScalar returns Nothing when no student has that matric_no.
                Dim studentObj = getStudentCmd.ExecuteScalar()

                If studentObj Is Nothing Then
                    If Not isSuperAdmin AndAlso Not dryRun Then
                        ' Insert new student
                        Dim ins As New MySqlCommand("
INSERT INTO students(matric_no, full_name)
VALUES(@idx,@name);
SELECT LAST_INSERT_ID();", con)
                        ins.Parameters.AddWithValue("@idx", indexNumber)
                        ins.Parameters.AddWithValue("@name", fullName)
                        ' The INSERT and LAST_INSERT_ID() run as one batch, and ExecuteScalar
                        ' returns the new id from the second statement.
                        studentId = Convert.ToInt32(ins.ExecuteScalar())
                        summary.AppendLine($"<span style='color:blue'>[INSERT] Student '{HttpUtility.HtmlEncode(indexNumber)} - {HttpUtility.HtmlEncode(fullName)}' inserted with ID {studentId}.</span><br/>")
                    Else
                        summary.AppendLine($"<span style='color:blue'>[DRY-RUN] Student '{HttpUtility.HtmlEncode(indexNumber)} - {HttpUtility.HtmlEncode(fullName)}' would be inserted.</span><br/>")
                        ' With no saved student the id stays 0, and the result and totals steps
                        ' below run with student_id 0.
                        studentId = 0 ' dryRun fallback
                    End If
                Else
                    studentId = Convert.ToInt32(studentObj)
                    If Not isSuperAdmin Then
                        summary.AppendLine($"<span style='color:green'>[INFO] Student '{HttpUtility.HtmlEncode(indexNumber)} - {HttpUtility.HtmlEncode(fullName)}' exists → proceed or update.</span><br/>")
                    End If
                End If

                ' Process courses
                Dim grColumns As List(Of DataColumn) = sourceDT.Columns.Cast(Of DataColumn)().Where(Function(c) c.ColumnName.Contains("_GR")).ToList()

                ' Each column whose name contains "_GR" marks one course block. The list is
                ' rebuilt for every row from the same columns.
                For Each col In grColumns
                    Dim alias_name As String = col.ColumnName.Replace("_GR", "")

                    Dim grade As String = dataRow(alias_name & "_GR").ToString()
                    ' SafeDecimal turns blank or non-numeric cells into 0, so a missing credit
                    ' value is saved as 0 rather than failing.
                    Dim credit_value As Decimal = SafeDecimal(dataRow(alias_name & "_CV"))
                    Dim credit_hour As Decimal = SafeDecimal(dataRow(alias_name & "_CH"))
                    Dim grade_point As Decimal = SafeDecimal(dataRow(alias_name & "_GP"))

                    ' Example: credit hour 3 and grade point 4 give total_grade_point 12. The
                    ' file's GP value is used, not one derived from the grade letter.
                    Dim total_grade_point = credit_hour * grade_point

                    ' Look up Offering
                    Dim getOfferingCmd As New MySqlCommand("
SELECT co.offering_id 
FROM courses c
INNER JOIN course_aliases ca ON ca.course_id=c.course_id
INNER JOIN course_offerings co ON co.course_id=c.course_id
WHERE ca.alias_name=@alias AND co.level_id=@lvl AND co.semester_id=@sem", con)
                    getOfferingCmd.Parameters.AddWithValue("@alias", alias_name)
                    getOfferingCmd.Parameters.AddWithValue("@lvl", levelid)
                    getOfferingCmd.Parameters.AddWithValue("@sem", semesterid)

                    ' If several offerings match the alias for this level and semester,
                    ' ExecuteScalar takes the first; if none match, it returns Nothing.
                    Dim offeringObj = getOfferingCmd.ExecuteScalar()
                    If offeringObj Is Nothing Then
                        summary.AppendLine($"<span style='color:red'>[WARNING] Course '{HttpUtility.HtmlEncode(alias_name)}' not mapped for level {levelid}, semester {semesterid}.</span><br/>")
                        ' Copy the row into the error rows
                        Dim newRowError As DataRow = errorDT.NewRow()
                        ' The whole student row is copied once per unmapped course, so a student
                        ' with two unmapped courses appears twice in errorDT and counts as two
                        ' errors.
                        newRowError.ItemArray = dataRow.ItemArray.Clone()
                        errorDT.Rows.Add(newRowError)
                    Else
                        Dim offeringId As Integer = Convert.ToInt32(offeringObj)

                        ' Student, offering and session together decide between the INSERT and
                        ' UPDATE branches below.
                        Dim checkExistCmd As New MySqlCommand("
SELECT COUNT(*) FROM results
WHERE student_id=@sid AND offering_id=@oid AND session_id=@sess", con)
                        checkExistCmd.Parameters.AddWithValue("@sid", studentId)
                        checkExistCmd.Parameters.AddWithValue("@oid", offeringId)
                        checkExistCmd.Parameters.AddWithValue("@sess", sessionid)

                        Dim exists As Integer = Convert.ToInt32(checkExistCmd.ExecuteScalar())

                        If exists = 0 Then
                            ' Safe behavior for dryRun or superadmin
                            If Not isSuperAdmin AndAlso Not dryRun Then
                                Dim ins As New MySqlCommand("
INSERT INTO results(student_id, offering_id, session_id, credit_value, credit_hour, grade, grade_point, total_grade_point, uploaded_by)
VALUES(@sid,@oid,@sess,@cv,@ch,@gr,@gp,@tgp,@by)", con)
                                ins.Parameters.AddWithValue("@sid", studentId)
                                ins.Parameters.AddWithValue("@oid", offeringId)
                                ins.Parameters.AddWithValue("@sess", sessionid)
                                ins.Parameters.AddWithValue("@cv", credit_value)
                                ins.Parameters.AddWithValue("@ch", credit_hour)
                                ins.Parameters.AddWithValue("@gr", grade)
                                ins.Parameters.AddWithValue("@gp", grade_point)
                                ins.Parameters.AddWithValue("@tgp", total_grade_point)
                                ins.Parameters.AddWithValue("@by", uploadedBy)
                                ' A new result records uploadedBy, which the UPDATE branch also
                                ' overwrites on later uploads.
                                ins.ExecuteNonQuery()
                                summary.AppendLine($"<span style='color:blue'>[INSERT] Result for '{HttpUtility.HtmlEncode(alias_name)}' inserted for student '{HttpUtility.HtmlEncode(indexNumber)}'.</span><br/>")
                            Else
                                summary.AppendLine($"<span style='color:blue'>[DRY-RUN] Result for '{HttpUtility.HtmlEncode(alias_name)}' would be inserted for student '{HttpUtility.HtmlEncode(indexNumber)}'.</span><br/>")
                            End If
                        Else
                            ' Update existing result
                            If Not isSuperAdmin AndAlso Not dryRun Then
                                Dim upd As New MySqlCommand("
UPDATE results SET credit_value=@cv, credit_hour=@ch, grade=@gr, grade_point=@gp, total_grade_point=@tgp, uploaded_by=@by
WHERE student_id=@sid AND offering_id=@oid AND session_id=@sess", con)
                                upd.Parameters.AddWithValue("@cv", credit_value)
                                upd.Parameters.AddWithValue("@ch", credit_hour)
                                upd.Parameters.AddWithValue("@gr", grade)
                                upd.Parameters.AddWithValue("@gp", grade_point)
                                upd.Parameters.AddWithValue("@tgp", total_grade_point)
                                upd.Parameters.AddWithValue("@by", uploadedBy)
                                upd.Parameters.AddWithValue("@sid", studentId)
                                upd.Parameters.AddWithValue("@oid", offeringId)
                                upd.Parameters.AddWithValue("@sess", sessionid)
                                ' Every column except the three key fields is replaced with the
                                ' file's values.
                                upd.ExecuteNonQuery()
                                summary.AppendLine($"<span style='color:orange'>[UPDATE] Result for '{HttpUtility.HtmlEncode(alias_name)}' updated for student '{HttpUtility.HtmlEncode(indexNumber)}'.</span><br/>")
                            Else
                                summary.AppendLine($"<span style='color:orange'>[DRY-RUN] Result for '{HttpUtility.HtmlEncode(alias_name)}' would be updated for student '{HttpUtility.HtmlEncode(indexNumber)}'.</span><br/>")
                            End If
                        End If
                    End If
                Next

                ' ===== Insert Cumulative Totals =====
                Dim sumTGP As Decimal = 0D
                Dim sumTCRH As Decimal = 0D
                Dim sgpa As Decimal = 0D
                Dim sgpaGrade As String = ""

                ' Blank cumulative cells are DBNull and keep the 0 or empty-string defaults above.
                If dataRow.Table.Columns.Contains("TGP") AndAlso Not IsDBNull(dataRow("TGP")) Then
                    sumTGP = SafeDecimal(dataRow("TGP"))
                End If

                If dataRow.Table.Columns.Contains("TCRH") AndAlso Not IsDBNull(dataRow("TCRH")) Then
                    sumTCRH = SafeDecimal(dataRow("TCRH"))
                End If

                If dataRow.Table.Columns.Contains("GPA") AndAlso Not IsDBNull(dataRow("GPA")) Then
                    sgpa = SafeDecimal(dataRow("GPA"))
                End If

                ' DataTable column lookup ignores case when there is no exact match, so "CLASS"
                ' finds the preview's "Class" column.
                If dataRow.Table.Columns.Contains("CLASS") AndAlso Not IsDBNull(dataRow("CLASS")) Then
                    sgpaGrade = dataRow("CLASS").ToString().Trim()
                End If

                ' Totals are written even when some of the student's courses were unmapped. ON
                ' DUPLICATE KEY turns a repeat upload for the same key into an update and stamps
                ' updated_at.
                If Not isSuperAdmin AndAlso Not dryRun Then
                    Dim ins As New MySqlCommand("
INSERT INTO semester_gpa
(student_id, level_id, semester_id, session_id,
 total_credit_hours, total_grade_points, gpa, cgpa, sgpa_grade)
VALUES
(@sid,@lvl,@sem,@sess,@tcrh,@tgp,@gpa,@cgpa,@sgpaGrade)
ON DUPLICATE KEY UPDATE
 total_credit_hours = VALUES(total_credit_hours),
 total_grade_points = VALUES(total_grade_points),
 gpa = VALUES(gpa),
 cgpa = VALUES(cgpa),
 sgpa_grade = VALUES(sgpa_grade),
 updated_at = NOW();", con)
                    ins.Parameters.AddWithValue("@sid", studentId)
                    ins.Parameters.AddWithValue("@lvl", levelid)
                    ins.Parameters.AddWithValue("@sem", semesterid)
                    ins.Parameters.AddWithValue("@sess", sessionid)
                    ins.Parameters.AddWithValue("@tcrh", sumTCRH)
                    ins.Parameters.AddWithValue("@tgp", sumTGP)
                    ins.Parameters.AddWithValue("@gpa", sgpa)
                    ' cgpa receives the same value as gpa from the file.
                    ins.Parameters.AddWithValue("@cgpa", sgpa)
                    ins.Parameters.AddWithValue("@sgpaGrade", sgpaGrade)

                    ' MySQL reports 1 affected row for a fresh insert and 2 for an update through
                    ' ON DUPLICATE KEY, so anything other than 1 is logged as an update.
                    Dim rowsAffected = ins.ExecuteNonQuery()
                    If rowsAffected = 1 Then
                        summary.AppendLine($"<span style='color:purple'>[TOTALS] Semester totals inserted for student '{HttpUtility.HtmlEncode(indexNumber)}'.</span><br/>")
                    Else
                        summary.AppendLine($"<span style='color:orange'>[TOTALS] Semester totals updated for student '{HttpUtility.HtmlEncode(indexNumber)}'.</span><br/>")
                    End If
                Else
                    summary.AppendLine($"<span style='color:purple'>[DRY-RUN] Semester totals would be inserted/updated for student '{HttpUtility.HtmlEncode(indexNumber)}'.</span><br/>")
                End If
            Next
        End Using

        ' Session("PreviewData") is left in place, so pressing Upload again reprocesses the same
        ' table.
        Session("ErrorRows") = errorDT
        gvPreview.DataSource = Nothing
        ' Clearing the grid leaves the log box added below as the visible result.
        gvPreview.DataBind()
        ' Show summary in colorful box
        Dim ltr As New Literal()
        ltr.Text = $"<div style='max-height:400px;overflow:auto;background:#000;color:#00ff00;padding:15px;font-family:consolas;font-size:13px'>{summary}</div>"
        ' The Literal is added at run time, so it appears only in this response and is gone after
        ' the next postback.
        gvPreview.Parent.Controls.Add(ltr)

        ' Replace processing alert with final summary
        Dim title As String = If(errorDT.Rows.Count > 0, "Completed with Errors", "Upload Completed")
        ' The error count is the number of unmapped-course copies in errorDT, not the number of
        ' distinct students.
        Dim msg As String = $"Processed {sourceDT.Rows.Count} rows. {errorDT.Rows.Count} errors."
        Dim icon As String = If(errorDT.Rows.Count > 0, "warning", "success")

        ' title, msg and icon are built only from fixed text and integer counts before going into
        ' the script.
        Dim alertScript As String = $"
Swal.fire({{
    title: '{title}',
    html: '{msg}',
    timer: 4000,
    icon: '{icon}',
    confirmButtonText: 'OK'
}});
"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "DoneAlert", alertScript, True)
    End Sub

    ' ---------- Helpers ----------
    Private Function SafeDecimal(value As Object) As Decimal
        ' Any value whose text is not a number, including DBNull's empty text, becomes 0.
        ' Decimal.TryParse uses the server's current culture.
        If value Is Nothing Then Return 0D
        Dim d As Decimal
        If Decimal.TryParse(value.ToString(), d) Then
            Return d
        Else
            Return 0D
        End If
    End Function

    Private Sub ShowAlert(message As String, type As String)
        ' The message is HTML-encoded, then JavaScript-encoded for the SweetAlert title. Every
        ' call uses the key "alert", and the ScriptManager keeps only the first script registered
        ' under a given type and key in a request.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alert",
            $"Swal.fire({{icon:'{HttpUtility.JavaScriptStringEncode(type)}',title:'{HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(message))}'}});", True)
    End Sub

End Class
