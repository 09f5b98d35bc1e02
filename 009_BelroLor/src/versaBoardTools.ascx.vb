' On load, this control runs the security check and, for administrators, fills the admin tool area
' with clickable icons that call client-side versaBoard functions. The HDBOARD_DESIGNER session
' value decides which icons appear: Remove Page, Add Page and a switch out of designer mode when
' it is "1", or a single switch into designer mode when it is absent. The connection string must
' be handed to the security object before RunCheck is called. Data binding runs whatever the check
' returns.
Option Explicit On

Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library

Public Class versaBoardTools
    Inherits System.Web.UI.UserControl

    Protected WithEvents versaBoardTools As HtmlGenericControl
    Protected WithEvents versaBoardToolPause As HtmlGenericControl
    Protected WithEvents versaBoardAdminTools As HtmlGenericControl

#Region "Initialize"
    ''' <summary>
    ''' Field initializers run in declaration order, so this must stay above strConnect, which reads
    ''' from it; moving it below would leave it Nothing at that point.
    ''' </summary>
    Private oGlobalSettings As New GlobalSettings
    Private strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Security object
    ''' </summary>
    Private oSecurityCheck As New SecurityCheck
#End Region

#Region "Page Events"
    ''' <summary>
    ''' Page load event
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Build connection string
        oSecurityCheck.ConnectionString = strConnect
        'Execute security check
        Dim blnProceed As Boolean = oSecurityCheck.RunCheck()

        'Kick back if there are no rights
        If blnProceed Then
            'Page security check
            Dim blnIsAdmin As Boolean = oSecurityCheck.IsAdministrator()

            'Display designer tools if a user has the right roles for it
            If blnIsAdmin Then
                ' A missing value means designer mode is off, so the else branch offers the switch
                ' into it.
                If Not IsNothing(Session("HDBOARD_DESIGNER")) Then
                    ' If the value exists but is not "1", no icon is added and the pause tool
                    ' keeps its markup visibility.
                    If Session("HDBOARD_DESIGNER") = "1" Then
                        Dim oTempImage As New HtmlGenericControl
                        oTempImage.TagName = "DIV"
                        oTempImage.Attributes("style") = "display: inline; cursor: pointer"
                        oTempImage.Attributes("onclick") = "versaBoard.RemovePage();"
                        oTempImage.InnerHtml = "<img src=""images/minus2.png"" id=""imgRemove"" class=""toolimg"" alt=""Remove Page"" title=""Remove Page"" />"
                        versaBoardAdminTools.Controls.Add(oTempImage)

                        ' Each icon needs its own control instance; reassigning the variable
                        ' leaves the earlier instance in the collection.
                        oTempImage = New HtmlGenericControl
                        oTempImage.TagName = "DIV"
                        oTempImage.Attributes("style") = "display: inline; cursor: pointer"
                        oTempImage.Attributes("onclick") = "versaBoard.AddPage();"
                        oTempImage.InnerHtml = "<img src=""images/plus2.png"" id=""imgAdd"" class=""toolimg"" alt=""Add Page"" title=""Add Page"" />"
                        versaBoardAdminTools.Controls.Add(oTempImage)

                        oTempImage = New HtmlGenericControl
                        oTempImage.TagName = "DIV"
                        oTempImage.Attributes("style") = "display: inline; cursor: pointer"
                        oTempImage.Attributes("onclick") = "versaBoard.DesignMode('0');"
                        oTempImage.InnerHtml = "<img src=""images/charting.png"" id=""imgDesigner"" class=""toolimg"" alt=""Toggle versaBoard"" title=""Toggle versaBoard"" />"
                        versaBoardAdminTools.Controls.Add(oTempImage)

                        ' Pause is hidden while designing and shown again when designer mode is
                        ' off.
                        versaBoardToolPause.Visible = False
                    End If
                Else
                    Dim oTempImage As New HtmlGenericControl
                    oTempImage.TagName = "DIV"
                    oTempImage.Attributes("style") = "display: inline; cursor: pointer"
                    oTempImage.Attributes("onclick") = "versaBoard.DesignMode('1');"
                    oTempImage.InnerHtml = "<img src=""images/designer.png"" id=""imgDesigner"" class=""toolimg"" alt=""Toggle Designer"" title=""Toggle Designer"" />"
                    versaBoardAdminTools.Controls.Add(oTempImage)

                    versaBoardToolPause.Visible = True

                End If
            Else
                ' Non-administrators who pass the check see no admin tools.
                versaBoardAdminTools.Visible = False
            End If

        End If

        ' This runs even when RunCheck returns False, so bindings in the markup are always
        ' evaluated.
        Page.DataBind()
    End Sub
#End Region

End Class
