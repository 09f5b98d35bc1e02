' Declares, as Protected WithEvents fields, the controls of an ASP.NET page so that code in the
' class can read posted values and set the ones shown. ASP.NET fills each field with the control
' whose ID in the markup matches the field name, so renaming a field without renaming that ID
' leaves the field Nothing. The fields come in groups: general settings, pairs of subject and
' message text boxes, numbered rows of alert and time inputs, two grids, mail server inputs and
' two buttons. No row is held in an array, so code working across the numbered rows has to name
' each field or find it by ID.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library.Utils.DB
Imports System.Web.Services
Imports System.Web.UI.WebControls.WebControl

Partial Class manage_queue
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Most Web controls below must render inside this server form, because they check for an
    ''' enclosing runat=server form and throw if it is absent.
    ''' </summary>
    Protected WithEvents Form1 As HtmlForm
    ''' <summary>
    ''' A hidden input's Value is a string carried in the rendered HTML and posted back with the
    ''' form, so code reading it gets text and must convert it wherever a number is needed.
    ''' </summary>
    Protected WithEvents txtQueueID As HtmlInputHidden
    ''' <summary>
    ''' Being a hidden input, its Value can be set on the server and read by client script in the
    ''' rendered page.
    ''' </summary>
    Protected WithEvents errorcode As HtmlInputHidden
    ''' <summary>
    ''' Each TextBox exposes its content through Text, which after a postback holds what the browser
    ''' sent, replacing any value set on an earlier request.
    ''' </summary>
    Protected WithEvents txtQueueName As TextBox
    Protected WithEvents txtQueueDesc As TextBox
    Protected WithEvents txtPrimaryDisplayName As TextBox
    Protected WithEvents txtPrimaryAdd As TextBox
    Protected WithEvents txtSecondaryDisplayName As TextBox
    Protected WithEvents txtSecondaryAdd As TextBox
    Protected WithEvents txtTertiaryDisplayName As TextBox
    Protected WithEvents txtTertiaryAdd As TextBox
    Protected WithEvents txtQueueSignature As TextBox

    ''' <summary>
    ''' A DropDownList allows one selection, read through SelectedValue or SelectedIndex; setting
    ''' SelectedValue to a value not among its items throws.
    ''' </summary>
    Protected WithEvents lstQueuePriority As DropDownList
    ''' <summary>
    ''' Unlike the DropDownList fields, these two are HtmlSelect controls, which allow several
    ''' selections when Multiple is set; in that case each item's Selected flag must be checked,
    ''' because Value gives only the first choice.
    ''' </summary>
    Protected WithEvents lstSkillGroup As HtmlSelect
    Protected WithEvents lstUser As HtmlSelect
    Protected WithEvents lstTimeShift As DropDownList
    Protected WithEvents lstTimezone As DropDownList

    ''' <summary>
    ''' On postback an unchecked box sends nothing, and ASP.NET reads that absence as Checked =
    ''' False.
    ''' </summary>
    Protected WithEvents cboxClientAccess As CheckBox
    Protected WithEvents cboxQueueStatus As CheckBox

    Protected WithEvents txtOpenSubject As TextBox
    Protected WithEvents txtOpenMessage As TextBox
    Protected WithEvents cboxOpenConfirmationOnAutoLog As CheckBox
    Protected WithEvents txtClosedSubject As TextBox
    Protected WithEvents txtClosedMessage As TextBox
    Protected WithEvents txtQWSubject As TextBox
    Protected WithEvents txtQWMessage As TextBox
    Protected WithEvents txtGWSubject As TextBox
    Protected WithEvents txtGWMessage As TextBox
    Protected WithEvents txtCWSubject As TextBox
    Protected WithEvents txtCWMessage As TextBox
    Protected WithEvents txtCAASubject As TextBox
    Protected WithEvents txtCAAMessage As TextBox
    Protected WithEvents txtDDASubject As TextBox
    Protected WithEvents txtDDAMessage As TextBox
    ''' <summary>
    ''' This list and lstESDAlert are the only lists among these subject and message pairs; the
    ''' Problem and RFC groups below repeat the same arrangement with their own lists.
    ''' </summary>
    Protected WithEvents lstDDAlert As DropDownList
    Protected WithEvents txtESDASubject As TextBox
    Protected WithEvents txtESDAMessage As TextBox
    Protected WithEvents lstESDAlert As DropDownList
    Protected WithEvents txtDDNSubject As TextBox
    Protected WithEvents txtDDNMessage As TextBox
    Protected WithEvents txtESubject As TextBox
    Protected WithEvents txtEMessage As TextBox
    ''' <summary>
    ''' Rows 1 to 10 share one shape tied by the trailing number, so row 3 is lstAlert3, lblUnit3
    ''' and txtAlert3Colour; code pairing them must use the same number across all three fields.
    ''' </summary>
    Protected WithEvents lstAlert1 As DropDownList
    ''' <summary>
    ''' A Label's Text is kept in view state, so a value set on one request survives later postbacks
    ''' unless it is set again or view state is off.
    ''' </summary>
    Protected WithEvents lblUnit1 As Label
    Protected WithEvents txtAlert1Colour As TextBox
    Protected WithEvents lstAlert2 As DropDownList
    Protected WithEvents lblUnit2 As Label
    Protected WithEvents txtAlert2Colour As TextBox
    Protected WithEvents lstAlert3 As DropDownList
    Protected WithEvents lblUnit3 As Label
    Protected WithEvents txtAlert3Colour As TextBox
    Protected WithEvents lstAlert4 As DropDownList
    Protected WithEvents lblUnit4 As Label
    Protected WithEvents txtAlert4Colour As TextBox
    Protected WithEvents lstAlert5 As DropDownList
    Protected WithEvents lblUnit5 As Label
    Protected WithEvents txtAlert5Colour As TextBox
    Protected WithEvents lstAlert6 As DropDownList
    Protected WithEvents lblUnit6 As Label
    Protected WithEvents txtAlert6Colour As TextBox
    Protected WithEvents lstAlert7 As DropDownList
    Protected WithEvents lblUnit7 As Label
    Protected WithEvents txtAlert7Colour As TextBox
    Protected WithEvents lstAlert8 As DropDownList
    Protected WithEvents lblUnit8 As Label
    Protected WithEvents txtAlert8Colour As TextBox
    Protected WithEvents lstAlert9 As DropDownList
    Protected WithEvents lblUnit9 As Label
    Protected WithEvents txtAlert9Colour As TextBox
    Protected WithEvents lstAlert10 As DropDownList
    Protected WithEvents lblUnit10 As Label
    Protected WithEvents txtAlert10Colour As TextBox
    ''' <summary>
    ''' Start and end times are each split across an hour list and a minute list, so a full time
    ''' needs two SelectedValue strings, for example 09 and 30 for the start.
    ''' </summary>
    Protected WithEvents lstStartHour As DropDownList
    Protected WithEvents lstStartMin As DropDownList
    Protected WithEvents lstEndHour As DropDownList
    Protected WithEvents lstEndMin As DropDownList
    Protected WithEvents cboxOnlyWeekdays As CheckBox
    ''' <summary>
    ''' A second block of ten rows pairs a label input, a count input and a checkbox by number;
    ''' HtmlInputText does no validation, so Value may arrive empty or non-numeric and must be
    ''' parsed with care.
    ''' </summary>
    Protected WithEvents txtDisplayLabel1 As HtmlInputText
    Protected WithEvents txtNumMins1 As HtmlInputText
    ''' <summary>
    ''' HtmlInputCheckBox reports its state through Checked, like the CheckBox fields, but has no
    ''' AutoPostBack of its own.
    ''' </summary>
    Protected WithEvents cboxAbsolute1 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel2 As HtmlInputText
    Protected WithEvents txtNumMins2 As HtmlInputText
    Protected WithEvents cboxAbsolute2 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel3 As HtmlInputText
    Protected WithEvents txtNumMins3 As HtmlInputText
    Protected WithEvents cboxAbsolute3 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel4 As HtmlInputText
    Protected WithEvents txtNumMins4 As HtmlInputText
    Protected WithEvents cboxAbsolute4 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel5 As HtmlInputText
    Protected WithEvents txtNumMins5 As HtmlInputText
    Protected WithEvents cboxAbsolute5 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel6 As HtmlInputText
    Protected WithEvents txtNumMins6 As HtmlInputText
    Protected WithEvents cboxAbsolute6 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel7 As HtmlInputText
    Protected WithEvents txtNumMins7 As HtmlInputText
    Protected WithEvents cboxAbsolute7 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel8 As HtmlInputText
    Protected WithEvents txtNumMins8 As HtmlInputText
    Protected WithEvents cboxAbsolute8 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel9 As HtmlInputText
    Protected WithEvents txtNumMins9 As HtmlInputText
    Protected WithEvents cboxAbsolute9 As HtmlInputCheckBox
    Protected WithEvents txtDisplayLabel10 As HtmlInputText
    Protected WithEvents txtNumMins10 As HtmlInputText
    Protected WithEvents cboxAbsolute10 As HtmlInputCheckBox
    ''' <summary>
    ''' These ten rows mix control kinds: the HtmlInputText is read through Value and the TextBox
    ''' beside it through Text, so the two halves of a row cannot share one access pattern.
    ''' </summary>
    Protected WithEvents txtEAlertTime1 As HtmlInputText
    Protected WithEvents txtERecipients1 As TextBox
    Protected WithEvents txtEAlertTime2 As HtmlInputText
    Protected WithEvents txtERecipients2 As TextBox
    Protected WithEvents txtEAlertTime3 As HtmlInputText
    Protected WithEvents txtERecipients3 As TextBox
    Protected WithEvents txtEAlertTime4 As HtmlInputText
    Protected WithEvents txtERecipients4 As TextBox
    Protected WithEvents txtEAlertTime5 As HtmlInputText
    Protected WithEvents txtERecipients5 As TextBox
    Protected WithEvents txtEAlertTime6 As HtmlInputText
    Protected WithEvents txtERecipients6 As TextBox
    Protected WithEvents txtEAlertTime7 As HtmlInputText
    Protected WithEvents txtERecipients7 As TextBox
    Protected WithEvents txtEAlertTime8 As HtmlInputText
    Protected WithEvents txtERecipients8 As TextBox
    Protected WithEvents txtEAlertTime9 As HtmlInputText
    Protected WithEvents txtERecipients9 As TextBox
    Protected WithEvents txtEAlertTime10 As HtmlInputText
    Protected WithEvents txtERecipients10 As TextBox

    ''' <summary>
    ''' These five subject and message pairs follow the same Subject and Message naming as the first
    ''' group, so each pair is matched by its shared prefix.
    ''' </summary>
    Protected WithEvents txtANSubject As TextBox
    Protected WithEvents txtANMessage As TextBox
    Protected WithEvents txtWNSubject As TextBox
    Protected WithEvents txtWNMessage As TextBox
    Protected WithEvents txtAENSubject As TextBox
    Protected WithEvents txtAENMessage As TextBox
    Protected WithEvents txtAWPNSubject As TextBox
    Protected WithEvents txtAWPNMessage As TextBox
    Protected WithEvents txtAWRPNSubject As TextBox
    Protected WithEvents txtAWRPNMessage As TextBox
    ''' <summary>
    ''' The Problem and RFC groups reuse the first group's pattern of pairs, and RFC adds an
    ''' approver pair with no counterpart in the other groups.
    ''' </summary>
    Protected WithEvents txtProblemOpenSubject As TextBox
    Protected WithEvents txtProblemOpenMessage As TextBox
    Protected WithEvents txtProblemClosedSubject As TextBox
    Protected WithEvents txtProblemClosedMessage As TextBox
    Protected WithEvents txtProblemQWSubject As TextBox
    Protected WithEvents txtProblemQWMessage As TextBox
    Protected WithEvents txtProblemGWSubject As TextBox
    Protected WithEvents txtProblemGWMessage As TextBox
    Protected WithEvents txtProblemPWSubject As TextBox
    Protected WithEvents txtProblemPWMessage As TextBox
    Protected WithEvents txtProblemAASubject As TextBox
    Protected WithEvents txtProblemAAMessage As TextBox
    Protected WithEvents txtProblemDDASubject As TextBox
    Protected WithEvents txtProblemDDAMessage As TextBox
    Protected WithEvents lstProblemDDAlert As DropDownList
    Protected WithEvents txtProblemESDASubject As TextBox
    Protected WithEvents txtProblemESDAMessage As TextBox
    Protected WithEvents lstProblemESDAlert As DropDownList
    Protected WithEvents txtProblemDDNSubject As TextBox
    Protected WithEvents txtProblemDDNMessage As TextBox
    Protected WithEvents txtProblemESubject As TextBox
    Protected WithEvents txtProblemEMessage As TextBox
    Protected WithEvents txtRFCOpenSubject As TextBox
    Protected WithEvents txtRFCOpenMessage As TextBox
    Protected WithEvents txtRFCClosedSubject As TextBox
    Protected WithEvents txtRFCClosedMessage As TextBox
    Protected WithEvents txtRFCQWSubject As TextBox
    Protected WithEvents txtRFCQWMessage As TextBox
    Protected WithEvents txtRFCGWSubject As TextBox
    Protected WithEvents txtRFCGWMessage As TextBox
    Protected WithEvents txtRFCRFCWSubject As TextBox
    Protected WithEvents txtRFCRFCWMessage As TextBox
    Protected WithEvents txtRFCAASubject As TextBox
    Protected WithEvents txtRFCAAMessage As TextBox
    Protected WithEvents txtRFCDDASubject As TextBox
    Protected WithEvents txtRFCDDAMessage As TextBox
    Protected WithEvents lstRFCDDAlert As DropDownList
    Protected WithEvents txtRFCESDASubject As TextBox
    Protected WithEvents txtRFCESDAMessage As TextBox
    Protected WithEvents lstRFCESDAlert As DropDownList
    Protected WithEvents txtRFCDDNSubject As TextBox
    Protected WithEvents txtRFCDDNMessage As TextBox
    Protected WithEvents txtRFCESubject As TextBox
    Protected WithEvents txtRFCEMessage As TextBox
    Protected WithEvents txtRFCApproverSubject As TextBox
    Protected WithEvents txtRFCApproverMessage As TextBox

    ''' <summary>
    ''' These four lists are separate DropDownList fields, so each template choice is read and set
    ''' on its own.
    ''' </summary>
    Protected WithEvents lstUpdateTemplate As DropDownList
    Protected WithEvents lstReplyTemplate As DropDownList
    Protected WithEvents lstForwardTemplate As DropDownList
    Protected WithEvents lstCloseTemplate As DropDownList

    ''' <summary>
    ''' A GridView shows nothing until a DataSource is set and DataBind is called; on postback its
    ''' rows are rebuilt from view state without a fresh bind.
    ''' </summary>
    Protected WithEvents gvWatcherType As GridView
    Protected WithEvents gvTaskWatcherType As GridView
    ''' <summary>
    ''' The mail server inputs are plain HTML server controls, so each is read through Value or
    ''' Checked rather than Text.
    ''' </summary>
    Protected WithEvents chkSMTPStatus As HtmlInputCheckBox
    Protected WithEvents txtSMTPServers As HtmlInputText
    ''' <summary>
    ''' The port arrives as text in Value and must be converted before use as a number.
    ''' </summary>
    Protected WithEvents txtSMTPPort As HtmlInputText
    Protected WithEvents lstMailOutProtocol As HtmlSelect
    Protected WithEvents txtSMTPAccount As HtmlInputText
    Protected WithEvents hdnSMTPPWDChange As HtmlInputHidden
    ''' <summary>
    ''' HtmlInputPassword never writes its Value into the rendered HTML, so the box is empty after
    ''' every round trip, and an empty Value on postback does not by itself show whether the user
    ''' meant to change the stored password.
    ''' </summary>
    Protected WithEvents txtSMTPPassword As HtmlInputPassword
    Protected WithEvents lstSMTPAuthentication As HtmlSelect
    Protected WithEvents lstSMTPSSLTLS As HtmlSelect
    Protected WithEvents chkSMTPStartTLS As HtmlInputCheckBox
    Protected WithEvents txtSMTPDateHeaderFormat As HtmlInputText
    Protected WithEvents txtSMTPDateHeaderTimezone As HtmlInputText
    ''' <summary>
    ''' HtmlInputButton raises ServerClick on the server, and because the field is WithEvents a
    ''' method can catch that event through a Handles clause.
    ''' </summary>
    Protected WithEvents btnOK As HtmlInputButton
    Protected WithEvents btnCancel As HtmlInputButton

    'Common objects

End Class
