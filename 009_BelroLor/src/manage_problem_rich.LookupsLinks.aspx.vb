' Code-behind for a problem-management page that handles billing display and update, two name
' lookups, and two-way record links. The billing functions hand the problem details and the page's
' global settings to the billing module and return its result unchanged. The two lookups each read
' one row by ID through the Enterprise Library SqlDatabase and fill in the class-level strSQL.
' CreateLink uses its own local SQL string and connection to replace the pair of mirrored rows
' that join two records.
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.SafeTypes

Imports System
Imports System.Web
Imports System.Web.Caching
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.Security
Imports Microsoft.VisualBasic
Imports System.Linq
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports EvoPdf

Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common

Imports System.Security.Cryptography
Imports System.Math

Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Reads and writes _strDefaultTab directly, with no checks.
    ''' </summary>
    Public Property DefaultTab() As String
        Get
            Return _strDefaultTab
        End Get
        Set(ByVal Value As String)
            _strDefaultTab = Value
        End Set
    End Property
#Region "Billing"
    ''' <summary>
    ''' When global settings mark call billing as read-only, the module is switched to read-only
    ''' before it renders, so the details never show as editable first.
    ''' </summary>
    Public Function Display_BillingDetails1(objProblemDetails As ProblemDetails) As Boolean

        If oGlobalSettings.CallBillingReadOnly Then
            vBillingModule.SetReadOnly()
        End If

        Return vBillingModule.Display_BillingDetails(objProblemDetails, oGlobalSettings)

    End Function

    ''' <summary>
    ''' Passes a fixed 0 as the module's first argument, along with the site ID, and returns the
    ''' module's success flag as is.
    ''' </summary>
    Public Function Update_BillingDetails1(objProblemDetails As ProblemDetails, intSiteID As Integer) As Boolean
        Return vBillingModule.Update_BillingDetails(0, objProblemDetails, oGlobalSettings, intSiteID)
    End Function

#End Region
#Region "Functions"
    ''' <summary>
    ''' There are three outcomes: "Not Assigned" when no group row matches, an empty string when the
    ''' row's GroupName is null, and otherwise the stored name.
    ''' </summary>
    Public Function Get_SkillGroupName(ByVal intSkillGroupID As Integer) As String
        Dim strGroupName As String = String.Empty

        strGroupName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT GroupName From tbl_Groups Where GroupID = @GroupID"

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@GroupID", DbType.Int32, intSkillGroupID)

        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)

        If dr.Read Then

            ' A null name gives an empty string, so callers can tell an unnamed group from a
            ' missing one.
            If IsDBNull(dr.Item("GroupName")) = False Then
                strGroupName = dr.Item("GroupName")
            Else
                strGroupName = ""
            End If

        End If

        dr.Close()
        dr = Nothing

        Return strGroupName

    End Function

    ''' <summary>
    ''' Builds the name from whichever of FirstName and LastName are not null, and returns "Not
    ''' Assigned" only when no user row matches.
    ''' </summary>
    Public Function Get_UserFullName(ByVal intUserID As Integer) As String
        Dim strUserName As String = String.Empty

        strUserName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT FirstName, LastName From tbl_Users Where UserID = @UserID"

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@UserID", DbType.Int32, intUserID)

        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)

        If dr.Read Then
            ' Once a row is found, the default is cleared. Both names null gives "". FirstName
            ' "Ann" and LastName "Lee" give "Ann Lee". FirstName null with LastName "Lee" gives "
            ' Lee", with a leading space.
            strUserName = ""

            If IsDBNull(dr.Item("FirstName")) = False Then
                strUserName = dr.Item("FirstName")
            End If

            If IsDBNull(dr.Item("LastName")) = False Then
                strUserName = strUserName & " " & dr.Item("LastName")
            End If

        End If

        dr.Close()
        dr = Nothing

        Return strUserName

    End Function

    ''' <summary>
    ''' Stores a link in both directions so it can be found from either record. Any earlier rows for
    ''' this exact pair are deleted first, so calling it again does not add duplicates. Returns True
    ''' once all four statements have run.
    ''' </summary>
    Public Function CreateLink(ByVal intSourceRecordID As Integer, ByVal intSourceRecordTypeID As Integer, ByVal intTargetRecordID As Integer, ByVal intTargetRecordTypeID As Integer, ByVal intSiteID As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim intNumericSiteCode As Integer = 0
        Dim cmd As DbCommand

        ' Turns the site ID into a single-bit mask, for example site 3 gives 2^3 = 8. From site 31
        ' upward, the Double result exceeds Integer and CInt throws OverflowException.
        intNumericSiteCode = CInt(2 ^ intSiteID)

        Dim db As SqlDatabase = New SqlDatabase(strConnect)


        ' REMOVE FIRST LINK BETWEEN RECORDS

        strSQL = "DELETE FROM tbl_RecordLinks " & _
            "WHERE RecordID = @RecordID" & _
            " AND RecordTypeID = @RecordTypeID" & _
            " AND RecordLinkID = @RecordLinkID" & _
            " AND RecordLinkTypeID = @RecordLinkTypeID"

        ' Deletes the source-to-target row that matches all four key columns.
        cmd = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecordID", DbType.Int32, intSourceRecordID)
        db.AddInParameter(cmd, "@RecordTypeID", DbType.Int32, intSourceRecordTypeID)
        db.AddInParameter(cmd, "@RecordLinkID", DbType.Int32, intTargetRecordID)
        db.AddInParameter(cmd, "@RecordLinkTypeID", DbType.Int32, intTargetRecordTypeID)
        db.ExecuteNonQuery(cmd)

        ' REMOVE SECOND LINK BETWEEN RECORDS

        strSQL = "DELETE FROM tbl_RecordLinks " & _
            "WHERE RecordID = @RecordID" & _
            " AND RecordTypeID = @RecordTypeID" & _
            " AND RecordLinkID = @RecordLinkID" & _
            " AND RecordLinkTypeID = @RecordLinkTypeID"

        ' Deletes the mirror row, with the source and target roles swapped.
        cmd = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecordID", DbType.Int32, intTargetRecordID)
        db.AddInParameter(cmd, "@RecordTypeID", DbType.Int32, intTargetRecordTypeID)
        db.AddInParameter(cmd, "@RecordLinkID", DbType.Int32, intSourceRecordID)
        db.AddInParameter(cmd, "@RecordLinkTypeID", DbType.Int32, intSourceRecordTypeID)
        db.ExecuteNonQuery(cmd)

        ' CREATE FIRST LINK BETWEEN RECORDS

        strSQL = "INSERT INTO tbl_RecordLinks " & _
            "(RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) " & _
            " VALUES (@RecordID, @RecordTypeID, @RecordLinkID, @RecordLinkTypeID, @SiteID, @SysReplication)"

        ' Inserts the source-to-target row, tagged with the site ID and its bit mask.
        cmd = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecordID", DbType.Int32, intSourceRecordID)
        db.AddInParameter(cmd, "@RecordTypeID", DbType.Int32, intSourceRecordTypeID)
        db.AddInParameter(cmd, "@RecordLinkID", DbType.Int32, intTargetRecordID)
        db.AddInParameter(cmd, "@RecordLinkTypeID", DbType.Int32, intTargetRecordTypeID)
        db.AddInParameter(cmd, "@SiteID", DbType.Int32, intSiteID)
        db.AddInParameter(cmd, "@SysReplication", DbType.Int32, intNumericSiteCode)
        db.ExecuteNonQuery(cmd)

        ' CREATE SECOND LINK BETWEEN RECORDS

        strSQL = "INSERT INTO tbl_RecordLinks " & _
            "(RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) " & _
            " VALUES (@RecordID, @RecordTypeID, @RecordLinkID, @RecordLinkTypeID, @SiteID, @SysReplication)"

        ' Inserts the mirror row with the same SiteID and SysReplication values, so both
        ' directions carry the same site tag.
        cmd = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecordID", DbType.Int32, intTargetRecordID)
        db.AddInParameter(cmd, "@RecordTypeID", DbType.Int32, intTargetRecordTypeID)
        db.AddInParameter(cmd, "@RecordLinkID", DbType.Int32, intSourceRecordID)
        db.AddInParameter(cmd, "@RecordLinkTypeID", DbType.Int32, intSourceRecordTypeID)
        db.AddInParameter(cmd, "@SiteID", DbType.Int32, intSiteID)
        db.AddInParameter(cmd, "@SysReplication", DbType.Int32, intNumericSiteCode)
        db.ExecuteNonQuery(cmd)

        ' EVERYTHING WENT OK
        db = Nothing

        Return True

    End Function
#End Region


End Class
