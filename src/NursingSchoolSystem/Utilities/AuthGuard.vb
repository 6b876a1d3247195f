' Sends any request whose session holds no USER_ID to the login page, and Redirect's default form
' ends the response there.
Imports System.Web

Namespace NursingSchoolSystem.Utilities
Public Class AuthGuard

    Public Shared Sub Protect()

        If HttpContext.Current.Session("USER_ID") Is Nothing Then
            HttpContext.Current.Response.Redirect("~/Login.aspx")
        End If

    End Sub

End Class
End Namespace
