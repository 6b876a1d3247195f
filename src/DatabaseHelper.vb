Imports MySql.Data.MySqlClient
Imports System.Configuration

Public Class DatabaseHelper
    ''' <summary>
    ''' Read once, when the class is first used, from the MySqlConnection entry in the
    ''' configuration's connection strings section.
    ''' </summary>
    Private Shared connectionString As String = ConfigurationManager.ConnectionStrings("MySqlConnection").ConnectionString

    Public Shared Function GetConnection() As MySqlConnection
        Dim conn As New MySqlConnection(connectionString)
        ' The connection comes back already open. The caller owns it and must dispose it, as the
        ' DAL methods do with Using.
        conn.Open()
        Return conn
    End Function
End Class
