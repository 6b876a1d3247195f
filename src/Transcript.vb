''' <summary>
''' Declares no members, so it carries no transcript data yet.
''' </summary>
Public Class Transcript

End Class
