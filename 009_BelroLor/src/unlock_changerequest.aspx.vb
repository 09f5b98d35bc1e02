' Clears the lock on the change request named by the changerequestid query value. Page_Load runs
' the security check to get the current user ID and the administrator flag. It reads the lock
' holder with Lock_Lookup and calls Lock_Unlock_ChangeRequest with status 0 when the holder is
' that user or the user is an administrator.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Class unlock_changerequest
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim intChangeRequestID As Integer = 0

    Public oGlobalSettings As New GlobalSettings


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '** SET NUMBER FORMATS
        intRegion = oGlobalSettings.Region

        ' Stays -1 when the security check fails. A request that fails the check then unlocks only
        ' a record whose lock value is also -1.
        Dim intUserID As Integer = -1
        Dim objSecurity As New SecurityCheck
        Dim blnAdmin As Boolean = False

        objSecurity.ConnectionString = strConnect

        If objSecurity.RunCheck Then
            intUserID = objSecurity.UserID
            If objSecurity.IsAdministrator Then
                blnAdmin = True
            End If
        End If

        If IsNumeric(Request.QueryString("changerequestid")) Then
            intChangeRequestID = CInt(Request.QueryString("changerequestid"))
            ' Or does not short-circuit, so Lock_Lookup queries the database even for
            ' administrators. For example, a lock held by user 7 is cleared for user 7 but left
            ' for user 9 without administrator rights.
            If Me.Lock_Lookup(intChangeRequestID) = intUserID Or blnAdmin Then
                Call Me.Lock_Unlock_ChangeRequest(intChangeRequestID, 0)
            End If
        End If

    End Sub

    Public Function Lock_Lookup(ByVal intChangeRequestID As Integer) As Integer

        '** PURPOSE: LOCK_LOOKUP()
        '**          1st Function run
        '**          CHECK WHETHER RECORD IS LOCKED BY OTHER USERS
        '** RETURNS: 0 = FREE
        '**         >0 = OTHER USER BY ID.

        Dim objCmd As SqlCommand
        Dim objRdr As SqlDataReader
        Dim objDataConn As New SqlDatabase(strConnect)

        Dim intValue As Integer = 0

        '** DETERMINE CURRENT LOCK STATUS
        strSQL = "SELECT ChangeRequestLocked FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intChangeRequestID.ToString()
        objRdr = objDataConn.ExecuteReader(CommandType.Text, strSQL)

        ' A missing row and a null lock column both give 0, the same value as a free record.
        If objRdr.Read Then
            If Not IsDBNull(objRdr("ChangeRequestLocked")) Then
                intValue = CInt(objRdr("ChangeRequestLocked"))
            End If
        End If

        objRdr.Close()
        objRdr = Nothing

        Return intValue

    End Function

    Public Function Lock_Unlock_ChangeRequest(ByVal intChangeRequestID As Integer, ByVal intStatus As Integer) As Boolean

        '** PURPOSE: LOCK_UNLOCK_ChangeRequest()
        '**          unlock Change Request if called during content view

        Dim objCmd As SqlCommand
        Dim objDataConn As New SqlDatabase(strConnect)

        '** Set lock status
        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = " & intStatus.ToString() & " WHERE ChangeRequestID = " & intChangeRequestID.ToString()
        ' Writing 0 marks the record free, the value Lock_Lookup reports for an unlocked record.
        objDataConn.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

End Class
