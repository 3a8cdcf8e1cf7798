' Starts the MVC application by registering areas and then the default routing table once, when
' the application starts.
Imports System.Web.Mvc
Imports System.Web.Routing

Partial Public Class MvcApplication
    Inherits System.Web.HttpApplication

    Shared Sub RegisterRoutes(ByVal routes As RouteCollection)
        ' Requests for .axd handler resources skip MVC routing.
        routes.IgnoreRoute("{resource}.axd/{*pathInfo}")
        ' With these defaults, / maps to Home.Index and id may be omitted.
        routes.MapRoute("Default", "{controller}/{action}/{id}", New With {.controller = "Home", .action = "Index", .id = UrlParameter.Optional})
    End Sub

    Sub Application_Start()
        AreaRegistration.RegisterAllAreas()

        RegisterRoutes(RouteTable.Routes)
    End Sub

End Class
