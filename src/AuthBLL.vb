Imports MySql.Data.MySqlClient
Imports System.Data

Public Class AuthBLL

    ' Returns the user's row (user_id, full_name, role_name) when the username exists, the account
    ' is active and the password matches the stored hash; otherwise Nothing.
    Public Shared Function Login(username As String, password As String) As DataRow
        Dim dt As New DataTable()
        Using conn As MySqlConnection = DatabaseHelper.GetConnection()
            Using cmd As New MySqlCommand("
                SELECT u.user_id, u.full_name, u.password_hash, r.role_name
                FROM users u
                INNER JOIN roles r ON u.role_id = r.role_id
                WHERE u.username = @username AND u.is_active = 1", conn)
                cmd.Parameters.AddWithValue("@username", username)
                Using da As New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        For Each row As DataRow In dt.Rows
            If PasswordHasher.VerifyPassword(password, row("password_hash").ToString()) Then Return row
        Next
        Return Nothing
    End Function

End Class
