' Adds HandleErrorAttribute globally, so every MVC action gets its unhandled-exception handling.
Option Infer On

Imports System.Web.Mvc

Public Module FilterConfig
    Public Sub RegisterGlobalFilters(ByVal filters As GlobalFilterCollection)
        filters.Add(New HandleErrorAttribute())
    End Sub
End Module
