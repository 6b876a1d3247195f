' Writes one activity_logs row per call, recording the given user and action together with the
' requesting client's IP address and the web server's machine name. Every failure is swallowed,
' whether it is a database error or a missing HttpContext. Callers therefore never see an
' exception from logging.
Imports System.Web
Imports System.Environment
Imports MySql.Data.MySqlClient
Namespace NursingSchoolSystem.Utilities
Public Class Logger

    Public Shared Sub WriteLog(userId As Integer, action As String)

        Try
            Using con As MySqlConnection = DatabaseHelper.GetConnection()


                Using cmd As New MySqlCommand("
                        INSERT INTO activity_logs (user_id, action, ip_address, machine_name)
                        VALUES (@uid, @action, @ip, @machine)", con)

                    cmd.Parameters.AddWithValue("@uid", userId)
                    cmd.Parameters.AddWithValue("@action", action)
                    cmd.Parameters.AddWithValue("@ip", HttpContext.Current.Request.UserHostAddress)
                    ' MachineName is the server running this code, not the client.
                    cmd.Parameters.AddWithValue("@machine", System.Environment.MachineName)

                    cmd.ExecuteNonQuery()
                End Using

            End Using
        Catch
            'logging must never break system
        End Try

    End Sub

End Class
End Namespace
