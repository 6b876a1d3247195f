''' <summary>
''' Declares no members, so it carries no student data yet.
''' </summary>
Public Class Student

End Class
