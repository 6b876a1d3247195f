Imports System.Web.Routing
Imports System.Web.UI
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Public Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)

        ' Runs once at application start. It fills the shared route and bundle tables that every
        ' later request uses.
        RouteConfig.RegisterRoutes(RouteTable.Routes)
        BundleConfig.RegisterBundles(System.Web.Optimization.BundleTable.Bundles)
    End Sub

End Class
