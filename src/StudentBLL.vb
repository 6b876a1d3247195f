''' <summary>
''' Hands a search prefix to StudentDAL.SearchStudents and returns its list as is.
''' </summary>
Public Class StudentBLL

    Public Shared Function SearchStudents(prefix As String) As List(Of String)
        Return StudentDAL.SearchStudents(prefix)
    End Function

End Class
