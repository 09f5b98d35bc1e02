' Shared services: SpellCheckService.asmx offers suggestions from the lexicon (Application("sc"), loaded at start),
' datetools.asmx does the forms' date sums, ChartData (tmp_vdiWebAgent.asmx) answers queries, ReplicationService
' (Replication_Service.asmx) stores another site's entries; the shared pages (getstyle, junk3, alphafilter,
' colourpalette) answer.
Imports System.Web.Services
Imports System.Web.Services.Protocols

<Collection("belrolor")>
Public Class SharedServicesTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub ChartData_AnswersAQuery_RefusesAnUpdate()
        Using u As New PagesUser
            ' getQueryData takes strQuery as a form field and answers XML with one element per
            ' column, so the queue row appears as <QueueID>1</QueueID>.
            Dim r = u.Session.Send("tmp_vdiWebAgent.asmx/getQueryData", New Dictionary(Of String, String) From {{"strQuery", "SELECT QueueID, QueueName FROM tbl_Queues WHERE QueueID = 1"}})
            Assert.Equal(200, r.Status)
            Assert.Contains("<QueueID>1</QueueID>", r.Body)
            ' An UPDATE is refused with a "not allowed" message even when it would change nothing.
            Assert.Contains("not allowed", u.Session.Send("tmp_vdiWebAgent.asmx/getQueryData", New Dictionary(Of String, String) From {{"strQuery", "UPDATE tbl_Queues SET QueueName = QueueName"}}).Body)
        End Using
    End Sub

    <Fact>
    Public Sub ChartData_QueryOnlyForAnAdministrator_AndNoInsert()
        Dim strQuery = "SELECT QueueID, QueueName FROM tbl_Queues WHERE QueueID = 1"
        Using u As New PagesUser(2)
            ' For user 2 the same SELECT must return no QueueID element. The test does not check
            ' what form the refusal takes.
            Assert.DoesNotContain("<QueueID>", u.Session.Send("tmp_vdiWebAgent.asmx/getQueryData", New Dictionary(Of String, String) From {{"strQuery", strQuery}}).Body)
        End Using
        Using u As New PagesUser
            ' The INSERT names a table that does not exist, so a "not allowed" reply cannot come
            ' from the insert running and failing.
            Assert.Contains("not allowed", u.Session.Send("tmp_vdiWebAgent.asmx/getQueryData", New Dictionary(Of String, String) From {{"strQuery", "INSERT INTO tbl_NoSuchTable (Name) VALUES ('x')"}}).Body)
        End Using
    End Sub

    <Fact>
    Public Sub ChartData_DashboardFileOfOneQueue_Charted()
        ' Random.Next excludes its upper bound, so the id lies between 800000000 and 899999999. It
        ' is used as both CallID and QueueID, which leaves this call alone in its queue.
        Dim intID = New Random().Next(800000000, 900000000)
        ' The insert sets no assignee, and the one chart entry below is labelled Unassigned with
        ' value 1.
        BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, SiteID, QueueID, CallStatusID, PriorityID, Subject, DueDate, DateEntered) VALUES (@p0, 1, @p0, 1, 2, 'Charted call', GETDATE(), GETDATE())", intID)
        Try
            Using u As New PagesUser
                ' the dashboard's call load for a queue with one open call: one chart entry
                Dim r = u.Session.Send("tmp_vdiWebAgent.asmx/getSRSData", New Dictionary(Of String, String) From {{"DataFile", "belroLorCallData.xml"}, {"intQueueID", intID.ToString}})
                ' The body is passed as the failure message so that a server error page can be
                ' seen.
                Assert.True(r.Status = 200, r.Body)
                Assert.Matches("<entry>\s*<data label=""Unassigned"" value=""1""\s*/>\s*</entry>", r.Body)
            End Using
        Finally
            ' The call is deleted by its id whatever the assertions did.
            BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intID)
        End Try
    End Sub

    <Fact>
    Public Sub Replication_AnotherSitesAuditEntry_Stored()
        ' An 8-hex-digit GUID prefix makes the description unique, and both the lookup and the
        ' cleanup key on it.
        Dim strText = "Replicated " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Try
            Using u As New PagesUser
                ' All sixteen Set_AuditLog parameters are sent as form fields. strPerformedOn
                ' holds text that is not a date, and the notes contain an apostrophe.
                Dim r = u.Session.Send("Replication_Service.asmx/Set_AuditLog", New Dictionary(Of String, String) From {
                    {"intActionCount", "9001"}, {"intCallID", "1"}, {"intSiteID", "2"}, {"intActionID", "1"}, {"strActionDate", "2026-01-02 09:30:00"},
                    {"strPerformedOn", "not a date"}, {"intTimeWorked", "15"}, {"intUserID", "1"}, {"strDescription", strText}, {"strNotes", "O'Neil rang"},
                    {"strHeaders", ""}, {"strMailTo", ""}, {"strMailCc", ""}, {"strMailBcc", ""}, {"strSubject", "s"}, {"intResUserID", "0"}})
                Assert.Equal(200, r.Status)
                ' The boolean result is serialised as <boolean>true</boolean>.
                Assert.Contains(">true</boolean>", r.Body)
                ' Finding the row by description, site 2 and a NULL PerformedOn checks three
                ' things at once. The entry is stored under the sending site, the invalid date
                ' became NULL, and the apostrophe in the notes survived.
                Assert.Equal("O'Neil rang", CStr(BelroLorFixture.Scalar("SELECT Notes FROM tbl_CallAudit WHERE Description = @p0 AND SiteID = 2 AND PerformedOn IS NULL", strText)))
            End Using
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE Description = @p0", strText)
        End Try
    End Sub

    ' Manage_DBRecords replaces a table's rows with another site's: a data set one column short fails (-99), and the
    ' table keeps the rows it had.
    <Fact>
    Public Sub Replication_CopyFails_TableKeepsItsRows()
        ' A GUID suffix gives each run its own table. Table names cannot be SQL parameters, so the
        ' name is concatenated into the statements.
        Dim strTable = "tbl_ReplTest" & Guid.NewGuid.ToString("N").Substring(0, 8)
        BelroLorFixture.Scalar("CREATE TABLE " & strTable & " (ItemID int NOT NULL PRIMARY KEY, Name nvarchar(50) NULL)")
        Try
            BelroLorFixture.Scalar("INSERT INTO " & strTable & " (ItemID, Name) VALUES (1, 'One'), (2, 'Two')")
            Using u As New PagesUser
                ' The proxy posts SOAP to the service URL and reuses the session's cookies, so the
                ' call runs as the signed-in user.
                Dim p As New ReplicationProxy With {.Url = BelroLorSession.Url("Replication_Service.asmx"), .CookieContainer = u.Session.Cookies}
                Dim ds As New DataSet
                ds.Tables.Add("Items").Columns.Add("ItemID", GetType(Integer))
                ds.Tables(0).Rows.Add(3)
                Assert.Equal(-99, p.Manage_DBRecords(strTable, ds))
                ' Row 2 still reading Two shows that the existing rows were not removed before the
                ' failure.
                Assert.Equal("Two", CStr(BelroLorFixture.Scalar("SELECT Name FROM " & strTable & " WHERE ItemID = 2")))
            End Using
        Finally
            ' The scratch table is dropped even when an assertion fails.
            BelroLorFixture.Scalar("DROP TABLE " & strTable)
        End Try
    End Sub

    ''' <summary>
    ''' The binding name, namespace and SOAP action must match those the service publishes, or the
    ''' request elements will not be recognised.
    ''' </summary>
    <WebServiceBinding(Name:="ReplicationServiceSoap", [Namespace]:="http://alreren.com/webservices/")>
    Public Class ReplicationProxy
        Inherits SoapHttpClientProtocol

        <SoapDocumentMethod("http://alreren.com/webservices/Manage_DBRecords", RequestNamespace:="http://alreren.com/webservices/", ResponseNamespace:="http://alreren.com/webservices/",
            Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function Manage_DBRecords(strTableName As String, objSourceDBTableDataSet As DataSet) As Integer
            ' Invoke returns the response parts as an object array, and element 0 is the Integer
            ' result.
            Return CInt(Invoke("Manage_DBRecords", New Object() {strTableName, objSourceDBTableDataSet})(0))
        End Function
    End Class

    <Fact>
    Public Sub SharedPages_Answer()
        Using u As New PagesUser
            ' getstyle returns the named stylesheet's text, which is recognised by its opening
            ' comment.
            Dim r = u.Session.Get("getstyle.aspx?cssname=belrolor.css")
            Assert.Equal(200, r.Status)
            Assert.StartsWith("/* belroLor", r.Body)
            ' The unknown id 999999 must produce text starting with Record Invalid.
            Assert.StartsWith("Record Invalid", u.Session.Get("junk3.aspx?id=999999").Body)
            Assert.Contains("function cmdAlpha(n)", u.Session.Get("alphafilter.aspx").Body)
            ' The palette page writes the aid and cval query values into its script as gAlertID
            ' and gColour.
            Assert.Contains("gAlertID = 2, gColour = ""FF0000""", u.Session.Get("colourpalette.aspx?aid=2&cval=FF0000").Body)
        End Using
    End Sub

    <Fact>
    Public Sub SpellingSuggestionsAndDateSums_Served()
        Using u As New PagesUser
            ' words added to the lexicon (the database's, reloaded)
            For Each strWord In {"the", "quick", "brown", "fox"}
                ' addWord must answer 1 for each word before suggestions are requested.
                Assert.Contains(">1</string>", u.Session.Send("SpellCheckService.asmx/addWord", New Dictionary(Of String, String) From {{"word", strWord}}).Body)
            Next
            Dim r = u.Session.Send("SpellCheckService.asmx/getSpellingSuggestions", New Dictionary(Of String, String) From {{"s", "the quick brwn fox"}})
            Assert.Equal(200, r.Status)
            ' Only the unknown word brwn gets a word element, and brown must be among its offers.
            ' A known word such as quick gets no element.
            Assert.Contains("<word id=""brwn"">", r.Body)
            Assert.Contains("<offer id=""brown"">", r.Body)
            Assert.DoesNotContain("<word id=""quick"">", r.Body)
            ' a figure in the text: no suggestions
            Assert.DoesNotContain("<word", u.Session.Send("SpellCheckService.asmx/getSpellingSuggestions", New Dictionary(Of String, String) From {{"s", "brwn 42"}}).Body)
            ' With intRegionID -1 and intMode 1, adding 90 to 10:00:00 must give 11:30:00, so mode
            ' 1 counts minutes here.
            r = u.Session.Send("datetools.asmx/WSDateAdd", New Dictionary(Of String, String) From {{"strSourceDate", "2026-03-01 10:00:00"}, {"intRegionID", "-1"}, {"intDiff", "90"}, {"intMode", "1"}})
            Assert.Equal(200, r.Status)
            Assert.Contains("<DateAdd>2026-03-01 11:30:00</DateAdd>", r.Body)
        End Using
    End Sub
End Class
