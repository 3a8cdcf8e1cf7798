Imports System.Web.Mvc
Imports System.Web.Routing

Partial Public Class MvcApplication
    Inherits System.Web.HttpApplication

    Sub Application_Start()
        ' Areas register before the main routes, so area routes are matched first.
        AreaRegistration.RegisterAllAreas()

        RegisterRoutes(RouteTable.Routes)
    End Sub

End Class
