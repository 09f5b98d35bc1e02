' What the tests of 011 dalvaRia run against: the belroLor database MailInTests in the SQL Server stand-in
' (scripts/db-up.sh, then scripts/db-create.sh: 002's script set with its first-start data) and a mail host of their
' own (scripts/mail-up.sh in its own folder and ports, mailbox "dalvaria"), so they never touch the shared mailboxes.
' The service's mailbox settings in tbl_ApplicationSettings are pointed at that host (POP3 on 127.0.0.1).
Imports System.Diagnostics
Imports System.Net.Sockets
Imports System.Reflection
Imports MailKit.Net.Smtp
Imports MimeKit

Public Class MailInHost
    Implements IDisposable

    Public Const Name As String = "MailInTests"
    Public Shared ReadOnly ConnectionString As String = "Data Source=127.0.0.1;Initial Catalog=" & Name & ";User ID=sa;Password=StandIn#1433"
    Public Const SmtpPort As Integer = 2625
    Public Const Pop3Port As Integer = 1210
    Public Const ImapPort As Integer = 1243
    Public Const Mailbox As String = "dalvaria"
    Public Const MailboxPassword As String = "dalvaria-pw"
    Public Shared ReadOnly TempFolder As String = Path.Combine(Path.GetTempPath(), "mailin-tests") & "/"

    ''' <summary>The queue whose PrimaryAddress takes mail sent to SupportAddress.</summary>
    Public Const SupportAddress As String = "support@mailin.example"
    Public Shared SupportQueueID As Integer
    ''' <summary>The queue the routing rule sends "invoice" mail from billing.example to.</summary>
    Public Shared BillingQueueID As Integer

    Private ReadOnly _root As String

    ''' <summary>
    ''' The one service instance the tests tick, made once the settings are in place. One instance for the run: the
    ''' service reads its appSettings only in its constructor, and once it has made a DateFormatTools (a
    ''' System.Web.UI.Page) Mono answers appSettings from the web configuration, as in the real service process.
    ''' </summary>
    Public ReadOnly Service As MailInService
    ''' <summary>A second instance, made with MailboxProtocol 2: it reads the same mailbox over IMAP.</summary>
    Public ReadOnly ImapService As MailInService
    ''' <summary>A third, made with MultiMailbox on: it polls each mailbox of tbl_MailBoxes (here the same one, POP3, tied to the Billing queue).</summary>
    Public ReadOnly MultiMailboxService As MailInService

    Public Sub New()
        _root = AppDomain.CurrentDomain.BaseDirectory
        While _root IsNot Nothing AndAlso Not File.Exists(Path.Combine(_root, "scripts", "db-create.sh"))
            _root = Path.GetDirectoryName(_root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If Not PortOpen(1433) Then RunScript("db-up.sh")
        RunScript("db-create.sh")
        RunScript("mail-up.sh")
        Directory.CreateDirectory(TempFolder)

        SetSetting("MailboxProtocol", "1")
        SetSetting("MailServer", "127.0.0.1")
        SetSetting("MailboxPort", Pop3Port.ToString)
        SetSetting("MailboxProfile", Mailbox)
        SetSetting("MailboxPassword", MailboxPassword)
        SetSetting("MailboxAuthMode", "2")
        SetSetting("MailServerTimeout", "30")
        SetSetting("TempFolder", TempFolder)
        SetSetting("ApplyDefaultQueue", "0")
        SetSetting("ApplyCustomRoutingRules", "1")
        SetSetting("ReOpenClosed", "1")
        SetSetting("CheckEmailXML", "1")
        SetSetting("ProcessMailBody", "0")
        ' The requestor comes from the contacts of this database.
        SetSetting("ContactLookup", "1")
        SetSetting("ContactLookupQuery", "SELECT Company AS CField1, FirstName AS CField2, Surname AS CField3, BPhone AS CField4, BDepartment AS CField6 FROM tbl_Contacts WHERE BEmail = '[EMAIL]'")
        Run("UPDATE tbl_ApplicationSettings SET Value1 = '127.0.0.1', Value2 = @db, Value3 = 'sa', Value4 = 'StandIn#1433' WHERE Name = 'ContactLookupDSN'",
            New SqlParameter("@db", Name))

        SupportQueueID = AddQueue("Mail Support", SupportAddress, "Support request received")
        BillingQueueID = AddQueue("Billing", "accounts@mailin.example", "Billing request received")
        ' Mail whose subject holds [REDIRECT] becomes a new call in the Billing queue, linked to the call it names.
        SetSetting("RedirectTag", "[REDIRECT]")
        SetSetting("RedirectQueue", BillingQueueID.ToString)
        ' Rule: From contains "@billing.example" and the subject holds the word "invoice" -> Billing queue, priority 4.
        Dim intRuleID = CInt(Scalar("INSERT INTO tbl_RoutingRules (RuleName, RuleOrder, QueueID, GroupID, UserID, Key1, Key2, Key3, CallTypeID, PriorityID, OpenConfirmation, Status) " &
            "VALUES ('Invoices', 1, @q, 1, 0, 0, 0, 0, 2, 4, 1, 1); SELECT SCOPE_IDENTITY()", New SqlParameter("@q", BillingQueueID)))
        Run("INSERT INTO tbl_RoutingRuleTypeData (RuleID, RuleTypeID, RuleData) VALUES (@r, 2, '@billing.example')", New SqlParameter("@r", intRuleID))
        Run("INSERT INTO tbl_RoutingRuleTypeData (RuleID, RuleTypeID, RuleData) VALUES (@r, 3, 'invoice, receipt')", New SqlParameter("@r", intRuleID))

        Service = New MailInService()
        SetSetting("MailboxProtocol", "2")
        SetSetting("MailboxPort", ImapPort.ToString)
        ImapService = New MailInService()
        SetSetting("MailboxProtocol", "1")
        SetSetting("MultiMailbox", "1")
        Run("INSERT INTO tbl_MailBoxes (MailServer, MailServerTimeout, MailboxProfile, MailboxPassword, MailboxPort, MailboxSSL, MailboxAuthMode, MailboxQueueID, Status) " &
            "VALUES ('127.0.0.1', 30, @u, @p, @port, 0, 2, @q, 1)", New SqlParameter("@u", Mailbox), New SqlParameter("@p", MailboxPassword),
            New SqlParameter("@port", Pop3Port), New SqlParameter("@q", BillingQueueID))
        MultiMailboxService = New MailInService()
    End Sub

    Private Function AddQueue(strName As String, strAddress As String, strOpenSubject As String) As Integer
        Return CInt(Scalar("INSERT INTO tbl_Queues (QueueName, QueueDesc, QueueStatus, PriorityStart, StartHour, StartMin, EndHour, EndMin, OnlyWeekdays, DefaultGroupID, DefaultUserID, " &
            "PrimaryAddress, OpenConfirmationOnAutoLog, OpenSubject, OpenMessage) VALUES (@n, @n, 1, 2, 0, 0, 23, 59, 0, 1, 0, @a, '1', @s, 'We have logged your request.'); SELECT SCOPE_IDENTITY()",
            New SqlParameter("@n", strName), New SqlParameter("@a", strAddress), New SqlParameter("@s", strOpenSubject)))
    End Function

    Private Function ScriptInfo(script As String, Optional args As String = "") As ProcessStartInfo
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(_root, "scripts", script) & """ " & args) With {.UseShellExecute = False}
        psi.EnvironmentVariables("BELROLOR_DB_NAME") = Name
        psi.EnvironmentVariables("MAIL_RUN") = Path.Combine(_root, ".run", "mail-mailin")
        psi.EnvironmentVariables("MAIL_SMTP_PORT") = SmtpPort.ToString
        psi.EnvironmentVariables("MAIL_POP3_PORT") = Pop3Port.ToString
        psi.EnvironmentVariables("MAIL_IMAP_PORT") = ImapPort.ToString
        psi.EnvironmentVariables("MAIL_USERS") = Mailbox & ":" & MailboxPassword
        Return psi
    End Function

    Private Sub RunScript(script As String, Optional args As String = "")
        Using p = Process.Start(ScriptInfo(script, args))
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(script & " failed with exit code " & p.ExitCode)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Dispose()
        ImapService.Dispose()
        MultiMailboxService.Dispose()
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

    ''' <summary>Puts a message into the service's mailbox through the local SMTP server; the header To stays as given.</summary>
    Public Shared Sub Deliver(msg As MimeMessage)
        Using smtp As New SmtpClient()
            smtp.Connect("127.0.0.1", SmtpPort, MailKit.Security.SecureSocketOptions.None)
            smtp.Send(msg, MailboxAddress.Parse("sender@mailin.example"), {MailboxAddress.Parse(Mailbox & "@localhost")})
            smtp.Disconnect(True)
        End Using
    End Sub

    Public Shared Function NewMessage(strFromName As String, strFrom As String, strTo As String, strSubject As String, strBody As String) As MimeMessage
        Dim msg As New MimeMessage()
        msg.From.Add(New MailboxAddress(strFromName, strFrom))
        msg.To.Add(MailboxAddress.Parse(strTo))
        msg.Subject = strSubject
        msg.Body = New TextPart("plain") With {.Text = strBody}
        Return msg
    End Function

    ''' <summary>Messages waiting in the service's mailbox (POP3).</summary>
    Public Shared Function Waiting() As Integer
        Using pop As New MailKit.Net.Pop3.Pop3Client()
            pop.Connect("127.0.0.1", Pop3Port, MailKit.Security.SecureSocketOptions.None)
            pop.Authenticate(Mailbox, MailboxPassword)
            Dim n = pop.Count
            pop.Disconnect(True)
            Return n
        End Using
    End Function
End Class

''' <summary>
''' One instance of the service as the service host makes it (the constructor loads the settings from the database
''' named in the test config), started with OnStart and driven one timer tick at a time, as the timer would.
''' </summary>
Public Class MailInService
    Implements IDisposable

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Public ReadOnly Service As dalvaRia.dalvaRia

    Public Sub New()
        Service = New dalvaRia.dalvaRia()
        GetType(dalvaRia.dalvaRia).GetMethod("OnStart", Flags).Invoke(Service, {New String() {}})
        ' the tests tick it themselves
        CType(GetType(dalvaRia.dalvaRia).GetProperty("Timer1", Flags).GetValue(Service), Timers.Timer).Enabled = False
    End Sub

    ''' <summary>What Timer1.Elapsed runs.</summary>
    Public Sub Tick()
        GetType(dalvaRia.dalvaRia).GetMethod("Timer1_Elapsed", Flags).Invoke(Service, {Nothing, Nothing})
    End Sub

    Public ReadOnly Property LogFile As String
        Get
            Return CStr(GetType(dalvaRia.dalvaRia).GetField("strDebugLogFileName", Flags).GetValue(Service))
        End Get
    End Property

    ''' <summary>What the service logs while doAction runs.</summary>
    Public Function LogDuring(doAction As Action) As String
        Dim lngStart = New FileInfo(LogFile).Length
        doAction()
        Return File.ReadAllText(LogFile).Substring(CInt(lngStart))
    End Function

    Public Shared Sub Licensed(blnLicensed As Boolean)
        Quiksoft.EasyMail.POP3.License.SetLicensedForTests(blnLicensed)
        Quiksoft.EasyMail.IMAP4.License.SetLicensedForTests(blnLicensed)
        Quiksoft.EasyMail.Parse.License.SetLicensedForTests(blnLicensed)
        Quiksoft.EasyMail.SSL.License.SetLicensedForTests(blnLicensed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GetType(dalvaRia.dalvaRia).GetMethod("OnStop", Flags).Invoke(Service, Nothing)
        Service.Dispose()
    End Sub
End Class

<CollectionDefinition("MailIn")>
Public Class MailInCollection
    Implements ICollectionFixture(Of MailInHost)
End Class
