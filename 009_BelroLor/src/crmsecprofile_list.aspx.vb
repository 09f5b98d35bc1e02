' Lists every security profile as HTML table rows, for administrators only. Page_Load first runs
' the shared SecurityCheck. Users with no valid session go to the denied page with error 1001, and
' non-administrators go to the plain denied page. On the first load, Set_SecurityProfilesTable
' reads the profiles and joins one row per profile into strClientBlock1, which Page.DataBind
' exposes to the markup. Clicking a row calls the client function cmdShowPermissions with that
' profile's ID.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library


Public Class CRMSecProfile_List
    Inherits System.Web.UI.Page

#Region "  Vars  "

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Public strClientBlock1 As String
    Dim objSecurityCheck As New SecurityCheck

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "  Page_Load  "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '===========================================================
        ' Check security
        '===========================================================
        objSecurityCheck.ConnectionString = strConnect

        If objSecurityCheck.RunCheck = True Then
            If objSecurityCheck.IsAdministrator = False Then
                objSecurityCheck = Nothing
                ' Response.Redirect ends the request here, so nothing below runs for a denied
                ' user.
                Response.Redirect("crm_denied.aspx")
            End If
        Else
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If
        '===========================================================

        If Page.IsPostBack = False Then
            'Bind Security Profile to strClientBlock1 Object
            Set_SecurityProfilesTable()
        End If

        objSecurityCheck = Nothing

        Page.DataBind()

    End Sub

#End Region

#Region "  Set_SecurityProfilesTable  "

    ''' <summary>
    ''' Rebuilds strClientBlock1 from scratch, so an empty table leaves it as an empty string. The
    ''' rows follow the ORDER BY on ProfileName.
    ''' </summary>
    Sub Set_SecurityProfilesTable()

        strSQL = "SELECT SecProfileID, ProfileName FROM tbl_VCRMSecurityProfiles ORDER BY ProfileName"

        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim dtrMSDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        Dim strClientBlock2, strProfileName As String
        Dim intCtr As Integer

        strClientBlock1 = ""
        intCtr = 0

        While dtrMSDR.Read
            intCtr += 1
            ' Profile names are HTML-encoded because they are inserted straight into the row
            ' markup.
            strProfileName = HttpUtility.HtmlEncode(Convert.ToString(dtrMSDR("ProfileName")))

            ' The profile ID is passed in single quotes as the second argument, so the client
            ' handler receives both the clicked row element and the ID.
            strClientBlock2 = "<tr class=""datagridRow"" onclick=""cmdShowPermissions(this, '" & dtrMSDR("SecProfileID") & "');"">" _
            & vbNewLine & "<td width=""20"" valign=""middle"" align=""left"">" _
            & vbNewLine & "<img src=""../../images/people1.png"" hspace=""3"" alt=""Security Profile"" width=""16"" height=""16"" />" _
            & vbNewLine & "</td>" _
            & vbNewLine & "<td width=""100%"" valign=""middle"" align=""left"">" _
            & vbNewLine & strProfileName _
            & vbNewLine & "</td>" _
            & vbNewLine & "</tr>"

            strClientBlock1 += strClientBlock2
        End While

        ' Closing the reader once every row is read frees the database resources it holds.
        dtrMSDR.Close()

    End Sub

#End Region

End Class
