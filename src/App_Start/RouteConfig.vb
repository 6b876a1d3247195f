Imports System.Web.Routing

Public Module RouteConfig

    ' Gives each page its extensionless address; the .aspx addresses keep working.
    Public Sub RegisterRoutes(routes As RouteCollection)
        For Each page In {"Default", "Login", "Dashboard", "Courses", "CourseOffering", "UsersManagement",
                          "RoleManagement", "UploadSemesterResults", "ViewResults", "ResultView", "Unauthorized"}
            routes.MapPageRoute(page, page, "~/" & page & ".aspx")
        Next
    End Sub

End Module
