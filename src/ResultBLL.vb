' Supplies lookup lists of academic sessions, levels and semesters, and the student result rows
' used for searching. The three lists are read straight from the database through one private
' helper. The result search is passed on unchanged to ResultDAL.
Imports MySql.Data.MySqlClient
Imports System.Data

Public Class ResultBLL

    Public Shared Function GetAcademicSessions() As DataTable
        ' Ordered by descending ID, so the highest session_id comes first.
        Return GetTable("SELECT session_id, session_name FROM academic_sessions ORDER BY session_id DESC")
    End Function

    Public Shared Function GetLevels() As DataTable
        Return GetTable("SELECT level_id, level_name FROM levels ORDER BY level_id")
    End Function

    Public Shared Function GetSemesters() As DataTable
        Return GetTable("SELECT semester_id, semester_name FROM semesters ORDER BY semester_id")
    End Function

    Public Shared Function GetStudentResults(search As String, sessionId As Integer, levelId As Integer, semesterId As Integer) As DataTable
        Return ResultDAL.GetStudentResults(search, sessionId, levelId, semesterId)
    End Function

    ''' <summary>
    ''' Runs a fixed query with no parameters into a new table; the Using blocks close the
    ''' connection even if Fill throws.
    ''' </summary>
    Private Shared Function GetTable(sql As String) As DataTable
        Dim dt As New DataTable()
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()
            Using da As New MySqlDataAdapter(sql, conn)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

End Class
