' Worksheets and forms as 013's scheduler puts them on the calls and tasks it logs: a copy of a sheet template
' (versaSheetDetails.Add_Sheet, called as 013 calls it) with the template's name and content, read and saved
' through the sheet service's methods (ixvadorSheetXMLHelperMethods); the next instance of a form
' (FormDetails.GetNextInstanceID).
<Collection("ContentDatabase")>
Public Class SheetAndFormTests

    ''' <summary>
    ''' RecordTypeID values: the same RecordID under the two types names two different records.
    ''' </summary>
    Private Const CallRecord As Integer = 1
    Private Const TaskRecord As Integer = 2

    Public Sub New()
        ' The helper's connection string is set through the class, so it is shared; it is set
        ' again for each test before any helper call.
        ixvadorSheetXMLHelperMethods.ConnectionString = ContentDatabase.ConnectionString
    End Sub

    Private Function NewTemplate(strName As String, strXML As String) As Integer
        ' ID 0 makes a new template, and the returned string is its new ID;
        ' TemplateSavedAgain_KeepsItsNumber shows that a non-zero ID saves over that template
        ' instead.
        Return CInt(ixvadorSheetXMLHelperMethods.OWCSaveSheetTemplateXML(0, 1, strName, strXML))
    End Function

    ''' <summary>
    ''' As in 013, the template's details are read first, and a template with no row returns False
    ''' before Add_Sheet is called.
    ''' </summary>
    Private Function AddSheetAs013Does(intRecordID As Integer, intRecordTypeID As Integer, intSheetTemplateID As Integer) As Boolean
        Dim oSheetTemplateDetails As New versaSheetTemplateDetails With {.ConnectionString = ContentDatabase.ConnectionString, .SheetTemplateID = intSheetTemplateID}
        If Not oSheetTemplateDetails.GetSheetTemplateDetails() Then Return False
        Dim oSheetDetails As New versaSheetDetails With {.ConnectionString = ContentDatabase.ConnectionString}
        oSheetDetails.Add_Sheet(intRecordID, intRecordTypeID, intSheetTemplateID, 0, 1, 1)
        Return True
    End Function

    <Fact>
    Public Sub SheetOfATemplate_IsCopiedOntoTheCall()
        Dim strXML As String = "<Workbook><Worksheet Name=""Checks""><Row><Cell>Cable tested</Cell></Row></Worksheet></Workbook>"
        Dim intTemplateID = NewTemplate("Site visit checklist", strXML)
        Assert.True(intTemplateID > 0)
        ' A record ID past every RecordID now in tbl_RecordSheets, so the record has no sheet yet;
        ' for example, a highest ID of 40 gives 541.
        Dim intCallID As Integer = ContentDatabase.NextID("tbl_RecordSheets", "RecordID") + 500

        Assert.True(AddSheetAs013Does(intCallID, CallRecord, intTemplateID))

        Dim oSheet As New versaSheetDetails With {.ConnectionString = ContentDatabase.ConnectionString}
        ' The last argument is the instance: 1 is the first copy of this template on this record.
        Assert.True(oSheet.GetSheetDetails(intCallID, CallRecord, intTemplateID, 1))
        Assert.Equal("Site visit checklist", oSheet.SheetName)
        Assert.Equal(strXML, ixvadorSheetXMLHelperMethods.OWCGetSheetXML(intCallID, CallRecord, "", "", intTemplateID, 1))
        ' the same sheet on a task of the same number is another record's
        Assert.False(oSheet.GetSheetDetails(intCallID, TaskRecord, intTemplateID, 1))
    End Sub

    <Fact>
    Public Sub SecondCopy_TakesTheNextInstance_AndKeepsItsOwnContent()
        Dim intTemplateID = NewTemplate("Handover", "<Workbook>blank</Workbook>")
        Dim intTaskID As Integer = ContentDatabase.NextID("tbl_RecordSheets", "RecordID") + 700
        AddSheetAs013Does(intTaskID, TaskRecord, intTemplateID)
        ' The second copy of the same template on the same record becomes instance 2.
        AddSheetAs013Does(intTaskID, TaskRecord, intTemplateID)

        ' Saving instance 2 answers "2", its own instance number, and gives it a new name and
        ' content.
        Assert.Equal("2", ixvadorSheetXMLHelperMethods.OWCSaveSheetXML(1, intTaskID, TaskRecord, "", "", intTemplateID, 2, "Handover (site B)", "<Workbook>filled</Workbook>"))
        ' Instance 1 still holds the template's content, so saving one copy leaves the other copy
        ' unchanged.
        Assert.Equal("<Workbook>blank</Workbook>", ixvadorSheetXMLHelperMethods.OWCGetSheetXML(intTaskID, TaskRecord, "", "", intTemplateID, 1))
        Assert.Equal("<Workbook>filled</Workbook>", ixvadorSheetXMLHelperMethods.OWCGetSheetXML(intTaskID, TaskRecord, "", "", intTemplateID, 2))
        Dim oSheet As New versaSheetDetails With {.ConnectionString = ContentDatabase.ConnectionString}
        oSheet.GetSheetDetails(intTaskID, TaskRecord, intTemplateID, 2)
        Assert.Equal("Handover (site B)", oSheet.SheetName)

        ' Removing instance 1 leaves instance 2 in place; the numbers of the copies are not
        ' changed.
        oSheet.Remove_Sheet(intTaskID, TaskRecord, 1, intTemplateID, 0)
        Assert.False(oSheet.GetSheetDetails(intTaskID, TaskRecord, intTemplateID, 1))
        Assert.True(oSheet.GetSheetDetails(intTaskID, TaskRecord, intTemplateID, 2))
    End Sub

    <Fact>
    Public Sub SavingASheetThatIsNotThere_AnswersZero()
        ' No sheet exists for record 999999, so the save answers "0" instead of throwing.
        Assert.Equal("0", ixvadorSheetXMLHelperMethods.OWCSaveSheetXML(1, 999999, CallRecord, "", "", 999999, 1, "x", "<x/>"))
    End Sub

    <Fact>
    Public Sub TemplateOfNoRow_IsNotAdded()
        Assert.False(AddSheetAs013Does(123, CallRecord, 999999))
    End Sub

    <Fact>
    Public Sub TemplateSavedAgain_KeepsItsNumber()
        Dim intTemplateID = NewTemplate("Audit", "<Workbook>v1</Workbook>")
        ' Saving with an existing ID answers that same ID and replaces both the name and the
        ' content.
        Assert.Equal(intTemplateID.ToString, ixvadorSheetXMLHelperMethods.OWCSaveSheetTemplateXML(intTemplateID, 1, "Audit 2", "<Workbook>v2</Workbook>"))
        Assert.Equal("<Workbook>v2</Workbook>", ixvadorSheetXMLHelperMethods.OWCGetSheetTemplateXML(intTemplateID))
        Dim oTemplate As New versaSheetTemplateDetails With {.ConnectionString = ContentDatabase.ConnectionString, .SheetTemplateID = intTemplateID}
        oTemplate.GetSheetTemplateDetails()
        Assert.Equal("Audit 2", oTemplate.SheetTemplateName)
    End Sub

    <Fact>
    Public Sub Form_NextInstance_FollowsTheHighestSoFar()
        ' One past the highest FormID in use, so the form has no instances and its next instance
        ' is 1.
        Dim intFormID As Integer = ContentDatabase.NextID("tbl_RecordForms", "FormID")
        Dim oFormDetails As New FormDetails With {.ConnectionString = ContentDatabase.ConnectionString}
        Assert.Equal(1, oFormDetails.GetNextInstanceID(intFormID))

        ' as 013 records the form on the call it logs
        ContentDatabase.Scalar("INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) VALUES (10, 1, @p0, @p1)", intFormID, oFormDetails.GetNextInstanceID(intFormID))
        ContentDatabase.Scalar("INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) VALUES (11, 1, @p0, @p1)", intFormID, oFormDetails.GetNextInstanceID(intFormID))
        Assert.Equal(3, oFormDetails.GetNextInstanceID(intFormID))
        ' another form's instances do not count
        Assert.Equal(1, oFormDetails.GetNextInstanceID(intFormID + 1))
    End Sub

End Class
