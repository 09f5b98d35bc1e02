' Works out who the current web user is and which help-desk records they may open, by reading
' user, queue and record tables through the Enterprise Library data block. RunCheck finds the user
' from the "HD_USER" session object or, when that is absent, from the Windows login via
' AuthenticateWindowsUser, and then sets the thread cultures from the user's region.
' CheckSecurityToken is a token-based route that fills the same user fields. The record checks for
' calls, problems, change requests and tasks share one pattern: find the record, read its queue,
' then look for the user in that queue. Each returns a lock status and leaves its validity and
' status in fields that callers read back through properties.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports AlreRen.belroLor.Library
''' <summary>
''' Inheriting Page gives these methods direct access to Session, User and the current request; an
''' instance holds the state of one user check and the outcome of the latest record check.
''' </summary>
Public Class SecurityCheck
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Every query builds its SqlDatabase from this value, so it must be set through
    ''' ConnectionString before any database method runs.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' Set by RunCheck, CheckSecurityToken and AuthenticateWindowsUser; IsAdministrator and
    ''' IsQueueMember build their queries from it, so one of those, or the UserID setter, must run
    ''' first.
    ''' </summary>
    Private _intUserID As Integer
    ''' <summary>
    ''' Copied from the session or user record by RunCheck and overwritten by IsAdministrator when
    ''' it reads the user's row.
    ''' </summary>
    Private _intUserType As Integer
    ''' <summary>
    ''' The status IDs are written by the matching Check method only when its record is found, so
    ''' after a miss they keep the value from an earlier check on this instance.
    ''' </summary>
    Private _intCallStatusID As Integer
    Private _intProblemStatusID As Integer
    Private _intChangeRequestStatusID As Integer
    Private _intTaskStatusID As Integer
    ''' <summary>
    ''' Each validity flag is written on every call of its Check method, found or not, and lets a
    ''' caller tell a missing record from a user outside the queue, since both cases return 0.
    ''' </summary>
    Private _blnIsCallValid As Boolean
    Private _blnIsProblemValid As Boolean
    Private _blnIsChangeRequestValid As Boolean
    Private _blnIsTaskValid As Boolean
    ''' <summary>
    ''' Holds the loaded user record; RunCheck reads its UserRegion to set the culture, so each path
    ''' that returns True fills it first.
    ''' </summary>
    Private _objUserDetails As UserDetails
    ''' <summary>
    ''' Returns True once a user is known, either already in session or matched by Windows login; a
    ''' False result leaves the thread culture untouched.
    ''' </summary>
    Public Function RunCheck() As Boolean
        Dim objUser As UserDetails
        Dim blnUserCheck As Boolean
        blnUserCheck = False
        ' Session branch: reload the user's details on each request, keeping the session's own
        ' terminal-services choice. If the reload fails, the earlier session object is kept and still used.
        If IsNothing(Session("HD_USER")) = False Then
            ' The session object is read late-bound; a non-numeric UserID skips this branch, and
            ' RunCheck then returns False without trying the Windows login.
            If IsNumeric(Session("HD_USER").UserID) = True Then
                _intUserID = Session("HD_USER").UserID
                _intUserType = Session("HD_USER").UserType
                objUser = New UserDetails
                objUser.ConnectionString = _strConnectionString
                objUser.UserID = _intUserID
                If objUser.GetUserDetails = True Then
                    objUser.TerminalServices = Session("HD_USER").TerminalServices
                    Session("HD_USER") = objUser
                End If
                ' Whether or not the reload worked, the field now points at the same object the
                ' session holds, so later changes made through UserDetails also show in the
                ' session.
                UserDetails = Session("HD_USER")
                objUser = Nothing
                blnUserCheck = True
            End If
        Else
            Dim strUsername As String = ""
            ' This is the Windows-authenticated name, usually in DOMAIN\name form; it is empty for
            ' an anonymous request, which the check below treats as failure.
            strUsername = User.Identity.Name
            Dim objGlobalSettings As New GlobalSettings
            If objGlobalSettings.RemoveDomainFromUsername = True Then
                strUsername = Mid(strUsername, InStr(strUsername, "\") + 1, Len(strUsername) - InStr(strUsername, "\"))
            End If
            If strUsername <> "" Then
                ' When it loads details, AuthenticateWindowsUser also stores a session object; the
                ' code below replaces that with a fresh load keyed on the ID it left in
                ' _intUserID.
                If AuthenticateWindowsUser(strUsername) = True Then
                    blnUserCheck = True
                    Dim objUser2 As New UserDetails
                    objUser2.ConnectionString = _strConnectionString
                    ' UserID here is this class's property, which AuthenticateWindowsUser set to
                    ' the matched row.
                    objUser2.UserID = UserID
                    ' The load result is not checked, so the session receives the object whatever
                    ' the outcome of the load.
                    objUser2.GetUserDetails()
                    Session("HD_USER") = objUser2
                    _objUserDetails = objUser2
                    _intUserID = objUser2.UserID
                    _intUserType = objUser2.UserType
                    objUser2 = Nothing
                    If objGlobalSettings.UserAccessAudit = True Then
                        Dim strNotes As String
                        strNotes = strUsername & " Re-Authenticated Successfully. "
                        ' The entry is logged against no record, hence RecordID -1 and zero
                        ' sequence and action; a failed insert only yields -1, which is ignored
                        ' here.
                        SetUserAccessAudit(_intUserID, -1, 101, 0, 0, strNotes)
                    End If
                End If
            End If
        End If
        If blnUserCheck = True Then
            ' CreateSpecificCulture turns a neutral region such as "en" into a specific culture,
            ' which the formatting culture needs; the UI culture takes the region as given.
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(_objUserDetails.UserRegion)
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(_objUserDetails.UserRegion)
        End If
        Return blnUserCheck
    End Function
    ''' <summary>
    ''' Signs a user in from a token rather than from the session or Windows login. It returns True
    ''' when an active, non-archived user holds the token, even if loading their details then fails,
    ''' and it never writes to the session.
    ''' </summary>
    Public Function CheckSecurityToken(ByVal Token As String) As Boolean
        Dim blnAuthenticated As Boolean = False
        Dim objUtils1 As New utils1
        Dim strSQL As String = String.Empty
        ' The WHERE clause already excludes inactive and archived users, so finding a row is
        ' enough to authenticate.
        strSQL = "SELECT UserID, LogonStatus, Archived FROM tbl_Users WITH (NOLOCK) " & _
                    "WHERE LogonStatus = 1 AND (Archived IS NULL OR Archived = 0) AND AuthenticationToken = @AuthenticationToken"
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand(strSQL)
        ' The token goes through SimpleEncryptDecrypt before the comparison, so the column is
        ' matched against the transformed value, not the raw token.
        objDB.AddInParameter(objCommand, "AuthenticationToken", DbType.String, objUtils1.SimpleEncryptDecrypt(Token, 18, 0))
        Dim objDR As SqlDataReader = objDB.ExecuteReader(objCommand)
        If objDR.Read Then
            ' A null UserID gives -1, and the detail load below then looks up that ID.
            If Not IsDBNull(objDR("UserID")) Then _intUserID = CInt(objDR("UserID")) Else _intUserID = -1
            Dim objUser As New UserDetails
            objUser.ConnectionString = _strConnectionString
            objUser.UserID = _intUserID
            If objUser.GetUserDetails Then
                UserDetails = objUser
            End If
            objUser = Nothing
            blnAuthenticated = True
        End If
        objDR.Close()
        objDR = Nothing
        Return blnAuthenticated
    End Function
    ''' <summary>
    ''' Turns a request path into a name relative to the application. With APPHOST set to
    ''' "helpdesk", "/helpdesk/calls.aspx" becomes "/calls.aspx": every "/helpdesk" is removed
    ''' regardless of case and the following slash stays. Without APPHOST only one leading slash is
    ''' dropped, so "/calls.aspx" becomes "calls.aspx".
    ''' </summary>
    Public Function GetScriptName(ByVal strScriptName As String) As String
        Dim strAppHost As String
        strAppHost = ConfigurationManager.AppSettings("APPHOST")
        If strAppHost <> "" Then
            strScriptName = Replace(strScriptName, "/" & strAppHost, "", 1, -1, CompareMethod.Text)
        Else
            If Mid(strScriptName, 1, 1) = "/" Then
                strScriptName = Mid(strScriptName, 2, Len(strScriptName) - 1)
            End If
        End If
        Return strScriptName
    End Function
    ''' <summary>
    ''' Re-reads UserType from the database instead of trusting the cached value, and refreshes
    ''' _intUserType with it; types 1 and 4 count as administrators. With no row for _intUserID the
    ''' result is False and the cached type stays as it was.
    ''' </summary>
    Public Function IsAdministrator() As Boolean
        Dim blnAdminUser As Boolean
        blnAdminUser = False
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        Dim strSQL As String
        strSQL = "SELECT UserType FROM tbl_Users WITH (NOLOCK) WHERE UserID = " & _intUserID.ToString
        Dim objDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read Then
            If IsNumeric(objDR("UserType")) = True Then
                _intUserType = CInt(objDR("UserType"))
            Else
                _intUserType = 0
            End If
            If _intUserType = 1 Or _intUserType = 4 Then
                blnAdminUser = True
            End If
        End If
        objDR.Close()
        objDR = Nothing
        Return blnAdminUser
    End Function
    ''' <summary>
    ''' Membership needs a tbl_QueueUsers row for _intUserID and the queue that has a non-null
    ''' SecProfileID; a row with a null profile counts as not a member.
    ''' </summary>
    Public Function IsQueueMember(ByVal intQueueID As Integer) As Boolean
        Dim blnQueueMember As Boolean = False
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        Dim strSQL As String
        strSQL = "SELECT SecProfileID FROM tbl_QueueUsers WITH (NOLOCK) WHERE UserID = " & _intUserID.ToString & " AND QueueID = " & intQueueID.ToString
        Dim objDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read Then
            If Not IsDBNull(objDR("SecProfileID")) Then
                blnQueueMember = True
            End If
        End If
        objDR.Close()
        objDR = Nothing
        Return blnQueueMember
    End Function
    ''' <summary>
    ''' Builds a small XML summary of a call for the user passed in, not the instance's user, and
    ''' changes no fields. For call 42 found, with the user in its queue and lock 0, calldata holds
    ''' callid 42, callvalid "true", uservalid "true", the given fmode and calllocked 0.
    ''' </summary>
    Public Function CheckCallXML(ByVal intCallID As Integer, ByVal intUserID As Integer, ByVal intFMode As Integer) As XmlDocument
        Dim strSQL As String = String.Empty
        Dim objCheckCallXML As New XmlDocument
        Dim strXML As String = String.Empty
        Dim strCallValid As String = String.Empty
        Dim strUserValid As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intSkillGroupID As Integer = 0
        Dim intSecurityProfileID As Integer = 0
        Dim intCallLocked As Integer = 0
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        strCallValid = "False"
        strUserValid = "False"
        intCallLocked = 0
        ' A missing call leaves both flags "False" and skips the queue lookup, so uservalid is
        ' also "false".
        strSQL = "SELECT QueueID, GroupID, CallLocked FROM tbl_Calls WITH (NOLOCK) WHERE CallID = " & intCallID.ToString
        Dim objDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read = True Then
            strCallValid = "True"
            If Not IsDBNull(objDR("QueueID")) Then intQueueID = CInt(objDR("QueueID")) Else intQueueID = 0
            If Not IsDBNull(objDR("GroupID")) Then intSkillGroupID = CInt(objDR("GroupID"))
            ' The raw CallLocked number goes into the XML rather than a 0/1 flag, so any stored
            ' value passes through unchanged.
            If Not IsDBNull(objDR("CallLocked")) Then intCallLocked = CInt(objDR("CallLocked")) Else intCallLocked = 0
        Else
            strCallValid = "False"
        End If
        objDR.Close()
        If strCallValid = "True" Then
            strSQL = "SELECT QueueID, UserID, SecProfileID FROM tbl_QueueUsers WITH (NOLOCK) WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
            objDR = objDB.ExecuteReader(CommandType.Text, strSQL)
            If objDR.Read = True Then
                strUserValid = "True"
                If Not IsDBNull(objDR("QueueID")) Then intQueueID = CInt(objDR("QueueID")) Else intQueueID = 0
                If Not IsDBNull(objDR("UserID")) Then intUserID = CInt(objDR("UserID")) Else intUserID = 0
                If Not IsDBNull(objDR("SecProfileID")) Then intSecurityProfileID = CInt(objDR("SecProfileID"))
            Else
                strUserValid = "False"
            End If
            objDR.Close()
        End If
        objDR = Nothing
        objDB = Nothing
        ' The flags are kept as "True"/"False" strings and lower-cased here, so the XML carries
        ' "true" or "false".
        strXML = "<checkcall>" & _
                    "<calldata>" & _
                        "<callid>" & intCallID.ToString & "</callid>" & _
                        "<callvalid>" & strCallValid.ToLower & "</callvalid>" & _
                        "<uservalid>" & strUserValid.ToLower & "</uservalid>" & _
                        "<fmode>" & intFMode.ToString & "</fmode>" & _
                        "<calllocked>" & intCallLocked.ToString & "</calllocked>" & _
                    "</calldata>" & _
                    "</checkcall>"
        objCheckCallXML.LoadXml(strXML)
        Return objCheckCallXML
    End Function
    ''' <summary>
    ''' Returns 1 when the call exists and the user is in its queue, -1 when both hold but the call
    ''' is locked, and 0 otherwise. A 0 does not say why; IsCallValid separates a missing call from
    ''' a user outside the queue, and CallStatusID holds the status read.
    ''' </summary>
    Public Function CheckCall(ByVal intCallID As Integer, ByVal intUserID As Integer) As Integer
        Dim strSQL As String = String.Empty
        Dim blnCallValid As Boolean = False
        Dim blnUserValid As Boolean = False
        Dim blnCallLocked As Boolean = False
        Dim intQueueID As Integer = 0
        Dim intSkillGroupID As Integer = 0
        Dim intSecurityProfileID As Integer = 0
        Dim intCallLockStatus As Integer = 0
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        blnCallValid = False
        blnUserValid = False
        blnCallLocked = False
        strSQL = "SELECT QueueID, GroupID, CallStatusID, CallLocked FROM tbl_Calls WITH (NOLOCK) WHERE CallID = " & intCallID.ToString
        Dim objDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read = True Then
            blnCallValid = True
            ' As in CheckCallXML, a null QueueID becomes 0.
            If Not IsDBNull(objDR("QueueID")) Then intQueueID = CInt(objDR("QueueID")) Else intQueueID = 0
            If Not IsDBNull(objDR("GroupID")) Then intSkillGroupID = CInt(objDR("GroupID"))
            If Not IsDBNull(objDR("CallStatusID")) Then
                _intCallStatusID = CInt(objDR("CallStatusID"))
            Else
                _intCallStatusID = 0
            End If
            If Not IsDBNull(objDR("CallLocked")) Then
                ' Any CallLocked value above 0 counts as locked; a null or 0 value leaves the call
                ' unlocked.
                If CInt(objDR("CallLocked")) > 0 Then
                    blnCallLocked = True
                Else
                    blnCallLocked = False
                End If
            End If
        End If
        objDR.Close()
        If blnCallValid = True Then
            ' Membership is checked for the user passed in, not _intUserID, so a caller can check
            ' any user against the call's queue.
            strSQL = "SELECT QueueID, UserID FROM tbl_QueueUsers WITH (NOLOCK) WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
            objDR = objDB.ExecuteReader(CommandType.Text, strSQL)
            If objDR.Read = True Then
                blnUserValid = True
                intQueueID = CInt(objDR("QueueID"))
                intUserID = CInt(objDR("UserID"))
            End If
            objDR.Close()
        End If
        objDR = Nothing
        objDB = Nothing
        ' Example: a call that is found, with the user in its queue and CallLocked 2, gives -1;
        ' the same call with the user not in the queue gives 0.
        If blnCallValid = True Then
            _blnIsCallValid = blnCallValid
            If blnUserValid = True Then
                If blnCallLocked = True Then
                    intCallLockStatus = -1
                Else
                    intCallLockStatus = 1
                End If
            Else
                intCallLockStatus = 0
            End If
        Else
            _blnIsCallValid = blnCallValid
            intCallLockStatus = 0
        End If
        Return intCallLockStatus
    End Function
    ''' <summary>
    ''' Follows the same steps and return codes as CheckCall against tbl_Problems: 1 for a member
    ''' and unlocked, -1 for a member and locked, 0 otherwise. IsProblemValid and ProblemStatusID
    ''' are left for the caller.
    ''' </summary>
    Public Function CheckProblem(ByVal intProblemID As Integer, ByVal intUserID As Integer) As Integer
        Dim strSQL As String = String.Empty
        Dim blnProblemValid As Boolean = False
        Dim blnUserValid As Boolean = False
        Dim blnProblemLocked As Boolean = False
        Dim intQueueID As Integer = 0
        Dim intSkillGroupID As Integer = 0
        Dim intSecurityProfileID As Integer = 0
        Dim intProblemLockStatus As Integer = 0
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        blnProblemValid = False
        blnUserValid = False
        blnProblemLocked = False
        strSQL = "SELECT QueueID, GroupID, ProblemStatusID, ProblemLocked FROM tbl_Problems WITH (NOLOCK) WHERE ProblemID = " & intProblemID.ToString
        Dim objDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read = True Then
            blnProblemValid = True
            If Not IsDBNull(objDR("QueueID")) Then intQueueID = CInt(objDR("QueueID")) Else intQueueID = 0
            If Not IsDBNull(objDR("GroupID")) Then intSkillGroupID = CInt(objDR("GroupID"))
            If Not IsDBNull(objDR("ProblemStatusID")) Then
                _intProblemStatusID = CInt(objDR("ProblemStatusID"))
            Else
                _intProblemStatusID = 0
            End If
            If Not IsDBNull(objDR("ProblemLocked")) Then
                ' ProblemLocked above 0 counts as locked; a null or 0 value does not.
                If CInt(objDR("ProblemLocked")) > 0 Then
                    blnProblemLocked = True
                Else
                    blnProblemLocked = False
                End If
            End If
        End If
        objDR.Close()
        If blnProblemValid = True Then
            ' Looks for the user passed in within the problem's queue; with no row the result is 0
            ' whatever the lock state.
            strSQL = "SELECT QueueID, UserID FROM tbl_QueueUsers WITH (NOLOCK) WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
            objDR = objDB.ExecuteReader(CommandType.Text, strSQL)
            If objDR.Read = True Then
                blnUserValid = True
                intQueueID = CInt(objDR("QueueID"))
                intUserID = CInt(objDR("UserID"))
            End If
            objDR.Close()
        End If
        objDR = Nothing
        objDB = Nothing
        If blnProblemValid = True Then
            _blnIsProblemValid = blnProblemValid
            If blnUserValid = True Then
                If blnProblemLocked = True Then
                    intProblemLockStatus = -1
                Else
                    intProblemLockStatus = 1
                End If
            Else
                intProblemLockStatus = 0
            End If
        Else
            _blnIsProblemValid = blnProblemValid
            intProblemLockStatus = 0
        End If
        Return intProblemLockStatus
    End Function
    ''' <summary>
    ''' Follows the same steps and return codes as CheckCall against tbl_ChangeRequests, leaving
    ''' IsChangeRequestValid and ChangeRequestStatusID for the caller.
    ''' </summary>
    Public Function CheckChangeRequest(ByVal intChangeRequestID As Integer, ByVal intUserID As Integer) As Integer
        Dim strSQL As String = String.Empty
        Dim blnChangeRequestValid As Boolean = False
        Dim blnUserValid As Boolean = False
        Dim blnChangeRequestLocked As Boolean = False
        Dim intQueueID As Integer = 0
        Dim intSkillGroupID As Integer = 0
        Dim intSecurityProfileID As Integer = 0
        Dim intChangeRequestLockStatus As Integer = 0
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        blnChangeRequestValid = False
        blnUserValid = False
        blnChangeRequestLocked = False
        strSQL = "SELECT QueueID, GroupID, ChangeRequestStatusID, ChangeRequestLocked FROM tbl_ChangeRequests WITH (NOLOCK) WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim objDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read = True Then
            blnChangeRequestValid = True
            intQueueID = CInt(objDR("QueueID"))
            If Not IsDBNull(objDR("GroupID")) Then intSkillGroupID = CInt(objDR("GroupID"))
            If Not IsDBNull(objDR("ChangeRequestStatusID")) Then
                _intChangeRequestStatusID = CInt(objDR("ChangeRequestStatusID"))
            Else
                _intChangeRequestStatusID = 0
            End If
            If Not IsDBNull(objDR("ChangeRequestLocked")) Then
                ' ChangeRequestLocked above 0 counts as locked; 0 or null leaves it unlocked.
                If CInt(objDR("ChangeRequestLocked")) > 0 Then
                    blnChangeRequestLocked = True
                Else
                    blnChangeRequestLocked = False
                End If
            End If
        End If
        objDR.Close()
        If blnChangeRequestValid = True Then
            strSQL = "SELECT QueueID, UserID FROM tbl_QueueUsers WITH (NOLOCK) WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
            objDR = objDB.ExecuteReader(CommandType.Text, strSQL)
            If objDR.Read = True Then
                blnUserValid = True
                intQueueID = CInt(objDR("QueueID"))
                intUserID = CInt(objDR("UserID"))
            End If
            objDR.Close()
        End If
        objDR = Nothing
        objDB = Nothing
        If blnChangeRequestValid = True Then
            _blnIsChangeRequestValid = blnChangeRequestValid
            If blnUserValid = True Then
                If blnChangeRequestLocked = True Then
                    intChangeRequestLockStatus = -1
                Else
                    intChangeRequestLockStatus = 1
                End If
            Else
                intChangeRequestLockStatus = 0
            End If
        Else
            _blnIsChangeRequestValid = blnChangeRequestValid
            intChangeRequestLockStatus = 0
        End If
        Return intChangeRequestLockStatus
    End Function
    ''' <summary>
    ''' Decides whether a user may open a task. Access comes from three routes: the task's assigned
    ''' email matching the user's email, membership of the queue of the record the task belongs to,
    ''' or membership of the task's distribution group by email. Tasks carry no lock here, so the
    ''' result is 1 or 0 and never -1.
    ''' </summary>
    Public Function CheckTask(ByVal intTaskID As Integer, ByVal intUserID As Integer) As Integer
        Dim strSQL As String = String.Empty
        Dim blnTaskValid As Boolean = False
        Dim blnUserValid As Boolean = False
        Dim blnTaskLocked As Boolean = False
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intSkillGroupID As Integer = 0
        Dim intSecurityProfileID As Integer = 0
        Dim intDistributionGroupID As Integer = 0
        Dim intTaskLockStatus As Integer = 0
        Dim strAssignedToEmail As String = String.Empty
        Dim objDB As Database = New SqlDatabase(_strConnectionString)
        blnTaskValid = False
        blnUserValid = False
        blnTaskLocked = False
        ' The task row holds no queue; the queue is taken below from the parent record named by
        ' RecordID and RecordTypeID.
        strSQL = "SELECT RecordID, RecordTypeID, ActionStatusID, AssignedToEmail, DistributionGroupID FROM tbl_Actions WITH (NOLOCK) WHERE TaskID = " & intTaskID.ToString
        Dim objDR As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read = True Then
            blnTaskValid = True
            ' Because of the IsNumeric guards, a null RecordID or RecordTypeID stays 0, which
            ' skips the parent lookup below and leaves the queue at 0.
            If IsNumeric(objDR("RecordID")) Then intRecordID = CInt(objDR("RecordID"))
            If IsNumeric(objDR("RecordTypeID")) Then intRecordTypeID = CInt(objDR("RecordTypeID"))
            If Not IsDBNull(objDR("ActionStatusID")) Then
                _intTaskStatusID = CInt(objDR("ActionStatusID"))
            Else
                _intTaskStatusID = 0
            End If
            If Not IsDBNull(objDR("AssignedToEmail")) Then
                strAssignedToEmail = CStr(objDR("AssignedToEmail"))
            Else
                strAssignedToEmail = ""
            End If
            If Not IsDBNull(objDR("DistributionGroupID")) Then
                intDistributionGroupID = CInt(objDR("DistributionGroupID"))
            Else
                intDistributionGroupID = 0
            End If
            ' Each branch loads the parent through its own details class to get the queue. A
            ' record type outside the three listed marks the task invalid, so the result is 0 even
            ' if a later email match sets the user valid.
            If intRecordID > 0 And intRecordTypeID > 0 Then
                Select Case intRecordTypeID
                    Case modGlobal.enumRecordTypes.clsCallDetails
                        'get Queue ID from Call
                        Dim objCallDetails As New CallDetails
                        objCallDetails.ConnectionString = _strConnectionString
                        objCallDetails.CallID = intRecordID
                        objCallDetails.GetCallDetails()
                        intQueueID = objCallDetails.QueueID
                        intSkillGroupID = objCallDetails.SkillGroupID
                    Case modGlobal.enumRecordTypes.clsProblemDetails
                        'get Queue ID from Problem
                        Dim objProblemDetails As New ProblemDetails
                        objProblemDetails.ConnectionString = _strConnectionString
                        objProblemDetails.ProblemID = intRecordID
                        objProblemDetails.GetProblemDetails()
                        intQueueID = objProblemDetails.QueueID
                        intSkillGroupID = objProblemDetails.SkillGroupID
                    Case modGlobal.enumRecordTypes.clsChangeRequestDetails
                        Dim objCRDetails As New ChangeRequestDetails
                        objCRDetails.ConnectionString = _strConnectionString
                        objCRDetails.ChangeRequestID = intRecordID
                        objCRDetails.GetChangeRequestDetails()
                        intQueueID = objCRDetails.QueueID
                        intSkillGroupID = objCRDetails.SkillGroupID
                    Case Else
                        blnTaskValid = False
                End Select
            End If
            ' Nothing marks a task locked, which is why the -1 result cannot arise in this method.
            blnTaskLocked = False
        End If
        objDR.Close()
        'When Called via ixvadorTask API, Assigned To will be the User's email address.
        Dim strUserEmail As String = String.Empty
        Dim objUser As New UserDetails
        objUser.ConnectionString = _strConnectionString
        ' Uses the user ID passed in, not _intUserID.
        objUser.UserID = intUserID
        If objUser.GetUserDetails Then
            strUserEmail = objUser.Email
        End If
        objUser = Nothing
        ' Trimmed, case-insensitive match on the assigned email. It grants access without any
        ' queue check. A blank assigned email never matches, so such tasks go on to the queue
        ' check.
        If strAssignedToEmail.Trim <> "" And strAssignedToEmail.ToUpper.Trim = strUserEmail.ToUpper.Trim Then
            If strAssignedToEmail.Trim <> "" Then
                blnUserValid = True
            End If
        Else
            If blnTaskValid = True Then
                ' Reached only when the emails do not match; a task whose parent record was not
                ' resolved asks about queue 0 here.
                strSQL = "SELECT QueueID, UserID FROM tbl_QueueUsers WITH (NOLOCK) WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
                objDR = objDB.ExecuteReader(CommandType.Text, strSQL)
                If objDR.Read = True Then
                    blnUserValid = True
                    intQueueID = CInt(objDR("QueueID"))
                    intUserID = CInt(objDR("UserID"))
                End If
                objDR.Close()
            End If
            ' Fallback when queue membership fails and the task names a distribution group. The
            ' user counts as valid if their email equals EmailAddress1 on address number 1, with
            ' ParentTypeID 2, of a contact in that group. Doubling single quotes keeps an email
            ' that contains an apostrophe inside the SQL literal.
            If blnTaskValid = True And blnUserValid = False And intDistributionGroupID > 0 Then
                strSQL = "SELECT tbl_VCRMDistributionGroupMembers.ContactID " & _
                        "FROM dbo.tbl_VCRMAddresses WITH (NOLOCK) RIGHT OUTER JOIN " & _
                        "dbo.tbl_VCRMContact WITH (NOLOCK) ON dbo.tbl_VCRMAddresses.ParentID = dbo.tbl_VCRMContact.ContactID RIGHT OUTER JOIN " & _
                        "dbo.tbl_VCRMDistributionGroupMembers WITH (NOLOCK) ON dbo.tbl_VCRMContact.ContactID = dbo.tbl_VCRMDistributionGroupMembers.ContactID " & _
                        "WHERE (dbo.tbl_VCRMDistributionGroupMembers.DistributionGroupID = " & intDistributionGroupID.ToString & ") " & _
                            "AND (dbo.tbl_VCRMAddresses.ParentTypeID = 2) AND (dbo.tbl_VCRMAddresses.AddressNumber = 1) and (dbo.tbl_VCRMAddresses.EmailAddress1 = '" & _
                            Replace(strUserEmail, "'", "''") & "')"
                objDR = objDB.ExecuteReader(CommandType.Text, strSQL)
                If objDR.Read = True Then
                    blnUserValid = True
                End If
                objDR.Close()
            End If
        End If
        objDR = Nothing
        objDB = Nothing
        ' For a valid task, any of the three routes gives 1, for example an assigned email that
        ' differs from the user's only in case and trailing spaces. With the task missing or its
        ' record type unknown, the result is 0 and IsTaskValid is False.
        If blnTaskValid = True Then
            _blnIsTaskValid = blnTaskValid
            If blnUserValid = True Then
                If blnTaskLocked = True Then
                    intTaskLockStatus = -1
                Else
                    intTaskLockStatus = 1
                End If
            Else
                intTaskLockStatus = 0
            End If
        Else
            _blnIsTaskValid = blnTaskValid
            intTaskLockStatus = 0
        End If
        Return intTaskLockStatus
    End Function
    ''' <summary>
    ''' Matches a login name against Username or AliasUsername, and also Email when blnCheckEmail is
    ''' True, using the first row returned. It leaves the matched ID in _intUserID even when the
    ''' account is not valid, and on success with details loaded it stores them in the session and
    ''' UserDetails. Any exception is caught and the flag's current value is returned.
    ''' </summary>
    Public Function AuthenticateWindowsUser(ByVal strWinUserName As String, Optional ByVal blnCheckEmail As Boolean = False) As Boolean
        Dim strSQL As String = String.Empty
        ' Reset first so that a failed lookup leaves 0 rather than an earlier user's ID.
        _intUserID = 0
        Dim blnUserValid As Boolean = False
        If strWinUserName <> "" Then
            strSQL = "SELECT tbl_Users.UserID, tbl_Users.Username, tbl_Users.Password, tbl_Users.LogonStatus, " & _
                        "tbl_Users.Archived FROM tbl_Users WITH (NOLOCK) WHERE Username = @Username" & _
                        " OR AliasUsername = @Username"
            If blnCheckEmail = True Then
                strSQL &= " OR Email = @Username"
            End If
            Try
                Dim objDB As Database = New SqlDatabase(_strConnectionString)
                Dim objCommand As DbCommand = objDB.GetSqlStringCommand(strSQL)
                ' One named parameter serves every alternative in the WHERE clause, including the
                ' optional Email test.
                objDB.AddInParameter(objCommand, "Username", DbType.String, strWinUserName)
                Dim objDR As SqlDataReader = objDB.ExecuteReader(objCommand)
                If objDR.Read Then
                    _intUserID = CInt(objDR("UserID"))
                    ' Valid only when LogonStatus is true and Archived is not true. A null
                    ' LogonStatus counts as not valid.
                    If Not IsDBNull(objDR("LogonStatus")) AndAlso CBool(objDR("LogonStatus")) Then blnUserValid = True
                    If Not IsDBNull(objDR("Archived")) Then
                        ' An Archived value of true overrides an active LogonStatus.
                        If CBool(objDR("Archived")) Then
                            blnUserValid = False
                        End If
                    End If
                End If
                objDR.Close()
                objDR = Nothing
                ' The return value depends only on the account status; a failed detail load still
                ' returns True but leaves the session unchanged.
                If blnUserValid = True Then
                    Dim objUser As New UserDetails
                    objUser.ConnectionString = _strConnectionString
                    objUser.UserID = _intUserID
                    If objUser.GetUserDetails = True Then
                        Session("HD_USER") = objUser
                        UserDetails = objUser
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        Return blnUserValid
    End Function
    Public Function SetUserAccessAudit(ByVal intUserID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSeqNum As Integer, ByVal intActionID As Integer, strNotes As String) As Integer
        '+++++++++++++++++++++++++++++
        'Set a record in tbl_UserAccessAudit
        'Inputs:
        ' intUserID - User ID
        ' intRecordID - Record ID
        ' intRecordTypeID - Record Type ID
        ' intActionID - Action ID
        ' strNotes - Notes
        'Outputs:
        ' Integer - 0 indicate no actioned taken
        '           >0 indicates new action record
        '           -1 indicates Error
        '+++++++++++++++++++++++++++++
        Dim intID As Integer = 0
        ' The IP is resolved in its own Try so that a failure there never stops the audit insert
        ' below; the method returns the new Id from the stored procedure, or -1 when that call
        ' throws.
        Dim strUserIPAddress As String = String.Empty
        Try
            ' Prefers a cluster client header, then X-Forwarded-For, then the socket address, so a
            ' request through a load balancer or proxy logs the client rather than the proxy.
            strUserIPAddress = Current.Request.ServerVariables("HTTP_X_CLUSTER_CLIENT_IP")
            If String.IsNullOrEmpty(strUserIPAddress) Then
                strUserIPAddress = Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
                If String.IsNullOrEmpty(strUserIPAddress) Then
                    strUserIPAddress = Current.Request.ServerVariables("REMOTE_ADDR")
                End If
            End If
            If Not String.IsNullOrEmpty(strUserIPAddress) Then
                strUserIPAddress = strUserIPAddress.Split(","c)(0)
            End If
        Catch ex As Exception
            ' On failure the error text goes into the IP column instead, and the audit still
            ' proceeds.
            strUserIPAddress = "Cannot determine IP Address. " & ex.Message
        End Try

        Try
            Dim objDB As New SqlDatabase(_strConnectionString)
            Dim objSQLCommand As DbCommand = objDB.GetStoredProcCommand("sp_Set_UserAccessAudit")
            ' The entry time comes from the web server's local clock, not from the database.
            objDB.AddInParameter(objSQLCommand, "DateEntered", SqlDbType.DateTime, Now())
            objDB.AddInParameter(objSQLCommand, "UserID", SqlDbType.Int, intUserID)
            objDB.AddInParameter(objSQLCommand, "RecordID", SqlDbType.Int, intRecordID)
            objDB.AddInParameter(objSQLCommand, "RecordTypeID", SqlDbType.Int, intRecordTypeID)
            objDB.AddInParameter(objSQLCommand, "SeqNum", SqlDbType.Int, intSeqNum)
            objDB.AddInParameter(objSQLCommand, "ActionID", SqlDbType.Int, intActionID)
            objDB.AddInParameter(objSQLCommand, "Notes", SqlDbType.NVarChar, strNotes)
            objDB.AddInParameter(objSQLCommand, "UserIPAddress", SqlDbType.NVarChar, strUserIPAddress)
            ' Size 4 matches an int; the value is read back after execution and becomes the return
            ' value.
            objDB.AddOutParameter(objSQLCommand, "Id", SqlDbType.Int, 4)
            objDB.ExecuteNonQuery(objSQLCommand)
            intID = CInt(objDB.GetParameterValue(objSQLCommand, "Id"))
            objSQLCommand.Dispose()
            objSQLCommand = Nothing
        Catch ex As Exception
            intID = -1
        End Try
        Return intID
    End Function
    ''' <summary>
    ''' Must be set before any method that queries the database, since every query builds its
    ''' SqlDatabase from this string.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            ConnectionString = _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this lets IsAdministrator and IsQueueMember run for a user identified elsewhere,
    ''' without RunCheck.
    ''' </summary>
    Public Property UserID() As Integer
        Get
            UserID = _intUserID
        End Get
        Set(ByVal value As Integer)
            _intUserID = value
        End Set
    End Property
    ''' <summary>
    ''' IsAdministrator overwrites this whenever it finds the user's row.
    ''' </summary>
    Public Property UserType() As Integer
        Get
            UserType = _intUserType
        End Get
        Set(ByVal value As Integer)
            _intUserType = value
        End Set
    End Property
    ''' <summary>
    ''' Filled by RunCheck, CheckSecurityToken and AuthenticateWindowsUser; RunCheck needs it set to
    ''' read the user's region.
    ''' </summary>
    Public Property UserDetails() As UserDetails
        Get
            UserDetails = _objUserDetails
        End Get
        Set(ByVal value As UserDetails)
            _objUserDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the status from the last CheckCall that found its call, and 0 when that call's status
    ''' was null.
    ''' </summary>
    Public ReadOnly Property CallStatusID() As Integer
        Get
            Return _intCallStatusID
        End Get
    End Property
    Public ReadOnly Property ProblemStatusID() As Integer
        Get
            Return _intProblemStatusID
        End Get
    End Property
    Public ReadOnly Property ChangeRequestStatusID() As Integer
        Get
            Return _intChangeRequestStatusID
        End Get
    End Property
    Public ReadOnly Property TaskStatusID() As Integer
        Get
            Return _intTaskStatusID
        End Get
    End Property
    ''' <summary>
    ''' Written on every CheckCall, so it is False right after a check on a missing call.
    ''' </summary>
    Public ReadOnly Property IsCallValid() As Boolean
        Get
            Return _blnIsCallValid
        End Get
    End Property
    Public ReadOnly Property IsProblemValid() As Boolean
        Get
            Return _blnIsProblemValid
        End Get
    End Property
    Public ReadOnly Property IsChangeRequestValid() As Boolean
        Get
            Return _blnIsChangeRequestValid
        End Get
    End Property
    ''' <summary>
    ''' For tasks this is also False when the parent record type is not one of the three handled.
    ''' </summary>
    Public ReadOnly Property IsTaskValid() As Boolean
        Get
            Return _blnIsTaskValid
        End Get
    End Property
End Class
