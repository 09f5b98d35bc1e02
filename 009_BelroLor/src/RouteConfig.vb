Imports System.Web.Mvc
Imports System.Web.Routing

' MVC routes (AccountController, whose actions take their value as Param); called from Global.asax after the Web API routes. Existing files
' (the .aspx pages) are served as they are, the route table is not consulted for them.
Public Module RouteConfig
    Public Sub RegisterRoutes(ByVal routes As RouteCollection)
        routes.IgnoreRoute("{resource}.axd/{*pathInfo}")

        routes.MapRoute(
            name:="Default",
            url:="{controller}/{action}/{Param}",
            defaults:=New With {.action = "Index", .Param = UrlParameter.Optional}
        )
    End Sub
End Module
