' What the tests of 012 obnoTia and 008 briteLio run against: the belroLor database MailOutTests in the SQL Server
' stand-in (scripts/db-up.sh, then scripts/db-create.sh: 002's script set with its first-start data) and a mail host of
' their own (scripts/mail-up.sh in its own folder and ports), whose SMTP server takes mail for the users below and
' refuses any other recipient. Both services' SMTP settings in tbl_ApplicationSettings point at it.
Imports System.Diagnostics
Imports System.Net.Sockets
Imports System.Reflection
Imports MimeKit

Public Class MailOutHost
    Implements IDisposable

    Public Const Name As String = "MailOutTests"
    Public Shared ReadOnly ConnectionString As String = "Data Source=127.0.0.1;Initial Catalog=" & Name & ";User ID=sa;Password=StandIn#1433"
    Public Const SmtpPort As Integer = 2725
    Public Const Pop3Port As Integer = 1310
    Public Const ImapPort As Integer = 1343
    ''' <summary>Mailboxes of the local mail host; mail to anyone else is refused (550).</summary>
    Public Shared ReadOnly Users As String() = {"requestor", "watcher", "queuewatch", "manager", "approver", "customer", "crmcc", "errors"}
    Public Shared ReadOnly TempFolder As String = Path.Combine(Path.GetTempPath(), "mailout-tests") & "/"

    ''' <summary>The queue the tests' calls are in; its PrimaryAddress is the From of the mails.</summary>
    Public Shared QueueID As Integer
    Public Const QueueAddress As String = "support@mailout.example"

    Private Shared _root As String

    Public ReadOnly ObnoTia As ObnoTiaService
    Public ReadOnly BriteLio As BriteLioService

    Public Sub New()
        _root = AppDomain.CurrentDomain.BaseDirectory
        While _root IsNot Nothing AndAlso Not File.Exists(Path.Combine(_root, "scripts", "db-create.sh"))
            _root = Path.GetDirectoryName(_root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        ' the stand-in may be restarting (another part's tests): wait for it and try again
        For intTry = 1 To 3
            Try
                If Not PortOpen(1433) Then RunScript("db-up.sh")
                RunScript("db-create.sh")
                Exit For
            Catch ex As InvalidOperationException When intTry < 3
                Threading.Thread.Sleep(10000)
            End Try
        Next
        RunScript("mail-up.sh")
        Directory.CreateDirectory(TempFolder)

        SetSetting("TempFolder", TempFolder)
        SetSetting("SMTPServer", "127.0.0.1")
        SetSetting("SMTPPort", SmtpPort.ToString)
        SetSetting("SMTPRetries", "1")
        SetSetting("SMTPAuthentication", "0")
        SetSetting("SMTPSSLTLS", "0")
        SetSetting("EmailRequestors", "1")
        SetSetting("ErrorEmail", Address("errors"))
        ' faxes go to <number>@localhost through the same mail host, as the attachment Fax.htm
        SetSetting("FaxSMTPServer", "127.0.0.1")
        SetSetting("FaxSMTPPort", SmtpPort.ToString)
        SetSetting("FaxAddressSuffix", "@localhost")
        SetSetting("FaxSendAsAttachment", "1")
        SetSetting("CallEscalation", "1")
        SetSetting("TaskEscalation", "1")
        SetSetting("CRMMailServer", "127.0.0.1")
        SetSetting("CRMSMTPServerPort", SmtpPort.ToString)
        SetSetting("CRMSMTPRetries", "1")

        QueueID = CInt(Scalar("INSERT INTO tbl_Queues (QueueName, QueueDesc, QueueStatus, PriorityStart, StartHour, StartMin, EndHour, EndMin, OnlyWeekdays, DefaultGroupID, DefaultUserID, " &
            "PrimaryAddress, PrimaryDisplayName, DDAlert, ESDAlert, ESubject, EMessage) VALUES ('Mail Out', 'Mail Out', 1, 2, 0, 0, 23, 59, 0, 1, 0, @a, 'Service Desk', 1, 0, 'Escalation', 'This call has passed its SLA.'); SELECT SCOPE_IDENTITY()",
            New SqlParameter("@a", QueueAddress)))

        ObnoTia = New ObnoTiaService()
        BriteLio = New BriteLioService()
    End Sub

    Public Shared Function Address(strUser As String) As String
        Return strUser & "@localhost"
    End Function

    Private Function ScriptInfo(script As String, Optional args As String = "") As ProcessStartInfo
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(_root, "scripts", script) & """ " & args) With {.UseShellExecute = False}
        psi.EnvironmentVariables("BELROLOR_DB_NAME") = Name
        psi.EnvironmentVariables("MAIL_RUN") = MailRun
        psi.EnvironmentVariables("MAIL_SMTP_PORT") = SmtpPort.ToString
        psi.EnvironmentVariables("MAIL_POP3_PORT") = Pop3Port.ToString
        psi.EnvironmentVariables("MAIL_IMAP_PORT") = ImapPort.ToString
        psi.EnvironmentVariables("MAIL_USERS") = String.Join(" ", Users.Select(Function(u) u & ":" & u & "-pw"))
        Return psi
    End Function

    Private Shared ReadOnly Property MailRun As String
        Get
            Return Path.Combine(_root, ".run", "mail-mailout")
        End Get
    End Property

    Private Sub RunScript(script As String, Optional args As String = "")
        Using p = Process.Start(ScriptInfo(script, args))
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(script & " failed with exit code " & p.ExitCode)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ObnoTia.Dispose()
        BriteLio.Dispose()
        RunScript("mail-up.sh", "stop")
    End Sub

    Private Shared Function PortOpen(intPort As Integer) As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", intPort)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>The messages in a user's mailbox whose subject contains strSubject.</summary>
    Public Shared Function Mails(strUser As String, strSubject As String) As List(Of MimeMessage)
        Dim list As New List(Of MimeMessage)
        Dim strDir = Path.Combine(MailRun, "mail", strUser, "Maildir", "new")
        If Not Directory.Exists(strDir) Then Return list
        For Each f In Directory.GetFiles(strDir)
            Dim msg = MimeMessage.Load(f)
            If msg.Subject IsNot Nothing AndAlso msg.Subject.Contains(strSubject) Then list.Add(msg)
        Next
        Return list
    End Function

    Public Shared Sub SetSetting(strName As String, strValue As String)
        Run("UPDATE tbl_ApplicationSettings SET Value1 = @v WHERE Name = @n", New SqlParameter("@v", strValue), New SqlParameter("@n", strName))
    End Sub

    Public Shared Function Run(sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    Public Shared Function Scalar(sql As String, ParamArray parameters() As SqlParameter) As Object
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Shared Function Rows(sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                Dim dt As New DataTable
                Using dr = cmd.ExecuteReader()
                    dt.Load(dr)
                End Using
                Return dt
            End Using
        End Using
    End Function

    Public Shared Sub Licensed(blnLicensed As Boolean)
        Quiksoft.EasyMail.SMTP.License.SetLicensedForTests(blnLicensed)
        Quiksoft.EasyMail.SSL.License.SetLicensedForTests(blnLicensed)
    End Sub
End Class

''' <summary>
''' One service instance as the service host makes it (the constructor loads the settings from the database named in
''' the test config), started with OnStart and driven one timer tick at a time, as its timer would.
''' </summary>
Public MustInherit Class ServiceUnderTest(Of T As ServiceProcess.ServiceBase)
    Implements IDisposable

    Protected Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Public ReadOnly Service As T
    Private ReadOnly _strLogField As String

    Protected Sub New(svc As T, strLogField As String)
        Service = svc
        _strLogField = strLogField
        GetType(T).GetMethod("OnStart", Flags).Invoke(Service, {New String() {}})
        ' the tests tick it themselves
        CType(GetType(T).GetProperty("Timer1", Flags).GetValue(Service), Timers.Timer).Enabled = False
    End Sub

    ''' <summary>What Timer1.Elapsed runs.</summary>
    Public Sub Tick()
        GetType(T).GetMethod("Timer1_Elapsed", Flags).Invoke(Service, {Nothing, Nothing})
    End Sub

    Public ReadOnly Property LogFile As String
        Get
            Return CStr(GetType(T).GetField(_strLogField, Flags).GetValue(Service))
        End Get
    End Property

    ''' <summary>What the service logs while doAction runs.</summary>
    Public Function LogDuring(doAction As Action) As String
        Dim lngStart = New FileInfo(LogFile).Length
        doAction()
        Return File.ReadAllText(LogFile).Substring(CInt(lngStart))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        GetType(T).GetMethod("OnStop", Flags).Invoke(Service, Nothing)
        Service.Dispose()
    End Sub
End Class

Public Class ObnoTiaService
    Inherits ServiceUnderTest(Of obnoTia.obnoTia)
    Public Sub New()
        MyBase.New(New obnoTia.obnoTia(), "strDebugLogFileName")
    End Sub
End Class

Public Class BriteLioService
    Inherits ServiceUnderTest(Of briteLio.briteLio)
    Public Sub New()
        MyBase.New(New briteLio.briteLio(), "strDebugLogFileName")
    End Sub
End Class

<CollectionDefinition("MailOut")>
Public Class MailOutCollection
    Implements ICollectionFixture(Of MailOutHost)
End Class
