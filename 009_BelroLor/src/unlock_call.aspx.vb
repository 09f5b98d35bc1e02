Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Class unlock_call
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim intCallID As Integer = 0

    Public oGlobalSettings As New GlobalSettings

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '** SET NUMBER FORMATS
        intRegion = oGlobalSettings.Region

        ' -1 can never equal a lock holder, so when the security check fails only the
        ' administrator flag could allow the release, and that flag stays False.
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

        ' A missing or non-numeric callid does nothing. CInt rounds a decimal string, so "7.6"
        ' targets call 8.
        If IsNumeric(Request.QueryString("callid")) Then
            intCallID = CInt(Request.QueryString("callid"))
            ' The lock is released only for its holder or an administrator. Or evaluates both
            ' sides, so the lookup query runs even for administrators.
            If Me.Lock_Lookup(intCallID) = intUserID Or blnAdmin Then
                ' Status 0 is the free value that Lock_Lookup reports for an unlocked call.
                Call Me.Lock_Unlock_Call(intCallID, 0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the CallLocked user ID. A missing row or a null column also gives 0, which looks the
    ''' same as a free call.
    ''' </summary>
    Public Function Lock_Lookup(ByVal intCallID As Integer) As Integer

        '** PURPOSE: LOCK_LOOKUP()
        '**          1st Function run
        '**          CHECK WHETHER CALL IS LOCKED BY OTHER USERS
        '** RETURNS: 0 = FREE
        '**         >0 = OTHER USER BY ID.

        Dim objCmd As SqlCommand
        Dim objRdr As SqlDataReader
        Dim objDataConn As New SqlDatabase(strConnect)

        Dim intValue As Integer = 0

        '** DETERMINE CURRENT LOCK STATUS
        strSQL = "SELECT CallLocked FROM tbl_Calls WHERE CallID = " & intCallID.ToString()
        objRdr = objDataConn.ExecuteReader(CommandType.Text, strSQL)

        If objRdr.Read Then
            If Not IsDBNull(objRdr("CallLocked")) Then
                intValue = CInt(objRdr("CallLocked"))
            End If
        End If

        objRdr.Close()
        objRdr = Nothing

        Return intValue

    End Function

    ''' <summary>
    ''' Writes intStatus with no check on the current holder and always returns True, even when no
    ''' row matches.
    ''' </summary>
    Public Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean

        '** PURPOSE: LOCK_UNLOCK_CALL()
        '**          unlock call if called during content view

        Dim objCmd As SqlCommand
        Dim objDataConn As New SqlDatabase(strConnect)

        '** SET LOCK STATUS
        strSQL = "UPDATE tbl_Calls SET CallLocked = " & intStatus.ToString() & " WHERE CallID = " & intCallID.ToString()
        objDataConn.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

End Class
