Imports MySql.Data.MySqlClient
Imports System.Data

''' <summary>
''' Read-only queries over the results table, joined to its lookup tables for display.
''' </summary>
Public Class ResultDAL

    ' Search Results
    Public Shared Function GetStudentResults(search As String, sessionId As Integer, levelId As Integer, semesterId As Integer) As DataTable
        Dim dt As New DataTable()
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()
            Using cmd As New MySqlCommand()
                cmd.Connection = conn
                ' INNER JOINs drop any result row whose student, level, semester or session row is
                ' missing. A value of 0 for any id turns that filter off, so sessionId 0 with
                ' levelId 2 returns level 2 results from every session. Rows are sorted by student
                ' name, then course name.
                cmd.CommandText = "
                    SELECT r.result_id, r.student_id, r.course_name, r.grade, r.score,
                           s.student_name, s.index_number,
                           l.level_name, sem.semester_name, sess.session_name
                    FROM results r
                    INNER JOIN students s ON r.student_id = s.student_id
                    INNER JOIN levels l ON r.level_id = l.level_id
                    INNER JOIN semesters sem ON r.semester_id = sem.semester_id
                    INNER JOIN sessions sess ON r.session_id = sess.session_id
                    WHERE (@search = '' OR s.student_name LIKE @search OR s.index_number LIKE @search)
                      AND (@sessionId = 0 OR r.session_id = @sessionId)
                      AND (@levelId = 0 OR r.level_id = @levelId)
                      AND (@semesterId = 0 OR r.semester_id = @semesterId)
                    ORDER BY s.student_name, r.course_name
                "
                ' The text is wrapped in wildcards, so "ann" matches "Joanna" and an index number
                ' containing "ann". An empty or Nothing search becomes "%%", which matches every
                ' row with a non-null name.
                cmd.Parameters.AddWithValue("@search", "%" & search & "%")
                cmd.Parameters.AddWithValue("@sessionId", sessionId)
                cmd.Parameters.AddWithValue("@levelId", levelId)
                cmd.Parameters.AddWithValue("@semesterId", semesterId)

                Using da As New MySqlDataAdapter(cmd)
                    ' Fill runs on the already open connection. With no matches, an empty table
                    ' with the selected columns is returned.
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

End Class
