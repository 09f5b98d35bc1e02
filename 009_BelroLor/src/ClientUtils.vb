' Writes inline JavaScript into a page's response to close the current dialog window (optionally
' refreshing its opener first) or to show an alert, and neutralises script tags in text.
' DateFormatTools prepares a timezone formatting helper once in its constructor and then hands
' every date request to it. The constructor loads system settings with the given connection
' string, copies the region and database timezone into the helper, and then takes culture and
' timezone from the session user when one exists. Failures while writing script are swallowed.
Imports AlreRen.belroLor.Library

Public Class ClientUtils

    ''' <summary>
    ''' The emitted script closes a popup directly when it has an opener. Otherwise it calls the
    ''' parent's modal dialog hide, and only if that call returns undefined does it fall back to
    ''' top.versaWins or a plain window.close.
    ''' </summary>
    Public Sub CloseThisWindow(ByVal tmpPage As Web.UI.Page)
        Try
            tmpPage.Response.Write("<script>" + _
                                        "if (window.opener != null) { " + _
                                                "window.close(); " + _
                                            "} else { " + _
                                                "if (parent.versaModalDialog.HideModalDialog() == undefined) { " + _
                                                    "if (top.versaWins == undefined) { " + _
                                                        "window.close(); " + _
                                                    "} else { " + _
                                                            "top.versaWins.HideDialogWindow(''); " + _
                                                    "}" + _
                                                "}" + _
                                            "}" + _
                                        "</" + "script>")
        Catch
            'do nothing as the script might not execute
        End Try
    End Sub

    ''' <summary>
    ''' Emits the same close logic, preceded by a call to the opener's cmdRefresh. That call is
    ''' wrapped in a browser-side try/catch, so a missing opener or function does not stop the
    ''' close. The parameter is untyped, so Response is resolved at run time.
    ''' </summary>
    Public Sub CloseThisWindowRefreshParent(ByVal tmpPage)
        Try
            tmpPage.Response.Write("<script>" + _
                                        "try { window.opener.cmdRefresh(); } catch(err){} " + _
                                        "if (window.opener != null) { " + _
                                                "window.close(); " + _
                                            "} else { " + _
                                                "if (parent.versaModalDialog.HideModalDialog() == undefined) { " + _
                                                    "if (top.versaWins == undefined) { " + _
                                                        "window.close(); " + _
                                                    "} else { " + _
                                                        "top.versaWins.HideDialogWindow(''); " + _
                                                    "}" + _
                                                "}" + _
                                            "};" + _
                                        "</" + "script>")

        Catch
            'do nothing as the script might not execute
        End Try
    End Sub

    Public Sub AlertMessage(ByVal tmpPage As Web.UI.Page, ByVal message As String)
        Try
            ' The message is JavaScript-string-encoded so quotes or line breaks in it cannot end
            ' the single-quoted literal. The alert is raised from the top window rather than from
            ' this frame.
            tmpPage.Response.Write("<script>top.window.alert('" & System.Web.HttpUtility.JavaScriptStringEncode(message) & "');</script>")
        Catch
            'ignore if page does not render
        End Try
    End Sub

    Public Shared Function CheckForScript(ByVal InString As String) As String
        Dim tmpString As String = String.Empty

        ' The comparison is case-insensitive and every occurrence is replaced. The replacement
        ' text is always lowercase, so "<SCRIPT src=x>" becomes "&lt;script src=x>". Only these
        ' two tag openings are altered; other markup passes through unchanged.
        tmpString = Replace(Replace(InString, "<script", "&lt;script", , , CompareMethod.Text), "</script", "&lt;/script", , , CompareMethod.Text)

        Return tmpString
    End Function


End Class

''' <summary>
''' The class inherits Page so the constructor can read Session. It must therefore be created during
''' a request that has session state.
''' </summary>
Public Class DateFormatTools
    Inherits System.Web.UI.Page

    Private oTimezoneFormatTools As New TimezoneFormatTools
    Private _oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Cached copy of the helper's region; the Region setter keeps both in step.
    ''' </summary>
    Private _intRegionID As Integer


#Region "Constructors"

    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        ' The connection string must be set before LoadSysSettings. Region and DatabaseTimezone
        ' are read only after the load.
        _oGlobalSettings.ConnectionString = ConnectionString
        _oGlobalSettings.LoadSysSettings()
        _intRegionID = _oGlobalSettings.Region
        oTimezoneFormatTools.Region = _intRegionID
        oTimezoneFormatTools.DatabaseTimezone = _oGlobalSettings.DatabaseTimezone

        ' HD_USER is late-bound, and its UserRegion supplies the culture. With no user, the
        ' culture is en-AU and the helper's timezone is left unset.
        If Not IsNothing(Session("HD_USER")) Then
                oTimezoneFormatTools.Culture = Session("HD_USER").UserRegion
                oTimezoneFormatTools.Timezone = Session("HD_USER").UserTimezone
        Else
                oTimezoneFormatTools.Culture = "en-AU"
        End If

    End Sub

#End Region

    Public Property Region() As Integer
        Get
            Return _intRegionID
        End Get
        Set(ByVal value As Integer)
            _intRegionID = value
            oTimezoneFormatTools.Region = value
        End Set
    End Property

    Public ReadOnly Property UserCulture() As String
        Get
            Return oTimezoneFormatTools.Culture
        End Get
    End Property

    Public ReadOnly Property UserTimezone() As String
        Get
            Return oTimezoneFormatTools.Timezone
        End Get
    End Property

    Public ReadOnly Property DatabaseTimezone() As String
        Get
            Return oTimezoneFormatTools.DatabaseTimezone
        End Get
    End Property

    ''' <summary>
    ''' TimezoneConvert defaults to True and is passed to the helper unchanged. The same applies to
    ''' the display methods below.
    ''' </summary>
    Public Function DisplayTimeFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return oTimezoneFormatTools.DisplayTimeFormat(datFormDate, TimezoneConvert)
    End Function

    Public Function DisplayFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return oTimezoneFormatTools.DisplayFormat(datFormDate, TimezoneConvert)
    End Function

    Public Function DisplayShortFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return oTimezoneFormatTools.DisplayShortFormat(datFormDate, TimezoneConvert)
    End Function

    Public Function DisplayExtendedFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return oTimezoneFormatTools.DisplayExtendedFormat(datFormDate, TimezoneConvert)
    End Function

    ''' <summary>
    ''' This is the only method that takes a date as a string; it is passed to the helper as given.
    ''' </summary>
    Public Function CorrectFormat(ByVal strFormDate As String, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return oTimezoneFormatTools.CorrectFormat(strFormDate, TimezoneConvert)
    End Function

End Class
