''' <summary>
''' Declares no members, so it carries no result data yet.
''' </summary>
Public Class Result

End Class
