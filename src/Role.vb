''' <summary>
''' Declares no members, so it carries no role data yet.
''' </summary>
Public Class Role

End Class
