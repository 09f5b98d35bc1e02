' Paged lists: 009's contacts list (ContactsPagingController.GetRecordsByPage, as the list's scripts post to it)
' answers one page of contacts as ixvadorPagingData: the header's counts and, per contact, its CustomColumns
' (display values and column widths) in the columns of the user's own view.
Imports System.Web
Imports System.Web.Http.Results
Imports System.Web.Hosting
Imports BelroLor
Imports BelroLor.Controllers

''' <summary>
''' The class is in the ContentDatabase collection, so xUnit builds that fixture, and with it the
''' database, before the constructor below writes rows into it.
''' </summary>
<Collection("ContentDatabase")>
Public Class PagingTests

    ''' <summary>A form post to the list's action, as the page's script sends it.</summary>
    Private Class FormPost
        Inherits HttpWorkerRequest

        ''' <summary>
        ''' The form is held as UTF-8 bytes, and the Content-Length header reports their byte count,
        ''' not the character count.
        ''' </summary>
        Private ReadOnly _arrBody As Byte()

        Public Sub New(strForm As String)
            _arrBody = Text.Encoding.UTF8.GetBytes(strForm)
        End Sub

        ''' <summary>
        ''' Every path member answers the list action's URL, so the request reports the same path
        ''' whichever member ASP.NET reads.
        ''' </summary>
        Public Overrides Function GetUriPath() As String
            Return "/api/ContactsPaging/GetRecordsByPage"
        End Function
        Public Overrides Function GetFilePath() As String
            Return GetUriPath()
        End Function
        Public Overrides Function GetAppPath() As String
            Return "/"
        End Function
        Public Overrides Function GetAppPathTranslated() As String
            Return AppDomain.CurrentDomain.BaseDirectory
        End Function
        Public Overrides Function GetFilePathTranslated() As String
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GetRecordsByPage")
        End Function
        ''' <summary>
        ''' Leading "/" and "~" are stripped because Path.Combine returns a rooted second argument
        ''' unchanged; for example, "~/App_Data/x" becomes the output folder joined with
        ''' "App_Data/x".
        ''' </summary>
        Public Overrides Function MapPath(virtualPath As String) As String
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, virtualPath.TrimStart("/"c, "~"c))
        End Function
        Public Overrides Function GetQueryString() As String
            Return ""
        End Function
        Public Overrides Function GetRawUrl() As String
            Return GetUriPath()
        End Function
        Public Overrides Function GetHttpVerbName() As String
            Return "POST"
        End Function
        Public Overrides Function GetHttpVersion() As String
            Return "HTTP/1.1"
        End Function
        Public Overrides Function GetRemoteAddress() As String
            Return "127.0.0.1"
        End Function
        Public Overrides Function GetRemotePort() As Integer
            Return 40000
        End Function
        Public Overrides Function GetLocalAddress() As String
            Return "127.0.0.1"
        End Function
        Public Overrides Function GetLocalPort() As Integer
            Return 80
        End Function
        ''' <summary>
        ''' Only the content type and the length are given; the form-urlencoded type is what lets
        ''' Request.Form parse the body, e.g. "PageNum=1" alone gives length 9.
        ''' </summary>
        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            If index = HeaderContentType Then Return "application/x-www-form-urlencoded"
            If index = HeaderContentLength Then Return _arrBody.Length.ToString
            Return Nothing
        End Function
        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return _arrBody
        End Function
        ''' <summary>
        ''' True tells ASP.NET that the preloaded bytes are the whole body, so it does not try to
        ''' read more of it from a connection.
        ''' </summary>
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Response output is dropped: the tests read the object the controller returns, not the
        ''' HTTP response.
        ''' </summary>
        Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
        End Sub
        Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
        End Sub
        Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
        End Sub
        Public Overrides Sub SendResponseFromMemory(data() As Byte, length As Integer)
        End Sub
        Public Overrides Sub SendResponseFromFile(filename As String, offset As Long, length As Long)
        End Sub
        Public Overrides Sub SendResponseFromFile(handle As IntPtr, offset As Long, length As Long)
        End Sub
        Public Overrides Sub FlushResponse(finalFlush As Boolean)
        End Sub
        Public Overrides Sub EndOfRequest()
        End Sub
    End Class

    Private Const UserID As Integer = 4101
    ''' <summary>
    ''' The plain token that is posted; the users table stores it in the form SimpleEncryptDecrypt
    ''' gives it, so the two must match for the user to be found.
    ''' </summary>
    Private Const Token As String = "list-token-4101"
    ''' <summary>
    ''' xUnit creates a new PagingTests for each test, so this lock and flag keep the setup to one
    ''' run per process, and _strSurname is shared so every test sees the same five contacts.
    ''' </summary>
    Private Shared ReadOnly _objLock As New Object
    Private Shared _blnPrepared As Boolean
    Private Shared _strSurname As String

    ''' <summary>
    ''' Once: the CRM database is the tests' own, custom views are on with two contacts a page; a
    ''' logged-on user whose view shows the full name and the e-mail address; five contacts.
    ''' </summary>
    Public Sub New()
        SyncLock _objLock
            If _blnPrepared Then Exit Sub
            ' the test run stands for the web application (its folder the tests' output folder)
            AppDomain.CurrentDomain.SetData(".appVPath", "/")
            AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
            ' Value1 to Value4 hold the server, database, user and password of the CRMDSN setting;
            ' GlobalSettingsTests shows a connection string built from these four values.
            ContentDatabase.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'127.0.0.1', Value2 = @p0, Value3 = N'sa', Value4 = N'StandIn#1433' WHERE Name = N'CRMDSN'", ContentDatabase.Name)
            ContentDatabase.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'1' WHERE Name = N'EnableCustomViews'")
            ContentDatabase.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'2' WHERE Name = N'CRMPageSize'")
            Dim oSettings As New GlobalSettings With {.ConnectionString = ContentDatabase.ConnectionString}
            ' Loading after the updates matters: GlobalSettingsTests shows that a new
            ' GlobalSettings sees what the last load read, so the controller's settings see custom
            ' views on and two contacts a page.
            oSettings.LoadGlobalSettings()

            ' The view has three columns but Phone is not visible, so only Name (width 200) and
            ' E-mail (width 150) follow the fixed columns in each row.
            Dim strView As String = "<Customisation><MyContactColumns><View><Columns defaultsort=""1"">" &
                "<Column width=""200"" prefix="""" datafield=""FullName"" sortid=""1"" usesystemlabel=""False"" visible=""True"">Name</Column>" &
                "<Column width=""90"" prefix="""" datafield=""Telephone1"" sortid=""4"" usesystemlabel=""False"" visible=""False"">Phone</Column>" &
                "<Column width=""150"" prefix="""" datafield=""EmailAddress1"" sortid=""5"" usesystemlabel=""False"" visible=""True"">E-mail</Column>" &
                "</Columns></View></MyContactColumns></Customisation>"
            ContentDatabase.Scalar("INSERT INTO tbl_Users (UserID, FirstName, LastName, LogonStatus, Archived, AuthenticationToken, Customisation) VALUES (@p0, N'List', N'User', 1, 0, @p1, @p2)",
                UserID, New utils1().SimpleEncryptDecrypt(Token, 18, 0), strView)

            ' Surnames are "Zp", six hex characters and the number 1 to 5; they start with Z for
            ' the alpha filter, and the trailing digit makes their surname order the same as their
            ' numbers.
            _strSurname = "Zp" & Guid.NewGuid.ToString("N").Substring(0, 6)
            For i As Integer = 1 To 5
                Dim gContact As Guid = Guid.NewGuid
                ContentDatabase.Scalar("INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, ToBeDeleted) VALUES (@p0, @p1, @p2, 0)", gContact, "First" & i.ToString, _strSurname & i.ToString)
                ContentDatabase.Scalar("INSERT INTO tbl_VCRMAddresses (ParentID, AddressNumber, EmailAddress1, Telephone1) VALUES (@p0, 1, @p1, N'555')", gContact, "c" & i.ToString & "@example.org")
                ContentDatabase.Scalar("INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationNumber, IsPrimaryOrganization) VALUES (@p0, 1, 1)", gContact)
            Next
            ' The flag is set only after every insert has succeeded, so a failed setup is
            ' attempted again by the next test's constructor.
            _blnPrepared = True
        End SyncLock
    End Sub

    ''' <summary>Posts the list's form (page intPage, surnames beginning with strAlpha) and returns the answer.</summary>
    Private Function PostList(intPage As Integer, strAlpha As String, Optional strToken As String = Token) As ixvadorPagingData
        ' Only the page, the sort and the alpha filter carry values; the other filters are posted
        ' empty, and ShowArchive is False.
        Dim strForm As String = "PageNum=" & intPage.ToString & "&OrderByID=1&AlphaFilter=" & Uri.EscapeDataString(strAlpha) &
            "&Keywords=&SearchWithin=&DateField=&StartDate=&EndDate=&PrimaryCategory=&SecondaryCategory=&ShowArchive=False"
        ' The controller reads the posted form through HttpContext.Current; the Finally clears it
        ' even when the cast below throws, so no test sees another test's request.
        HttpContext.Current = New HttpContext(New FormPost(strForm))
        Try
            Dim oController As New ContactsPagingController
            ' The cast throws InvalidCastException when the action answers with any other result
            ' type, which fails the test.
            Return CType(oController.GetRecordsByPage(strToken), OkNegotiatedContentResult(Of ixvadorPagingData)).Content
        Finally
            HttpContext.Current = Nothing
        End Try
    End Function

    <Fact>
    Public Sub ContactsList_AnswersOnePageAsIxvadorPagingData()
        Dim objPage = PostList(1, "Z")

        Assert.True(objPage.ixvadorPagingHeader.SystemMessage = "", objPage.ixvadorPagingHeader.SystemMessage)
        ' Only a lower bound, as other contacts in the database may also have surnames starting
        ' with Z.
        Assert.True(objPage.ixvadorPagingHeader.TotalRecords >= 5)
        Assert.Equal(2, objPage.ixvadorPagingHeader.PageSize)
        Assert.Equal(1, objPage.ixvadorPagingHeader.PageNumber)
        ' Pages are the total divided by the page size of 2, rounded up; for example, 5 contacts
        ' give 3 pages.
        Assert.Equal(CInt(Math.Ceiling(objPage.ixvadorPagingHeader.TotalRecords / 2.0)), objPage.ixvadorPagingHeader.TotalPages)
        Assert.Equal(2, objPage.ixvadorData.Count)

        ' seven fixed columns (ID, organisation, archived, lock, unread, notes, search name), then the view's visible ones
        Dim objRow As ixvadorPagingData.CustomColumns = objPage.ixvadorData(0)
        Assert.Equal(objRow.DisplayValues.Count, objRow.ColumnWidths.Count)
        ' The first seven widths belong to the fixed columns; after them only the visible view
        ' columns remain, 200 and 150, and the hidden Phone column's 90 is absent.
        Assert.Equal({"200", "150"}, objRow.ColumnWidths.Cast(Of Object).Skip(7).Select(Function(o) CStr(o)).ToArray())
    End Sub

    <Fact>
    Public Sub LaterPage_HoldsTheNextContactsInSurnameOrder()
        ' The first page is fetched only for TotalPages; the loop below then walks every page with
        ' the same filter.
        Dim objFirst = PostList(1, _strSurname.Substring(0, 1))
        Dim objAll As New List(Of String)
        For intPage As Integer = 1 To objFirst.ixvadorPagingHeader.TotalPages
            For Each objRow In PostList(intPage, _strSurname.Substring(0, 1)).ixvadorData
                ' Index 7 is the first view column, the full name, e.g. "First3 Zp" followed by
                ' the six characters and 3.
                objAll.Add(CStr(objRow.DisplayValues(7)))
            Next
        Next
        ' Other Z contacts are filtered out; the five must come back in order 1 to 5 across the
        ' pages, with none skipped or repeated.
        Dim objMine = objAll.Where(Function(s) s.Contains(_strSurname)).ToList()
        Assert.Equal(Enumerable.Range(1, 5).Select(Function(i) "First" & i.ToString & " " & _strSurname & i.ToString).ToList(), objMine)
        ' Expects contact 3 on page 2, that is, contacts 1 and 2 filling page 1 of two rows.
        Assert.Contains("c3@example.org", PostList(2, _strSurname.Substring(0, 1)).ixvadorData.SelectMany(Function(r) r.DisplayValues.Cast(Of Object)).Select(Function(o) CStr(o)))
    End Sub

    <Fact>
    Public Sub KeywordSearch_SurnameWithAnApostrophe_FindsTheContact()
        Dim strSurname As String = "O'Zk" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim gContact As Guid = Guid.NewGuid
        ContentDatabase.Scalar("INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, ToBeDeleted) VALUES (@p0, N'Ann', @p1, 0)", gContact, strSurname)
        ContentDatabase.Scalar("INSERT INTO tbl_VCRMAddresses (ParentID, AddressNumber, EmailAddress1, Telephone1) VALUES (@p0, 1, N'ann@example.org', N'555')", gContact)
        ContentDatabase.Scalar("INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationNumber, IsPrimaryOrganization) VALUES (@p0, 1, 1)", gContact)
        ' all of the words, within the name fields (SearchWithinID 1)
        HttpContext.Current = New HttpContext(New FormPost("PageNum=1&OrderByID=1&AlphaFilter=All&Keywords=" & Uri.EscapeDataString(strSurname) &
            "&SearchWithin=0%7C1&DateField=&StartDate=&EndDate=&PrimaryCategory=&SecondaryCategory=&ShowArchive=False"))
        Try
            Dim objPage = CType(New ContactsPagingController().GetRecordsByPage(Token), OkNegotiatedContentResult(Of ixvadorPagingData)).Content
            ' the count of the contacts found (the search's rows want LastName, which the list's procedure does not return)
            Assert.Equal(1, objPage.ixvadorPagingHeader.TotalRecords)
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub UnknownToken_IsRefusedWithAnEmptyPage()
        ' PostList's cast succeeds here too, so a refused token comes back as an Ok result with a
        ' message and no rows, not as an error status.
        Dim objPage = PostList(1, "Z", "no-such-token")
        Assert.Contains("Permission Denied", objPage.ixvadorPagingHeader.SystemMessage)
        Assert.Empty(objPage.ixvadorData)
    End Sub

End Class
