' A user control that draws one clickable tile, sized and styled from its properties, and can show
' a live count read from the database. On load it first runs a security check: a failing check
' redirects to the denied page, and a passing one stores the user's ID for the count queries. It
' then builds the tile's inline style from size, spacing, image and colour, and adds an optional
' text DIV and click handler. When CounterQuery is set, it adds a counter SPAN whose number comes
' from GetCountValue. Properties must be set before the Load event, because Page_Load reads the
' backing fields only once.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Security.Cryptography

Public Class buttontile
    Inherits System.Web.UI.UserControl


    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Set during construction from GlobalSettings, so every query this control runs uses the same
    ''' connection string.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.ConnectionString

    ''' <summary>
    ''' Stays -1 until Page_Load's security check passes; the keyword queries in GetCountValue
    ''' filter on this ID.
    ''' </summary>
    Private intReqUserID As Integer = -1

    ''' <summary>
    ''' Only "large", "small" and "xsmall" change the tile's dimensions; "normal" and any other
    ''' value give the default 144x144 tile.
    ''' </summary>
    Private _buttonSize As String = "normal"
    Private _buttonSpacing As Integer = 0
    Private _buttonImage As String = ""
    Private _buttonColour As String = ""
    Private _buttonClick As String = ""
    Private _buttonText As String = ""
    ''' <summary>
    ''' Values 1 to 4 choose a corner for the text DIV; any other value adds the DIV with no
    ''' position style.
    ''' </summary>
    Private _textPosition As Integer = 4
    Private _textColour As String = ""
    ''' <summary>
    ''' Either one of the keywords GetCountValue recognises, or SQL text that is run as given.
    ''' </summary>
    Private _countQuery As String = ""

    Public Property CounterQuery() As String
        Get
            Return _countQuery
        End Get
        Set(ByVal Value As String)
            _countQuery = Value
        End Set
    End Property

    Public Property ButtonSize() As String
        Get
            Return _buttonSize
        End Get
        Set(ByVal Value As String)
            _buttonSize = Value
        End Set
    End Property

    Public Property ButtonSpacing() As Integer
        Get
            Return _buttonSpacing
        End Get
        Set(ByVal Value As Integer)
            _buttonSpacing = Value
        End Set
    End Property

    Public Property ButtonClick() As String
        Get
            Return _buttonClick
        End Get
        Set(ByVal Value As String)
            _buttonClick = Value
        End Set
    End Property

    Public Property ButtonColour() As String
        Get
            Return _buttonColour
        End Get
        Set(ByVal Value As String)
            _buttonColour = Value
        End Set
    End Property

    Public Property ButtonText() As String
        Get
            Return _buttonText
        End Get
        Set(ByVal Value As String)
            _buttonText = Value
        End Set
    End Property

    Public Property TextColour() As String
        Get
            Return _textColour
        End Get
        Set(ByVal Value As String)
            _textColour = Value
        End Set
    End Property

    Public Property TextPosition() As Integer
        Get
            Return _textPosition
        End Get
        Set(ByVal Value As Integer)
            _textPosition = Value
        End Set
    End Property

    Public Property ButtonImage() As String
        Get
            Return _buttonImage
        End Get
        Set(ByVal Value As String)
            _buttonImage = Value
        End Set
    End Property


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with only a URL ends the response, so the tile is not built when the
        ' check fails.
        If oSecurityCheck.RunCheck Then
            intReqUserID = oSecurityCheck.UserID
        Else
            oSecurityCheck = Nothing
            Response.Redirect("~/denied.aspx")
        End If
        oSecurityCheck = Nothing

        Dim intWidth As Integer = 144
        Dim intHeight As Integer = 144
        ' intTextOffset only affects the counter's vertical position; it stays 20 for every size.
        Dim intTextOffset As Integer = 20

        Dim strStyle As String = String.Empty

        ' Spacing widens the large tile; for example, spacing 8 gives 296x144.
        If _buttonSize = "large" Then
            intWidth = 288
            intHeight = 144
            If _buttonSpacing <> 0 Then
                intWidth = intWidth + _buttonSpacing
            End If
            strStyle = "width: " & intWidth.ToString & "px; " & _
                        "height: " & intHeight.ToString & "px; "
        ElseIf _buttonSize = "small" Then
            intWidth = 144
            intHeight = 72
            intTextOffset = 20
            If _buttonSpacing <> 0 Then
                intHeight = intHeight - _buttonSpacing
            End If
            strStyle = "width: " & intWidth.ToString & "px; " & _
                        "height: " & intHeight.ToString & "px; "
        ElseIf _buttonSize = "xsmall" Then
            intWidth = 72
            intHeight = 72
            intTextOffset = 20
            If _buttonSpacing <> 0 Then
                intWidth = intWidth - _buttonSpacing
                intHeight = intHeight - _buttonSpacing
            End If
            strStyle = "width: " & intWidth.ToString & "px; " & _
                        "height: " & intHeight.ToString & "px; "
        Else
            ' The default tile is widened by spacing, like the large one; for example, spacing 8
            ' gives 152x144.
            If _buttonSpacing <> 0 Then
                intWidth = intWidth + _buttonSpacing
            End If
            strStyle = "width: " & intWidth.ToString & "px; " & _
                        "height: " & intHeight.ToString & "px; "
        End If

        ' The image and colour are appended after the size, so the style string always begins with
        ' width and height.
        If _buttonImage <> "" Then
            strStyle = strStyle & "background-image: url(" & _buttonImage & "); " & _
                        "background-repeat: no-repeat; "
        End If

        If _buttonColour <> "" Then
            strStyle = strStyle & "background-color: " & _buttonColour & "; "
        End If

        btnTitle.Attributes.Add("style", strStyle)

        If _buttonText <> "" Then
            Dim buttonContent As New HtmlGenericControl
            buttonContent.TagName = "DIV"
            buttonContent.Attributes.Add("class", "style1")

            ' Positions 3 and 4 push the text down to 25px above the tile's bottom edge; for
            ' example, a 144px-high tile gives top 119px.
            Select Case _textPosition
                Case 1
                    buttonContent.Attributes.Add("style", "position: relative; float: left; padding: 4px;")
                Case 2
                    buttonContent.Attributes.Add("style", "position: relative; float: right; padding: 4px;")
                Case 3
                    buttonContent.Attributes.Add("style", "position: relative; float: right; padding: 4px; top: " & (intHeight - 25).ToString & "px;")
                Case 4
                    buttonContent.Attributes.Add("style", "position: relative; float: left; padding: 4px; top: " & (intHeight - 25).ToString & "px;")
            End Select

            If _textColour <> "" Then
                buttonContent.Attributes.CssStyle.Add("color", _textColour)
            End If

            ' InnerHtml emits ButtonText as markup without encoding it, so the text may contain
            ' HTML.
            buttonContent.InnerHtml = _buttonText
            btnTitle.Controls.Add(buttonContent)
        End If

        If _buttonClick <> "" Then
            btnTitle.Attributes.CssStyle.Add("cursor", "pointer")
            ' ButtonClick is script text written straight into the tile's onclick attribute.
            btnTitle.Attributes.Add("onclick", _buttonClick)
        End If

        If _countQuery <> "" Then
            Dim counterContent As New HtmlGenericControl
            counterContent.TagName = "SPAN"
            counterContent.Attributes.Add("class", "heading2")
            ' The / operator divides as Double, so an odd height gives a fractional offset: height
            ' 144 gives top 52px, and height 65 gives 12.5px.
            counterContent.Attributes.Add("style", "position: absolute; left: 8px; top: " & ((intHeight / 2) - intTextOffset).ToString & "px;")

            ' FormatNumber with zero decimals drops fractions and adds the current culture's digit
            ' grouping; for example, 1234 becomes 1,234 under an en-US culture.
            counterContent.InnerHtml = FormatNumber(GetCountValue(_countQuery), 0)
            If _textColour <> "" Then
                counterContent.Attributes.CssStyle.Add("color", _textColour)
            End If
            btnTitle.Controls.Add(counterContent)
        End If
    End Sub

    ''' <summary>
    ''' Uppercases the argument, so keywords match in any case, and swaps a recognised keyword for a
    ''' count query scoped to intReqUserID. Any other string runs unchanged as SQL. Returns 0 when
    ''' no row comes back or the count is NULL.
    ''' </summary>
    Public Function GetCountValue(ByVal strSQL As String) As Integer
        Dim intRetVal As Integer = 0
        Dim dataReader As SqlDataReader
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        Select Case strSQL.ToUpper
            Case "MYEMAILUPDATES"
                strSQL = "SELECT COUNT(ActionCount) As Counter FROM tbl_CallAudit INNER JOIN tbl_Calls ON tbl_Calls.CallID = tbl_CallAudit.CallID " & _
                                "AND tbl_CallAudit.ActionID IN (19) " & _
                                "AND IsUnread = 1 " & _
                            "WHERE tbl_Calls.UserID = " & intReqUserID.ToString
            Case "MYNEWCALLS"
                strSQL = "SELECT COUNT(CallID) As Counter FROM tbl_Calls WHERE tbl_Calls.CallStatusID = 1 AND tbl_Calls.UserID = " & intReqUserID.ToString
            Case "MYCURRENTCALLS"
                strSQL = "SELECT COUNT(CallID) As Counter FROM tbl_Calls WHERE tbl_Calls.CallStatusID IN (1,2,4,7) AND tbl_Calls.UserID = " & intReqUserID.ToString
            Case "MYDUETODAYCALLS"
                ' A DATEDIFF of zero days means the due date falls on today's calendar date,
                ' whatever its time of day.
                strSQL = "SELECT COUNT(CallID) As Counter FROM tbl_Calls WHERE tbl_Calls.CallStatusID NOT IN (3,6,8,9) AND tbl_Calls.UserID = " & intReqUserID.ToString & " AND DATEDIFF(DAY, tbl_Calls.DueDate, GETDATE()) = 0"
            Case "MYOVERDUECALLS"
                ' A positive DATEDIFF means the due date falls on an earlier calendar day than
                ' today.
                strSQL = "SELECT COUNT(CallID) As Counter FROM tbl_Calls WHERE tbl_Calls.CallStatusID NOT IN (3,6,8,9) AND tbl_Calls.UserID = " & intReqUserID.ToString & " AND DATEDIFF(DAY, tbl_Calls.DueDate, GETDATE()) > 0"
            Case "MYPENDINGCALLS"
                strSQL = "SELECT COUNT(CallID) As Counter FROM tbl_Calls WHERE tbl_Calls.CallStatusID = 4 AND tbl_Calls.UserID = " & intReqUserID.ToString
            Case "MYSTALLEDCALLS"
                strSQL = "SELECT COUNT(CallID) As Counter FROM tbl_Calls WHERE tbl_Calls.CallStatusID = 5 AND tbl_Calls.UserID = " & intReqUserID.ToString
        End Select

        ' Every query, including raw SQL passed in, must return its value in a column named
        ' Counter; otherwise the indexer below throws.
        dataReader = db.ExecuteReader(CommandType.Text, strSQL)
        Try
            If dataReader.Read Then
                If Not IsDBNull(dataReader("Counter")) Then
                    intRetVal = CInt(dataReader("Counter"))
                End If
            End If
        Finally
            ' Closing inside Finally releases the reader even when reading or converting the value
            ' throws.
            dataReader.Close()
            dataReader = Nothing
        End Try

        Return intRetVal
    End Function

End Class
