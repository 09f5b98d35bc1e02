' Sets up Web API routing, with attribute routes first and then convention templates under api/.
' Routes are tried in the order they are added, and the first template that fits the URL wins, so
' a new route has to go where no earlier template takes its URLs.
Imports System.Web.Http

Public Module WebApiConfig
    Public Sub Register(config As HttpConfiguration)
        ' Web API configuration and services

        ' Web API routes
        config.MapHttpAttributeRoutes()
        ' Matches exactly three segments, for example api/Orders/Save gives action Save; it has no
        ' defaults, so shorter paths fall through.
        config.Routes.MapHttpRoute(
            name:="PostAction",
            routeTemplate:="api/{controller}/{action}"
        )
        ' Each literal middle segment ties its route to one action, for example
        ' api/Tours/GetTourGuide/2 sets pagenum to 2.
        config.Routes.MapHttpRoute("GetTourGuide", "api/{controller}/GetTourGuide/{pagenum}")
        config.Routes.MapHttpRoute("GetBookingSchedule", "api/{controller}/GetBookingSchedule/{direction}/{pagenum}")
        config.Routes.MapHttpRoute("ReadPDFToText", "api/{controller}/ReadPDFToText/{securitytoken}/{recordtypeid}/{actioncount}/{seqnum}")
        ' Reached by two-segment paths such as api/Orders, where id is left unset.
        config.Routes.MapHttpRoute(
            name:="DefaultApi",
            routeTemplate:="api/{controller}/{id}",
            defaults:=New With {.id = RouteParameter.Optional}
        )
        config.Routes.MapHttpRoute(
            name:="SecureActionApi",
            routeTemplate:="api/{controller}/{action}/{securitytoken}"
        )

        config.Routes.MapHttpRoute(
            name:="GetCompanyBillableTime",
            routeTemplate:="api/{controller}/GetCompanyBillableTime/{securitytoken}/{companyguidid}/{recordtypeid}",
            defaults:=New With {.securitytoken = "", .companyguidid = 0, .recordtypeid = 1}
        )

        config.Routes.MapHttpRoute(
            name:="GetQueueWorkLoad",
            routeTemplate:="api/{controller}/GetQueueWorkLoad/{securitytoken}/{queueid}",
            defaults:=New With {.securitytoken = "", .queueid = 0}
        )

        ' For example, api/Stats/GetSummaryCounters/abc/3 binds recordtypeid 3 and takes pagemode
        ' 2 from the defaults.
        config.Routes.MapHttpRoute(
            name:="GetSummaryCounters",
            routeTemplate:="api/{controller}/GetSummaryCounters/{securitytoken}/{recordtypeid}/{pagemode}",
            defaults:=New With {.securitytoken = "", .recordtypeid = 1, .pagemode = 2}
        )

        config.Routes.MapHttpRoute(
            name:="GetAuditLogDetails",
            routeTemplate:="api/{controller}/GetAuditLogDetails/{securitytoken}/{recordid}/{actioncount}",
            defaults:=New With {.securitytoken = "", .recordid = 0, .actioncount = 0}
        )


        ' Registered last, so it only sees URLs that no earlier template accepted.
        config.Routes.MapHttpRoute(
            name:="ActionApi",
            routeTemplate:="api/{controller}/{action}/{id}",
            defaults:=New With {.id = RouteParameter.Optional}
        )

    End Sub
End Module
