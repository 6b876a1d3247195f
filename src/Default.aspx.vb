Imports System.Web.UI
Public Class _Default
    Inherits Page

    ''' <summary>
    ''' The Load handler has an empty body, so nothing runs on load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
