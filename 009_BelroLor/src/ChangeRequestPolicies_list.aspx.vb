' Lists change request policies in a grid for administrators of licensed module 13, filtered by
' the first letter of the name and sorted by a chosen column. Page_Load runs the license and
' security checks. On first load it may delete the policy named in the query string before calling
' Set_PolicyItems, so the grid never shows a row deleted in the same request. Set_PolicyItems
' builds the query, binds dgPolicies and writes sort links into the column headers. CheckPolicy
' formats each bound row using intRegion, which Page_Load sets first.
Imports AlreRen.belroLor.Library
Imports System.Web.UI.WebControls
Public Class ChangeRequestPolicies_list
    Inherits System.Web.UI.Page
    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Region code set in Page_Load; CheckPolicy picks the date format from it.
    ''' </summary>
    Private intRegion As Int32 = 0
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private oChangeRequestPolicy As New ChangeRequestPolicy
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New SecurityProfile

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intPolicyID As Int32 = 0, intOrderByID As Int32 = 0
        Dim bAdmin As Boolean = False, bCpl As Boolean = False

        intRegion = oGlobalSettings.Region
        oChangeRequestPolicy.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        dim blnVSRSlicensed as boolean = false
        dim objApplicationLicense as  new AlreRen.belroLor.Library.ApplicationLicense
        objApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.connectionstring
        if objApplicationLicense.CheckLicenseKey("") = true then
            blnVSRSlicensed = objApplicationLicense.CheckModule(13)
        end if
        objApplicationLicense = nothing

        if blnVSRSlicensed = false
            response.redirect("../../LicenseRestriction.aspx?moduleid=" & 13)
        end if

        If (oSecurityCheck.RunCheck()) Then
            If (oSecurityCheck.IsAdministrator) Then
                bAdmin = True
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        If (bAdmin = False And bCpl = False) Then
            Response.Redirect("../../denied.aspx")
        End If


        If (Me.Page.IsPostBack = False) Then

            ' Deletion needs del=1 and a numeric policyid. It runs only when
            ' Get_ChangeRequestPolicy reports that the policy exists, and never on a postback.
            If (IsNumeric(Request.QueryString("del")) = True) Then
                If (CInt(Request.QueryString("del")) = 1) Then
                    If (IsNumeric(Request.QueryString("policyid")) = True) Then
                        intPolicyID = CInt(Request.QueryString("policyid"))
                        oChangeRequestPolicy.PolicyID = intPolicyID
                    If (oChangeRequestPolicy.Get_ChangeRequestPolicy() = True) Then
                        Delete_ChangeRequestPolicy(intPolicyID)
                    End If
                    End If
                End If
            End If

            ' A missing or non-numeric orderbyid leaves 0, which takes the default sort by name,
            ' ascending.
            intOrderByID = 0
            If (IsNumeric(Request.QueryString("orderbyid")) = True) Then
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If
            Set_PolicyItems(bAdmin, intOrderByID)
        End If
    End Sub

    ''' <summary>
    ''' Always returns True; a failing ExecuteNonQuery raises an exception instead of returning
    ''' False.
    ''' </summary>
    Public Function Delete_ChangeRequestPolicy(ByVal intPolicyID As Int32) As Boolean
        Dim strSQL As String = String.Empty
        Dim dBase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_ChangeRequestPolicies" & _
            " WHERE PolicyID = " & intPolicyID.ToString

        dBase.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function

    Public Function Set_PolicyItems(ByVal blnAdmin As Boolean, ByVal intOrderByID As Int32) As Boolean
        ' arrSort has indexes 0 to 10; the loop fills 1 to 10, and only 1 to 4 feed column
        ' headers.
        Dim arrSort(10) As Int32, iCount As Int32 = 0
        Dim iSort As Int32 = 0
        Dim intAlphaID As Int32 = 1, strAlpha As String = ""

        ' alpha picks the name filter: 1 to 26 map to A to Z through Chr(n + 64), 27 means no
        ' filter, and any other number or a missing value falls back to A. For example, alpha=3
        ' gives Chr(67), which is C, so only names starting with C are listed.
        If (IsNumeric(Request.QueryString("alpha")) = True) Then
            intAlphaID = CInt(Request.QueryString("alpha"))
            If (intAlphaID = 27) Then
                strAlpha = ""
            Else
                If (intAlphaID < 1 Or intAlphaID > 26) Then intAlphaID = 1
                strAlpha = Chr(intAlphaID + 64)
            End If
        Else
            intAlphaID = 1
            strAlpha = Chr(intAlphaID + 64)
        End If

        strSQL = "SELECT tbl_ChangeRequestPolicies.PolicyID, " & _
            "tbl_ChangeRequestPolicies.PolicyName, " & _
            "tbl_ChangeRequestPolicies.LastUpdated, " & _
            "tbl_ChangeRequestPolicies.IsActive " & _
            "FROM tbl_ChangeRequestPolicies"

        ' The filter is only ever one letter or empty, so the LIKE pattern is either a single
        ' letter followed by % or absent.
        If (strAlpha <> "") Then
            strSQL &= " WHERE tbl_ChangeRequestPolicies.PolicyName Like '" & strAlpha & "%'"
        End If

        ' The absolute value picks the column and the sign picks the direction. For example,
        ' orderbyid=-3 sorts by LastUpdated DESC, and any unknown value sorts by PolicyName.
        Select Case Math.Abs(intOrderByID)
            Case 1 : strSQL &= " ORDER BY tbl_ChangeRequestPolicies.PolicyID"
            Case 2 : strSQL &= " ORDER BY tbl_ChangeRequestPolicies.PolicyName"
            Case 3 : strSQL &= " ORDER BY tbl_ChangeRequestPolicies.LastUpdated"
            Case 4 : strSQL &= " ORDER BY tbl_ChangeRequestPolicies.IsActive"
            Case Else : strSQL &= " ORDER BY tbl_ChangeRequestPolicies.PolicyName"
        End Select

        If (intOrderByID < 0) Then
            strSQL &= " DESC"
        Else
            strSQL &= " ASC"
        End If

        Dim dbPolicy As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dsPolicy As New DataSet
        dsPolicy = dbPolicy.ExecuteDataSet(CommandType.Text, strSQL)

        ' Each header link carries the next sort value. The column currently sorted on gets the
        ' negated current value, so a click reverses it, and every other column gets its own
        ' positive index. With orderbyid=2, column 2 sends -2 and column 3 sends 3; with -2,
        ' column 2 sends 2.
        For iCount = 1 To 10
            If (iCount = Math.Abs(intOrderByID)) Then
                iSort = intOrderByID * -1
            Else
                iSort = iCount
            End If
            arrSort(iCount) = iSort
        Next

        dgPolicies.Columns(1).HeaderText = "<a href=""javascript:cmdSort(" & arrSort(1).ToString & ");"" title=""Click to sort"">ID</a>"
        dgPolicies.Columns(2).HeaderText = "<a href=""javascript:cmdSort(" & arrSort(2).ToString & ");"" title=""Click to sort"">Policy Name</a>"
        dgPolicies.Columns(3).HeaderText = "<a href=""javascript:cmdSort(" & arrSort(3).ToString & ");"" title=""Click to sort"">Last Updated</a>"
        dgPolicies.Columns(4).HeaderText = "<a href=""javascript:cmdSort(" & arrSort(4).ToString & ");"" title=""Click to sort"">Status</a>"

        dgPolicies.DataSource = dsPolicy.Tables(0).DefaultView
        dgPolicies.DataBind()

        dsPolicy.Dispose()
        dsPolicy = Nothing

        ' Stores the letter index actually used, after the fallback to 1, so an out-of-range alpha
        ' is not kept.
        hdnAlpha.Value = intAlphaID.ToString

        Return True
    End Function

    Sub CheckPolicy(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        ' Only data rows are handled; header, footer and other item types have no DataRowView to
        ' read.
        If (objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim drvPolicy As Data.DataRowView = CType(objArgs.Item.DataItem, Data.DataRowView)
            Dim dtTmp As Date = Nothing
            Dim strTmp As String = String.Empty
            Dim intPolicyID As Int32 = 0
            ' These defaults stay when the row has a null ID or name: the ID 0 and the text "0".
            Dim strPolicyName As String = CStr(0)

            If (IsDBNull(drvPolicy("PolicyID")) = False) Then intPolicyID = CInt(drvPolicy("PolicyID"))
            If (IsDBNull(drvPolicy("PolicyName")) = False) Then
                strPolicyName = CStr(drvPolicy("PolicyName"))
                ' Backslashes, apostrophes and line breaks are escaped so none in the name ends the
                ' single-quoted argument in the onclick script.
                strPolicyName = Replace(Replace(Replace(Replace(strPolicyName, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n")
            End If
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intPolicyID.ToString & "', '" & strPolicyName & "');"

            Dim lblLastUpdated As Label = CType(objArgs.Item.FindControl("lastupdated"), Label)
            If (IsDBNull(drvPolicy("LastUpdated")) = False) Then
                dtTmp = CDate(drvPolicy("LastUpdated"))

                ' Region -1 and -2 use a 24-hour clock; 1, 2 and every other code use a 12-hour
                ' clock with seconds appended. Region -1 and 1 put the month first, and all others
                ' put the day first.
                Select Case intRegion
                    Case -1
                        strTmp = Format(dtTmp, "MM/dd/yyyy HH:mm:tt")
                    Case -2
                        strTmp = Format(dtTmp, "dd/MM/yyyy HH:mm:tt")
                    Case 1
                        strTmp = Format(dtTmp, "MM/dd/yyyy hh:mm:tt ss")
                    Case 2
                        strTmp = Format(dtTmp, "dd/MM/yyyy hh:mm:tt ss")
                    Case Else
                        strTmp = Format(dtTmp, "dd/MM/yyyy hh:mm:tt ss")
                End Select
                lblLastUpdated.Text = strTmp
            End If

            ' The same label variable is reused for the status label. A null IsActive shows
            ' Inactive, the same as False.
            lblLastUpdated = CType(objArgs.Item.FindControl("PolicyStatus"), Label)
            If (IsDBNull(drvPolicy("IsActive")) = False) Then
                If CBool(drvPolicy("IsActive")) = True Then
                    lblLastUpdated.Text = "Active"
                Else
                    lblLastUpdated.Text = "Inactive"
                End If
            Else
                lblLastUpdated.Text = "Inactive"
            End If
        End If
    End Sub
End Class
