' Builds a contact search page whose checkbox labels and default ticks come from an XML settings
' file, and whose search column names depend on the CRM module number held in global settings.
' Page_Load clears the nine tick flags, fills column names for module 1 to 4, and on the first
' request only calls Get_Settings to fill the labels and flags. It then copies these into nine
' checkbox and label pairs, hiding any box whose label is empty. Finally it stores the mode, rec,
' reqemail and module values in hidden fields.
Imports System.Xml
Imports AlreRen.belroLor.Library

Public Class CRM_Search
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Read from global settings on each load. Values 1 and 2 also make the Add button visible.
    ''' </summary>
    Private intCRMModule As Integer = 0
    ''' <summary>
    ''' Bounds are 0 to 12 by 0 to 2. Column 1 holds a row's label from the settings file and column
    ''' 2 its column name, while row 0 and column 0 stay unused here.
    ''' </summary>
    Private strSearchAreas(12, 2) As String
    ''' <summary>
    ''' Only indices 1 to 9 are used, one per checkbox.
    ''' </summary>
    Private blnSearchAreaStatus(9) As Boolean
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ar As Integer = 0
        Dim ailoop As Integer = 0
        Dim intMode As Integer = 0
        Dim intRec As Integer = 0
        Dim intDashboard As Integer = 0
        Dim strEmailLookup As String = String.Empty

        intCRMModule = oGlobalSettings.CRMModule

        'INITIALIZE SEARCH AREAS AS NOT BEING ACTIVE

        For ar = 1 To 9
            blnSearchAreaStatus(ar) = False
        Next


        ' Hidden by default and shown again only for modules 1 and 2.
        btnAdd.Visible = False

        ' For example, dboard=1 hides the Close button, while dboard=2, a missing value or text
        ' keeps it. CInt rounds fractions, so dboard=0.7 becomes 1 and also hides it.
        If (IsNumeric(Request.QueryString("dboard"))) Then
            intDashboard = CInt(Request.QueryString("dboard"))

            If (intDashboard = 1) Then
                btnClose.Visible = False

            End If
        Else
            intDashboard = 0

        End If

        'LOAD SEARCH AREA VARIABLES

        If (intCRMModule = 1) Then

            strSearchAreas(1, 2) = "tbl_Contacts.Company"
            strSearchAreas(2, 2) = "tbl_Contacts.FirstName"
            strSearchAreas(3, 2) = "tbl_Contacts.Surname"
            strSearchAreas(4, 2) = "tbl_Contacts.KnownAs"
            strSearchAreas(5, 2) = "tbl_Contacts.JobTitle"
            strSearchAreas(6, 2) = "tbl_Contacts.BDepartment"
            strSearchAreas(7, 2) = "tbl_Contacts.BPhone"
            strSearchAreas(8, 2) = "tbl_Contacts.BEmail"
            strSearchAreas(9, 2) = "tbl_Contacts.CID"
            btnAdd.Visible = True


        End If

        ' Each module branch fills only column 2, which holds the column names. The labels in
        ' column 1 come from the settings file alone.
        If (intCRMModule = 2) Then

            strSearchAreas(1, 2) = "vew_CompanyAndContactDetails.CompanyName"
            strSearchAreas(2, 2) = "vew_CompanyAndContactDetails.FirstName"
            strSearchAreas(3, 2) = "vew_CompanyAndContactDetails.Surname"
            strSearchAreas(4, 2) = "vew_CompanyAndContactDetails.Position"
            strSearchAreas(5, 2) = "vew_CompanyAndContactDetails.Division"
            strSearchAreas(6, 2) = "vew_CompanyAndContactDetails.Department"
            strSearchAreas(7, 2) = "vew_CompanyAndContactDetails.Phone"
            strSearchAreas(8, 2) = "vew_CompanyAndContactDetails.Fax"
            strSearchAreas(9, 2) = "vew_CompanyAndContactDetails.Email"
            btnAdd.Visible = True

        End If

        ' Module 3 has no company column and clears rows 8 to 10. Modules 3 and 4 leave Add
        ' hidden, and any other module value leaves every column name empty.
        If (intCRMModule = 3) Then

            strSearchAreas(1, 2) = "Contact.FirstName"
            strSearchAreas(2, 2) = "Contact.Surname"
            strSearchAreas(3, 2) = "Contact.KnownAs"
            strSearchAreas(4, 2) = "Contact.Title"
            strSearchAreas(5, 2) = "Contact.Division"
            strSearchAreas(6, 2) = "Contact.Department"
            strSearchAreas(7, 2) = "Contact.Phone"
            strSearchAreas(8, 2) = ""
            strSearchAreas(9, 2) = ""
            strSearchAreas(10, 2) = ""

        End If

        If (intCRMModule = 4) Then

            strSearchAreas(1, 2) = "vew_AlreRenMSCRMContactDetails.CompanyName"
            strSearchAreas(2, 2) = "vew_AlreRenMSCRMContactDetails.FirstName"
            strSearchAreas(3, 2) = "vew_AlreRenMSCRMContactDetails.Surname"
            strSearchAreas(4, 2) = "vew_AlreRenMSCRMContactDetails.Position"
            strSearchAreas(5, 2) = "vew_AlreRenMSCRMContactDetails.Division"
            strSearchAreas(6, 2) = "vew_AlreRenMSCRMContactDetails.Department"
            strSearchAreas(7, 2) = "vew_AlreRenMSCRMContactDetails.Phone"
            strSearchAreas(8, 2) = "vew_AlreRenMSCRMContactDetails.Fax"
            strSearchAreas(9, 2) = "vew_AlreRenMSCRMContactDetails.Email"

        End If

        ' Postbacks skip this block, so the settings file is read and the controls are set only on
        ' the first request.
        If (Not Page.IsPostBack) Then

            Get_Settings()

            'CONFIGURE CHECK BOXES SELECTION STATE

            cboxArea1.Checked = blnSearchAreaStatus(1)
            cboxArea2.Checked = blnSearchAreaStatus(2)
            cboxArea3.Checked = blnSearchAreaStatus(3)
            cboxArea4.Checked = blnSearchAreaStatus(4)
            cboxArea5.Checked = blnSearchAreaStatus(5)
            cboxArea6.Checked = blnSearchAreaStatus(6)
            cboxArea7.Checked = blnSearchAreaStatus(7)
            cboxArea8.Checked = blnSearchAreaStatus(8)
            cboxArea9.Checked = blnSearchAreaStatus(9)


            'CONFIGURE CHECK BOX LABELS

            If (strSearchAreas(1, 1) <> "") Then
                lblArea1.Text = strSearchAreas(1, 1)
            Else
                lblArea1.Text = ""
                cboxArea1.Visible = False
            End If

            If (strSearchAreas(2, 1) <> "") Then
                lblArea2.Text = strSearchAreas(2, 1)
            Else
                lblArea2.Text = ""
                cboxArea2.Visible = False
            End If

            If (strSearchAreas(3, 1) <> "") Then
                lblArea3.Text = strSearchAreas(3, 1)
            Else
                lblArea3.Text = ""
                cboxArea3.Visible = False
            End If

            If (strSearchAreas(4, 1) <> "") Then
                lblArea4.Text = strSearchAreas(4, 1)
            Else
                lblArea4.Text = ""
                cboxArea4.Visible = False
            End If

            If (strSearchAreas(5, 1) <> "") Then
                lblArea5.Text = strSearchAreas(5, 1)
            Else
                lblArea5.Text = ""
                cboxArea5.Visible = False
            End If

            If (strSearchAreas(6, 1) <> "") Then
                lblArea6.Text = strSearchAreas(6, 1)
            Else
                lblArea6.Text = ""
                cboxArea6.Visible = False
            End If

            If (strSearchAreas(7, 1) <> "") Then
                lblArea7.Text = strSearchAreas(7, 1)
            Else
                lblArea7.Text = ""
                cboxArea7.Visible = False
            End If

            If (strSearchAreas(8, 1) <> "") Then
                lblArea8.Text = strSearchAreas(8, 1)
            Else
                lblArea8.Text = ""
                cboxArea8.Visible = False
            End If

            If (strSearchAreas(9, 1) <> "") Then
                lblArea9.Text = strSearchAreas(9, 1)
            Else
                lblArea9.Text = ""
                cboxArea9.Visible = False
            End If


            ' Like rec below, a missing or non-numeric mode falls back to 0 before it is stored in
            ' its hidden field.
            If (IsNumeric(Request.QueryString("mode"))) Then
                intMode = CInt(Request.QueryString("mode"))
            Else
                intMode = 0
            End If

            ' Trim returns an empty string when reqemail is absent, so the hidden field is never
            ' left unset.
            strEmailLookup = Trim(Request.QueryString("reqemail"))

            hdnEmailLookup.Value = strEmailLookup
            'LOAD RECORD KEY

            If (IsNumeric(Request.QueryString("rec"))) Then
                intRec = CInt(Request.QueryString("rec"))
            Else
                intRec = 0
            End If

            txtMode.Value = intMode.ToString
            txtRec.Value = intRec.ToString
            hdnCRMModule.Value = intCRMModule.ToString


            ' Runs last, after every control and hidden field above holds its value for this
            ' request.
            Page.DataBind()


        End If

    End Sub

    ''' <summary>
    ''' A missing or malformed file ends in the Catch, which traces the error. All labels then stay empty, so
    ''' Page_Load hides every checkbox and leaves it unchecked.
    ''' </summary>
    Function Get_Settings()

        Dim nodeList As XmlNodeList
        Dim elem As XmlNode
        Dim xmlDoc As XmlDocument
        Dim intcb As Integer
        Dim strcb As String
        Dim strstatus As String
        Dim inti As Integer = 0
        Dim strPath As String
        Dim strFp As String

        Try

            'LOAD XML COLLECTION
            xmlDoc = New XmlDocument()
            ' With no resolver, the loader does not fetch external resources such as DTDs or
            ' entities that the file refers to.
            xmlDoc.XmlResolver = Nothing
            strPath = Request.PhysicalApplicationPath
            ' The file is read under the application root at modules/CRM_Contacts/settings.xml.
            strFp = strPath + "modules/CRM_Contacts/settings.xml"
            xmlDoc.Load(strFp)
            ' The search matches CheckBoxes elements at any depth, and all their children share
            ' one row counter.
            nodeList = xmlDoc.GetElementsByTagName("CheckBoxes")

            'COLLECT DATA
            For Each elem In nodeList
                Dim innerList As XmlNodeList = elem.ChildNodes
                Dim innerNode As XmlNode
                For Each innerNode In innerList
                    ' The label row follows the child's position across all CheckBoxes elements,
                    ' while the checked state follows its id attribute. For example, the third
                    ' child with id="5" labels row 3 but checks box 5. A row above 12 throws out
                    ' of range, and the Catch then drops every later entry.
                    ' A comment or text node has no attributes and takes no row.
                    If innerNode.Attributes Is Nothing Then Continue For
                    ' inti is never reset, so the rows run on from one CheckBoxes element to the
                    ' next.
                    inti = inti + 1
                    strcb = ""
                    If 0 = String.Compare((innerNode.Name), "CheckBox") Then
                        ' Only an element named exactly CheckBox, which the case-sensitive compare
                        ' requires, can tick a box. Its text must equal TRUE in any case: "true"
                        ' ticks the box, but " true " with spaces does not.
                        strstatus = innerNode.InnerText
                    Else
                        strstatus = ""
                    End If
                    Dim nnList As XmlAttributeCollection = innerNode.Attributes
                    Dim nn As XmlAttribute
                    ' intcb is not reset for each child, so until this child's id attribute is
                    ' read, the range test below uses the previous child's id. A non-numeric id
                    ' sets it to 0.
                    For Each nn In nnList
                        If 0 = String.Compare((nn.Name), "id") Then

                            If (IsNumeric(nn.InnerXml.ToString)) Then
                                intcb = CInt((nn.InnerXml.ToString))
                            Else
                                intcb = 0
                            End If

                        End If
                        If 0 = String.Compare((nn.Name), "label") Then strcb = nn.InnerXml.ToString()

                        ' Only ids 1 to 9 match a tick flag. A child with id="12" therefore writes
                        ' no label to its row, and that row's checkbox stays hidden.
                        If (intcb > 0 And intcb < 10) Then
                            If (UCase(strstatus) = "TRUE") Then
                                Me.blnSearchAreaStatus(intcb) = True
                            End If
                            ' The row is rewritten on every attribute pass, so the last pass wins.
                            ' For <CheckBox id="2" label="Name">true</CheckBox>, the id pass
                            ' writes an empty label to the row, then the label pass writes "Name",
                            ' and box 2 is ticked.
                            Me.strSearchAreas(inti, 1) = strcb

                        End If

                    Next

                Next

            Next

        Catch ex As Exception
            ' Labels and flags set before the failure are kept, so a file that breaks partway
            ' still shows its earlier rows.
            System.Diagnostics.Trace.TraceError("CRM_Search settings could not be read: " & ex.ToString())
        End Try

    End Function

End Class
