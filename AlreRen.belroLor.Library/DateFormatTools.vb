Imports System.Web

''' <summary>
''' The rest of DateFormatTools, whose body stands in 009_BelroLor/src/ClientUtils.vb (built here, once): the
''' constructor without a connection string that the services, 003, 010 and 011 use. It takes the region and
''' database timezone from the loaded GlobalSettings, and the culture and timezone of the signed-in user
''' when there is one (else the culture the process runs with).
''' </summary>
Partial Public Class DateFormatTools

    Public Sub New()
        MyBase.New()
        _intRegionID = _oGlobalSettings.Region
        oTimezoneFormatTools.Region = _intRegionID
        oTimezoneFormatTools.DatabaseTimezone = _oGlobalSettings.DatabaseTimezone
        oTimezoneFormatTools.Culture = System.Globalization.CultureInfo.CurrentCulture.Name

        Dim objContext As HttpContext = HttpContext.Current
        If Not objContext Is Nothing AndAlso Not objContext.Session Is Nothing AndAlso Not IsNothing(objContext.Session("HD_USER")) Then
            oTimezoneFormatTools.Culture = objContext.Session("HD_USER").UserRegion
            oTimezoneFormatTools.Timezone = objContext.Session("HD_USER").UserTimezone
        End If
    End Sub

End Class
