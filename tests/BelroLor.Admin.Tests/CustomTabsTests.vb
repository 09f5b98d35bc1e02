' Custom fields: a custom tab of CRM accounts with its fields (manage-custom-tab.aspx), as the page's
' script posts it.
Imports System.Text.RegularExpressions

''' <summary>
''' Shares the "belrolor" fixture and collection with the other admin test classes.
''' </summary>
<Collection("belrolor")>
Public Class CustomTabsTests
    Implements IDisposable
    ''' <summary>
    ''' A per-test prefix, "t" plus ten GUID hex digits, used as the tab's name so Dispose can find
    ''' exactly this tab.
    ''' </summary>
    Private ReadOnly _strName As String = "t" & Guid.NewGuid.ToString("N").Substring(0, 10)

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Fields are found through their control's ControlID by a subquery on TabName, so they
        ' must be deleted while the control row still exists. With the controls deleted first,
        ' this query would no longer reach the fields.
        BelroLorFixture.Scalar("DELETE FROM tbl_CustomControlFields WHERE ControlID IN (SELECT ControlID FROM tbl_CustomControls WHERE TabName = @p0)", _strName)
        BelroLorFixture.Scalar("DELETE FROM tbl_CustomControls WHERE TabName = @p0", _strName)
    End Sub

    <Fact>
    Public Sub CustomTab_SavedWithItsFieldThenRemoved()
        Dim s = SignedIn()
        Dim r = Open(s, "manage-custom-tab.aspx")
        ' The tab type list must offer value 1, the type posted below as lstTabType.
        Assert.Contains("<option value=""1"">velveRex ", r.Body)
        ' One field serialised as the page's script does: JSON with FieldID -1, ControlID and
        ' TabID 0, name LicenceNo, label "Licence no." and MaxChars 20. The asserts below read
        ' those values back from the saved rows.
        Dim strField = "{""ControlID"":0,""CssStyle"":"""",""DataChoices"":"""",""DataMember"":"""",""DataSource"":"""",""DataType"":0,""DataValue"":""""," &
            """FieldID"":-1,""FieldType"":1,""Label"":""Licence no."",""MaxChars"":20,""MinChars"":0,""Name"":""LicenceNo"",""SeqNo"":1,""TabID"":0,""TypeID"":0}"
        ' Posts the save: lstTabID -1, hdnSaveMe "1", hdnMaxNumControls "1", and the one field in
        ' hdnData_001, whose suffix has three digits.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
            {"lstTabType", "1"}, {"lstTabID", "-1"}, {"txtTabLabel", _strName}, {"txtTabTitle", "Licences"}, {"lstColumns", "2"},
            {"chkTabStatus", "on"}, {"hdnSaveMe", "1"}, {"hdnMaxNumControls", "1"}, {"hdnData_001", strField}}))
        ' The label posted in txtTabLabel becomes TabName; the title and column count are checked
        ' as TabBodyName and TabBodyNumCols.
        Dim intControlID = Int("SELECT ControlID FROM tbl_CustomControls WHERE TabName = @p0", _strName)
        Assert.Equal("Licences", Str("SELECT TabBodyName FROM tbl_CustomControls WHERE ControlID = @p0", intControlID))
        Assert.Equal(2, Int("SELECT TabBodyNumCols FROM tbl_CustomControls WHERE ControlID = @p0", intControlID))
        Assert.Equal("Licence no.", Str("SELECT FieldLabel FROM tbl_CustomControlFields WHERE ControlID = @p0 AND FieldName = @p1", intControlID, "LicenceNo"))
        Assert.Equal(20, Int("SELECT FieldMaxCharacters FROM tbl_CustomControlFields WHERE ControlID = @p0", intControlID))
        ' the page comes back with the tab open and its field among its JSON
        Assert.Contains("""Name"":""LicenceNo""", r.Body)
        ' The reply's hidden hdnControlID must hold the ID of the saved control.
        Assert.Equal(intControlID.ToString, Field(r, "hdnControlID"))

        ' removed from the listing
        Dim intTabID = Int("SELECT TabID FROM tbl_CustomControls WHERE ControlID = @p0", intControlID)
        ' hdnDeleteMe is four comma-separated values: the second is the ControlID and the fourth
        ' the TabID. Example: "0,57,1,3" for control 57 on tab 3. Removing the tab must remove its
        ' fields as well.
        Ok(Submit(s, Open(s, "manage-custom-tab.aspx"), New Dictionary(Of String, String) From {{"hdnDeleteMe", "0," & intControlID.ToString & ",1," & intTabID.ToString}}))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_CustomControls WHERE ControlID = @p0", intControlID))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_CustomControlFields WHERE ControlID = @p0", intControlID))
    End Sub
    <Fact>
    Public Sub FieldChoices_FromALookupList()
        ' The name serves as both table name and display name, with PriorityID and PriorityDesc as
        ' the ID and text columns. The page offers lookup lists by table name, so this needs no
        ' real table of that name.
        BelroLorFixture.Scalar("INSERT INTO tbl_SystemTables (TableName, TableID, FieldName, DisplayName, Length, IsIdentity, CanAdd, CanDelete, Status) " &
            "VALUES (@p0, N'PriorityID', N'PriorityDesc', @p0, 255, 1, 1, 1, 1)", _strName)
        ' The Finally drops the registration even on failure; Dispose only removes custom tabs.
        Try
            Dim s = SignedIn()
            Dim r = Open(s, "manage-custom-tab.aspx")
            ' The source list's option value is the table name.
            Assert.Contains("<option value=""" & _strName & """>", r.Body)
            ' the list chosen for the field being edited: its field and ID column, handed to the page's script
            Dim strActive = "{""ControlID"":0,""CssStyle"":"""",""DataChoices"":"""",""DataMember"":"""",""DataSource"":"""",""DataType"":0,""DataValue"":""""," &
                """FieldID"":-1,""FieldType"":3,""Label"":""Priority"",""MaxChars"":0,""MinChars"":0,""Name"":""Pri"",""SeqNo"":1,""TabID"":0,""TypeID"":0}"
            ' Changing lstFSource is a post-back naming lstFSource as the event target, with
            ' hdnActiveJSONData carrying the field being edited.
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
                {"lstFSource", _strName}, {"hdnActiveJSONData", strActive}, {"__EVENTTARGET", "lstFSource"}, {"__EVENTARGUMENT", ""}}))
            ' The field list now offers the table's text column.
            Assert.Contains("<option value=""PriorityDesc"">PriorityDesc</option>", r.Body)
            Assert.Contains("updateData(", r.Body)
            ' The script handed to updateData carries the field's JSON with DataSource set to the
            ' list. Its quotes are backslash-escaped, as inside a JavaScript string.
            Assert.Contains("\""DataSource\"":\""" & _strName & "\""", r.Body)
            ' set back to none while the field is edited: no field or ID column, and the page still answers
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
                {"lstFSource", ""}, {"hdnActiveJSONData", strActive}, {"__EVENTTARGET", "lstFSource"}, {"__EVENTARGUMENT", ""}}))
            ' With no list chosen, DataMember comes back empty.
            Assert.Contains("\""DataMember\"":\""\""", r.Body)
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_SystemTables WHERE TableName = @p0", _strName)
        End Try
    End Sub
End Class
