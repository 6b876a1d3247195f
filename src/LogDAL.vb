Imports MySql.Data.MySqlClient
''' <summary>
''' Declares no members, so it adds no data access of its own.
''' </summary>
Public Class LogDAL

End Class
