Public Partial Class SiteMaster
    Inherits System.Web.UI.MasterPage

    ''' <summary>
    ''' Empty handler, so the master page adds no per-request logic of its own.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub
End Class
