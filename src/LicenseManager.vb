''' <summary>
''' Declares no members, so it defines no behaviour of its own.
''' </summary>
Public Class LicenseManager

End Class
