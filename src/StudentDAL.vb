Imports MySql.Data.MySqlClient

Public Class StudentDAL

    ' Auto-Suggest Search
    Public Shared Function SearchStudents(prefix As String) As List(Of String)
        Dim studentList As New List(Of String)()
        ' Opened per call and closed by Using, because suggestions are requested repeatedly as
        ' staff type.
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()
            Using cmd As New MySqlCommand()
                cmd.Connection = conn
                cmd.CommandText = "
                    SELECT student_name 
                    FROM students 
                    WHERE student_name LIKE @prefix 
                    OR index_number LIKE @prefix
                    ORDER BY student_name
                    LIMIT 10
                "
                ' Only a trailing wildcard is used, so "Ab" matches names or index numbers that
                ' start with "Ab". An empty prefix matches everything and yields the first ten
                ' names alphabetically.
                cmd.Parameters.AddWithValue("@prefix", prefix & "%")
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Only the name is returned, even when the match came from the index
                        ' number.
                        studentList.Add(reader("student_name").ToString())
                    End While
                End Using
            End Using
        End Using
        Return studentList
    End Function


End Class
