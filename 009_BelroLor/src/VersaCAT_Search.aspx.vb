' Builds the search form's list of up to nine search-area checkboxes from an XML settings file,
' and carries the request's mode, record and email lookup values into hidden fields. On the first
' request only, Page_Load clears the status flags and calls Get_Settings to fill the shared arrays
' strSearchAreas and blnSearchAreaStatus. It then copies those arrays onto the checkbox and label
' controls. Get_Settings must run before the controls are set, since both arrays start empty on
' every request. On postback none of these controls or fields is reassigned here.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System
Imports System.EventArgs
Imports System.xml
Imports Microsoft.Practices.EnterpriseLibrary.Data

Partial Class versaCAT_Search
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The first dimension is the area number, 1 to 9; column 1 holds that area's checkbox label
    ''' from settings, and an empty label hides the area. Row 0, rows 10 to 12 and the other columns
    ''' are not filled here.
    ''' </summary>
    Dim strSearchAreas(12, 2) As String
    ''' <summary>
    ''' Holds the initial ticked state for areas 1 to 9; index 0 is not used.
    ''' </summary>
    Dim blnSearchAreaStatus(9) As Boolean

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
        
        Dim intRec, intMode, intCount As Integer

        ' Every flag is reset first, so only areas whose settings entry reads TRUE start ticked.
        For intCount = 1 To 9 Step 1
            blnSearchAreaStatus(intCount) = False
        Next


        btnAdd.Visible = False
        btnAdd.Visible = True
        If Not Page.IsPostBack Then
            Get_Settings()
            cboxArea1.Checked = blnSearchAreaStatus(1)
            cboxArea2.Checked = blnSearchAreaStatus(2)
            cboxArea3.Checked = blnSearchAreaStatus(3)
            cboxArea4.Checked = blnSearchAreaStatus(4)
            cboxArea5.Checked = blnSearchAreaStatus(5)
            cboxArea6.Checked = blnSearchAreaStatus(6)
            cboxArea7.Checked = blnSearchAreaStatus(7)
            cboxArea8.Checked = blnSearchAreaStatus(8)
            cboxArea9.Checked = blnSearchAreaStatus(9)

            ' An area with no label shows an empty label and a hidden checkbox, so only configured
            ' areas can be chosen. This happens when the area is missing from settings, its id is
            ' outside 1 to 9, or the load failed.
            If strSearchAreas(1, 1) <> "" Then
                lblArea1.Text = strSearchAreas(1, 1)
            Else
                lblArea1.Text = ""
                cboxArea1.Visible = False
            End If

            If strSearchAreas(2, 1) <> "" Then
                lblArea2.Text = strSearchAreas(2, 1)
            Else
                lblArea2.Text = ""
                cboxArea2.Visible = False
            End If

            If strSearchAreas(3, 1) <> "" Then
                lblArea3.Text = strSearchAreas(3, 1)
            Else
                lblArea3.Text = ""
                cboxArea3.Visible = False
            End If

            If strSearchAreas(4, 1) <> "" Then
                lblArea4.Text = strSearchAreas(4, 1)
            Else
                lblArea4.Text = ""
                cboxArea4.Visible = False
            End If

            If strSearchAreas(5, 1) <> "" Then
                lblArea5.Text = strSearchAreas(5, 1)
            Else
                lblArea5.Text = ""
                cboxArea5.Visible = False
            End If

            If strSearchAreas(6, 1) <> "" Then
                lblArea6.Text = strSearchAreas(6, 1)
            Else
                lblArea6.Text = ""
                cboxArea6.Visible = False
            End If

            If strSearchAreas(7, 1) <> "" Then
                lblArea7.Text = strSearchAreas(7, 1)
            Else
                lblArea7.Text = ""
                cboxArea7.Visible = False
            End If

            If strSearchAreas(8, 1) <> "" Then
                lblArea8.Text = strSearchAreas(8, 1)
            Else
                lblArea8.Text = ""
                cboxArea8.Visible = False
            End If

            If strSearchAreas(9, 1) <> "" Then
                lblArea9.Text = strSearchAreas(9, 1)
            Else
                lblArea9.Text = ""
                cboxArea9.Visible = False
            End If

            
            Dim strEmailLookup As String


            ' A missing or non-numeric value falls back to 0.
            If IsNumeric(Request.QueryString("mode")) Then
                intMode = CInt(Request.QueryString("mode"))
            Else
                intMode = 0
            End If

            ' A missing reqemail becomes an empty string, since VB Trim returns "" for Nothing.
            strEmailLookup = Trim(Request.QueryString("reqemail"))
            hdnEmailLookup.Value = strEmailLookup
            

            If IsNumeric(Request.QueryString("rec")) Then
                intRec = CInt(Request.QueryString("rec"))
            Else
                intRec = 0
            End If


            ' The values are stored as text in hidden inputs so they are posted back with the
            ' form.
            txtMode.Value = intMode.ToString
            txtRec.Value = intRec.ToString

            Page.DataBind()

        End If

        
    End Sub


    ''' <summary>
    ''' Reads modules/VersaCAT_Contacts/settings.xml under the application root and fills the label
    ''' and ticked-state arrays. It returns False if loading or reading throws, keeping whatever was
    ''' filled before the error, and True otherwise.
    ''' </summary>
    Function Get_Settings() As Boolean

        Dim intMenuNumber As Integer = 0

        Try
            Dim node As System.Xml.XmlNode
            Dim subNode As System.Xml.XmlNode
            Dim nodes As System.Xml.XmlNodeList
            Dim attr As System.Xml.XmlAttribute
            Dim xmlDoc As XmlDocument = New XmlDocument
            Dim strPath, sPath, sChecked As String
            Dim sMenuItem As Integer

            strPath = Request.PhysicalApplicationPath
            sPath = strPath & "modules/VersaCAT_Contacts/settings.xml"

            Dim strSetting As String
            xmlDoc.Load(sPath)
            nodes = xmlDoc.GetElementsByTagName("CheckBoxes")

            For Each node In nodes
                For Each subNode In node.ChildNodes
                    ' Nodes without attributes, such as text or comment nodes, are skipped.
                    If subNode.Attributes Is Nothing Then Continue For
                    intMenuNumber = intMenuNumber + 1
                    strSetting = ""
                    sMenuItem = 0
                    ' Only elements named CheckBox take their inner text as the ticked flag; other
                    ' element names can still set a label but are never ticked.
                    If String.Compare(subNode.Name, "CheckBox") = 0 Then
                        sChecked = subNode.InnerText
                    Else
                        sChecked = ""
                    End If

                    For Each attr In subNode.Attributes
                        If String.Compare(attr.Name, "id") = 0 Then
                            ' A non-numeric id counts as 0, which the range check below ignores.
                            If IsNumeric(attr.InnerXml.ToString) Then
                                sMenuItem = CInt(attr.InnerXml.ToString)
                            Else
                                sMenuItem = 0
                            End If
                        End If
                        If String.Compare(attr.Name, "label") = 0 Then
                            strSetting = attr.InnerXml.ToString
                        End If

                        ' This runs after each attribute, so once both id and label have been read
                        ' the slot holds the label in either attribute order. For example,
                        ' <CheckBox id="3" label="Surname">true</CheckBox> ends with
                        ' strSearchAreas(3,1) = "Surname" and flag 3 True. TRUE is matched without
                        ' regard to case. A later entry with the same id overwrites the label, but
                        ' a flag once set stays True.
                        If sMenuItem > 0 And sMenuItem < 10 Then
                            If UCase(sChecked) = "TRUE" Then
                                blnSearchAreaStatus(sMenuItem) = True
                            End If
                            strSearchAreas(sMenuItem, 1) = strSetting
                        End If
                        

                   Next
               Next
            Next

        Catch Ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class
