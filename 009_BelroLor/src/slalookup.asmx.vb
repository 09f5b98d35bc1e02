' Finds the SLA for a contact and returns it as XML, optionally writing it to a call's billing
' details. It first reads the contact's five organisation fields, then looks for a mapping row
' whose five fields all match, treating an empty contact field as requiring NULL in the mapping.
' The billing update runs only after the lookup has found an SLA. The response always has the same
' shape, with an empty SLA when nothing matched and the mode and update inputs echoed back.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

Imports AlreRen.belroLor.Library

<WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class slalookup
    Inherits System.Web.Services.WebService

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()
    End Sub

    'CODEGEN: This procedure is required by the Web Services Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

#End Region

    ''' <summary>
    ''' intMode is compared with the call's BilledTo value, and an intUpdate of 1 allows the
    ''' write-back. A contact ID of zero or less skips all database work and returns an empty SLA.
    ''' </summary>
    <WebMethod()> Public Function GetSLA(intCallID As Integer, intContactID As Integer, intMode As Integer, intUpdate As Integer) As Xml.XmlDocument

        Dim objSLA As New Xml.XmlDocument
        Dim strResult As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strCompany As String = String.Empty
        Dim strSite As String = String.Empty
        Dim strCostCentre As String = String.Empty
        Dim strBDivision As String = String.Empty
        Dim strBDepartment As String = String.Empty
        Dim strSLA As String = String.Empty
        Dim blnValidSLAFilter As Boolean = False
        Dim blnExists As Boolean = False

        If intContactID > 0 Then

            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            strSQL = "SELECT Company, Site, CostCentre, BDivision, BDepartment FROM tbl_Contacts WHERE CID = " & intContactID.ToString
            Dim drContact As SqlClient.SqlDataReader = CType(objDB.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
            ' Only the first contact row is read; a missing contact leaves blnExists False, so
            ' neither the mapping lookup nor the update runs.
            If drContact.Read Then

                blnExists = True

                ' NULL columns leave the field as an empty string, which the mapping query below
                ' turns into an IS NULL test.
                If IsDBNull(drContact("Company")) = False Then strCompany = CType(drContact("Company"), String)
                If IsDBNull(drContact("Site")) = False Then strSite = CType(drContact("Site"), String)
                If IsDBNull(drContact("CostCentre")) = False Then strCostCentre = CType(drContact("CostCentre"), String)
                If IsDBNull(drContact("BDivision")) = False Then strBDivision = CType(drContact("BDivision"), String)
                If IsDBNull(drContact("BDepartment")) = False Then strBDepartment = CType(drContact("BDepartment"), String)

            Else

                blnExists = False

            End If

            drContact.Close()

            If blnExists Then

                ' Check SLA Mapping Table
                strSQL = "SELECT SLA FROM tbl_SLAMapping WHERE "
                ' Every one of the five columns must match. A non-empty value is compared through
                ' a parameter, and an empty one needs NULL in the mapping. For example, Company
                ' "X" with no Site gives "Company = @Company AND Site IS NULL AND ...". An
                ' empty-string column in the contact is treated the same as NULL.
                If strCompany <> "" Then
                    strSQL = strSQL & "Company = @Company AND "
                Else
                    strSQL = strSQL & "Company IS NULL AND "
                End If
                If strSite <> "" Then
                    strSQL = strSQL & "Site = @Site AND "
                Else
                    strSQL = strSQL & "Site IS NULL AND "
                End If
                If strCostCentre <> "" Then
                    strSQL = strSQL & "CostCentre = @CostCentre AND "
                Else
                    strSQL = strSQL & "CostCentre IS NULL AND "
                End If
                If strBDivision <> "" Then
                    strSQL = strSQL & "BDivision = @BDivision AND "
                Else
                    strSQL = strSQL & "BDivision IS NULL AND "
                End If
                If strBDepartment <> "" Then
                    strSQL = strSQL & "BDepartment = @BDepartment"
                Else
                    strSQL = strSQL & "BDepartment IS NULL"
                End If

                Dim cmdSLA As Common.DbCommand = objDB.GetSqlStringCommand(strSQL)
                ' Parameters are added under the same conditions as the placeholders above, so
                ' each placeholder in the text gets exactly one value.
                If strCompany <> "" Then objDB.AddInParameter(cmdSLA, "@Company", DbType.String, strCompany)
                If strSite <> "" Then objDB.AddInParameter(cmdSLA, "@Site", DbType.String, strSite)
                If strCostCentre <> "" Then objDB.AddInParameter(cmdSLA, "@CostCentre", DbType.String, strCostCentre)
                If strBDivision <> "" Then objDB.AddInParameter(cmdSLA, "@BDivision", DbType.String, strBDivision)
                If strBDepartment <> "" Then objDB.AddInParameter(cmdSLA, "@BDepartment", DbType.String, strBDepartment)

                drContact = CType(objDB.ExecuteReader(cmdSLA), SqlClient.SqlDataReader)

                ' Only the first matching mapping row is used; a NULL SLA counts as no match and
                ' leaves blnValidSLAFilter False.
                If drContact.Read Then
                    If IsDBNull(drContact("SLA")) = False Then
                        strSLA = CType(drContact("SLA"), String)
                        blnValidSLAFilter = True
                    End If
                End If

                drContact.Close()

            End If

            ' The SLA is written only when the caller asked for it, a mapping supplied an SLA, the
            ' call's billing details load, and their BilledTo equals intMode; otherwise billing is
            ' left untouched.
            If intUpdate = 1 And blnValidSLAFilter = True Then
                Dim objBillingDetails As New AlreRen.belroLor.Library.BillingDetails1
                objBillingDetails.ConnectionString = strConnect
                objBillingDetails.CallID = intCallID
                If objBillingDetails.GetBillingDetails Then
                    If objBillingDetails.BilledTo = intMode Then
                        objBillingDetails.SLA = strSLA
                        objBillingDetails.SetBillingDetails()
                    End If
                End If
            End If

            drContact = Nothing
            objDB = Nothing

        End If

        strResult = "<SLADetails>"
        ' The SLA sits in a CDATA section so characters such as & or < in its text do not stop
        ' LoadXml from parsing the document.
        strResult = strResult & "<SLA><![CDATA[" & strSLA & "]]></SLA>"
        strResult = strResult & "<Mode>" & intMode.ToString & "</Mode>"
        strResult = strResult & "<Update>" & intUpdate.ToString & "</Update>"
        strResult = strResult & "</SLADetails>"
        ' For SLA "Gold", mode 2 and update 0, the result is
        ' <SystemSLA><SLADetails><SLA><![CDATA[Gold]]></SLA><Mode>2</Mode><Update>0</Update></SLADetails></SystemSLA>.
        strResult = "<SystemSLA>" & strResult & "</SystemSLA>"

        objSLA.LoadXml(strResult)
        Return objSLA

    End Function

End Class
