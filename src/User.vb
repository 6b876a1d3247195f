''' <summary>
''' Declares no members, so it carries no user data yet.
''' </summary>
Public Class User

End Class
