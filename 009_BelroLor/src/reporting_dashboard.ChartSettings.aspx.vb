' Reads chart appearance settings from an XML document and turns attribute values into strings,
' booleans, colours and fonts for the page's chart code. Each getter finds its node the same way:
' a name containing a slash is run as an XPath query, and any other name is a tag name whose first
' match in the document is used. Lookups never throw to the caller, because a missing node, a
' missing attribute or an unparsable value falls back to a fixed default. LoadChartSettings fills
' xmlChartSettings from a file in the application root and reports a load failure on the page's
' message label.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class reporting_dashboard
    Inherits System.Web.UI.Page

    '    Returns value from XML.
    Public Function GetValue(ByVal xmlDoc As System.Xml.XmlDocument, ByVal xmlNodeName As String, ByVal xmlAttributeName As String, ByVal PropertyTypeID As Integer) As String
        ' GetValue reads one attribute and then normalises it according to PropertyTypeID. ID 0
        ' returns the raw text, 5 returns a number, and 8 to 10 return a token pulled from a
        ' comma-separated list. The other IDs return a numeric code written as a string. An ID
        ' outside 0 to 10 matches no case and returns an empty string.
        Dim strResult As String = String.Empty
        Dim strReturn As String = String.Empty
        Dim xmlNode As System.Xml.XmlNode

        Try
            ' InStr returns a position, which VB converts to True when it is nonzero, so any slash
            ' selects the XPath branch. For a plain name, GetElementsByTagName searches the whole
            ' document and only the first match is read, and with no match Item(0) gives Nothing.
            If InStr(xmlNodeName, "/", CompareMethod.Text) Then
                '    xPath.
                xmlNode = xmlDoc.SelectSingleNode(xmlNodeName)
            Else
                '    Node.
                xmlNode = xmlDoc.GetElementsByTagName(xmlNodeName).Item(0)
            End If

            ' A missing node or attribute makes this dereference throw. The Catch swallows it and
            ' strResult stays empty, so the Select below still runs and each case yields its
            ' default.
            strResult = xmlNode.Attributes(xmlAttributeName).Value

        Catch ex As Exception
            ' strReturn is overwritten by whichever case below matches, so this value only
            ' survives for an ID with no case.
            strReturn = ""

        End Try

        Select Case PropertyTypeID
            ' Case 0 passes the text through unchanged, including an empty string when the lookup
            ' failed.
            Case 0
                '    String.
                strReturn = strResult

            ' Matching is case-insensitive because strResult is upper-cased here and in every enum
            ' case below. Unknown or empty text falls to the same code as PNG.
            Case 1
                '    ChartImageFormat.
                Select Case strResult.ToUpper
                    Case "BMP"
                        strReturn = "0"

                    Case "EMF"
                        strReturn = "3"

                    Case "JPEG"
                        strReturn = "1"

                    Case "PNG"
                        strReturn = "2"

                    Case Else
                        strReturn = "2"

                End Select

            ' Unrecognised or empty text maps to the same code as NONE.
            Case 2
                '    LegendSeparatorStyle.
                Select Case strResult.ToUpper
                    Case "NONE"
                        strReturn = "0"

                    Case "EMBOSS"
                        strReturn = "1"

                    Case "RAISED"
                        strReturn = "2"

                    Case "SUNKEN"
                        strReturn = "3"

                    Case "FRAMETHIN1"
                        strReturn = "4"

                    Case "FRAMETHIN2"
                        strReturn = "5"

                    Case "FRAMETHIN3"
                        strReturn = "6"

                    Case "FRAMETHIN4"
                        strReturn = "7"

                    Case "FRAMETHIN5"
                        strReturn = "8"

                    Case "FRAMETHIN6"
                        strReturn = "9"

                    Case "FRAMETITLE1"
                        strReturn = "10"

                    Case "FRAMETITLE2"
                        strReturn = "11"

                    Case "FRAMETITLE3"
                        strReturn = "12"

                    Case "FRAMETITLE4"
                        strReturn = "13"

                    Case "FRAMETITLE5"
                        strReturn = "14"

                    Case "FRAMETITLE6"
                        strReturn = "15"

                    Case "FRAMETITLE7"
                        strReturn = "16"

                    Case "FRAMETITLE8"
                        strReturn = "17"

                    Case Else
                        strReturn = "0"

                End Select

            ' Here the fallback matches SOLID rather than NOTSET, so an absent attribute gives
            ' "5", not "0".
            Case 3
                '    DashStyle.
                Select Case strResult.ToUpper
                    Case "DASH"
                        strReturn = "1"

                    Case "DASHDOT"
                        strReturn = "2"

                    Case "DASHDOTDOT"
                        strReturn = "3"

                    Case "DOT"
                        strReturn = "4"

                    Case "NOTSET"
                        strReturn = "0"

                    Case "SOLID"
                        strReturn = "5"

                    Case Else
                        strReturn = "5"

                End Select

            ' Unrecognised or empty text gives the same code as NONE.
            Case 4
                '    GradientType.
                Select Case strResult.ToUpper
                    Case "NONE"
                        strReturn = "0"

                    Case "LEFTRIGHT"
                        strReturn = "1"

                    Case "TOPBOTTOM"
                        strReturn = "2"

                    Case "CENTER"
                        strReturn = "3"

                    Case "DIAGONALLEFT"
                        strReturn = "4"

                    Case "DIAGONALRIGHT"
                        strReturn = "5"

                    Case "HORIZONTALCENTER"
                        strReturn = "6"

                    Case "VERTICALCENTER"
                        strReturn = "7"

                    Case Else
                        strReturn = "0"

                End Select

            ' Any text that IsNumeric accepts passes through unchanged, not only whole numbers.
            ' Empty or non-numeric text yields "1".
            Case 5
                '    Integer.
                If IsNumeric(strResult) = True Then
                    strReturn = strResult
                Else
                    strReturn = "1"
                End If

            ' Unrecognised or empty text gives the same code as TOP.
            Case 6
                '    LabelAlignment.
                Select Case strResult.ToUpper
                    Case "TOP"
                        strReturn = "0"

                    Case "RIGHT"
                        strReturn = "1"

                    Case "BOTTOM"
                        strReturn = "2"

                    Case "LEFT"
                        strReturn = "3"

                    Case Else
                        strReturn = "0"

                End Select

            ' Unrecognised or empty text gives "1", the same code as TOPLEFT.
            Case 7
                '    LegendAlignment.
                Select Case strResult.ToUpper
                    Case "BOTTOMCENTER"
                        strReturn = "512"

                    Case "BOTTOMLEFT"
                        strReturn = "256"

                    Case "BOTTOMRIGHT"
                        strReturn = "1024"

                    Case "MIDDLECENTER"
                        strReturn = "32"

                    Case "MIDDLELEFT"
                        strReturn = "16"

                    Case "MIDDLERIGHT"
                        strReturn = "64"

                    Case "TOPCENTER"
                        strReturn = "2"

                    Case "TOPLEFT"
                        strReturn = "1"

                    Case "TOPRIGHT"
                        strReturn = "4"

                    Case Else
                        strReturn = "1"

                End Select

            ' The attribute is treated as a list of Name=Value pairs. For example, in
            ' "PointWidth=0.8, DrawingStyle=Emboss" the ", " is collapsed to ",", the text splits
            ' into two tokens, and the first token loses its "PointWidth=" prefix to give "0.8".
            ' The loop does not stop at a match, so when several tokens match, the last one
            ' decides.
            Case 8
                '    Bar Width.
                strReturn = "0.6"
                ' An empty attribute, including one missing from the document, skips the scan and
                ' keeps "0.6".
                If strResult <> "" Then
                    Dim strSplit As Array
                    Dim counter As Integer = 0
                    ' Only a comma followed by exactly one space is collapsed, so tokens split on
                    ' a comma with other spacing keep their leading spaces.
                    strResult = Replace(strResult, ", ", ",", Compare:=CompareMethod.Text)

                    strSplit = Split(strResult, ",")
                    For counter = 0 To strSplit.Length - 1
                        ' InStr with CompareMethod.Text matches the key case-insensitively and
                        ' anywhere inside the token, and Replace removes the key the same way.
                        If InStr(strSplit(counter).ToString, "PointWidth=", CompareMethod.Text) Then
                            strResult = Replace(strSplit(counter).ToString, "PointWidth=", "", Compare:=CompareMethod.Text)
                            If IsNumeric(strResult) = True Then
                                strReturn = strResult
                            Else
                                strReturn = "0.6"
                            End If
                        End If
                    Next
                End If

            ' This case uses the same token scan as case 8, keyed on BarLabelStyle= with "Center"
            ' as the default. The value is returned as free text, not as a numeric code.
            Case 9
                '    Bar Label Style.
                strReturn = "Center"
                If strResult <> "" Then
                    Dim strSplit As Array
                    Dim counter As Integer = 0
                    strResult = Replace(strResult, ", ", ",", Compare:=CompareMethod.Text)

                    strSplit = Split(strResult, ",")
                    For counter = 0 To strSplit.Length - 1
                        If InStr(strSplit(counter).ToString, "BarLabelStyle=", CompareMethod.Text) Then
                            strResult = Replace(strSplit(counter).ToString, "BarLabelStyle=", "", Compare:=CompareMethod.Text)
                            ' Only a non-empty value replaces the default. An empty value leaves
                            ' "Center".
                            If strResult.Trim <> "" Then
                                strReturn = strResult
                            Else
                                strReturn = "Center"
                            End If
                        End If
                    Next
                End If

            ' This case uses the same token scan keyed on DrawingStyle=. It returns "Cylinder"
            ' when the attribute is empty, the key is absent or its value is blank.
            Case 10
                '    Bar Drawing Style.
                strReturn = "Cylinder"
                If strResult <> "" Then
                    Dim strSplit As Array
                    Dim counter As Integer = 0
                    strResult = Replace(strResult, ", ", ",", Compare:=CompareMethod.Text)

                    strSplit = Split(strResult, ",")
                    For counter = 0 To strSplit.Length - 1
                        If InStr(strSplit(counter).ToString, "DrawingStyle=", CompareMethod.Text) Then
                            strResult = Replace(strSplit(counter).ToString, "DrawingStyle=", "", Compare:=CompareMethod.Text)
                            ' Only a non-empty value replaces the default. An empty value leaves
                            ' "Cylinder".
                            If strResult.Trim <> "" Then
                                strReturn = strResult
                            Else
                                strReturn = "Cylinder"
                            End If
                        End If
                    Next
                End If
        End Select

        Return strReturn
    End Function

    '   Return Boolean value from XML node.
    Public Function GetBoolean(ByVal xmlDoc As System.Xml.XmlDocument, ByVal xmlNodeName As String, ByVal xmlAttributeName As String) As Boolean
        ' Only the text TRUE, in any case and with surrounding spaces trimmed, gives True. FALSE
        ' and any other text give False, and a missing node or attribute also gives False through
        ' the Catch.
        Dim blnResult As Boolean = False
        Dim strReturn As String = String.Empty
        Dim xmlNode As System.Xml.XmlNode

        Try
            If InStr(xmlNodeName, "/", CompareMethod.Text) Then
                '    xPath.
                xmlNode = xmlDoc.SelectSingleNode(xmlNodeName)
            Else
                '    Node.
                xmlNode = xmlDoc.GetElementsByTagName(xmlNodeName).Item(0)
            End If

            If xmlNode.Attributes(xmlAttributeName).Value.ToUpper.Trim = "TRUE" Then
                blnResult = True
            Else
                blnResult = False
            End If

        Catch ex As Exception
            blnResult = False

        End Try

        Return blnResult
    End Function

    '   Return Color value from XML node.
    Public Function GetColour(ByVal xmlDoc As System.Xml.XmlDocument, ByVal xmlNodeName As String, ByVal xmlAttributeName As String) As System.Drawing.Color
        Dim objResult As New System.Drawing.Color
        Dim strResult As String = String.Empty
        Dim xmlNode As System.Xml.XmlNode

        ' White is the result unless the attribute parses, and the Catch re-applies the same
        ' default.
        objResult = ColorTranslator.FromHtml("#ffffff")
        Try
            If InStr(xmlNodeName, "/", CompareMethod.Text) Then
                '    xPath.
                xmlNode = xmlDoc.SelectSingleNode(xmlNodeName)
            Else
                '    Node.
                xmlNode = xmlDoc.GetElementsByTagName(xmlNodeName).Item(0)
            End If

            strResult = xmlNode.Attributes(xmlAttributeName).Value
            ' TRANSPARENT is matched case-insensitively before parsing. Other text goes to
            ' ColorTranslator.FromHtml, which takes #RRGGBB hex and named colours and throws on
            ' text it cannot read, so that text lands in the Catch.
            If strResult.ToUpper.Trim = "TRANSPARENT" Then
                objResult = Drawing.Color.Transparent
            Else
                objResult = ColorTranslator.FromHtml(strResult)
            End If

        Catch ex As Exception
            objResult = ColorTranslator.FromHtml("#ffffff")

        End Try

        Return objResult
    End Function

    '   Return Font value from XML node.
    Public Function GetFont(ByVal xmlDoc As System.Xml.XmlDocument, ByVal xmlNodeName As String, ByVal xmlAttributeName As String) As System.Drawing.Font
        Dim objResult As System.Drawing.Font
        Dim strResult As String = String.Empty
        Dim xmlNode As System.Xml.XmlNode

        ' The default is Arial 10 point bold. It is kept when the attribute is empty, does not
        ' split into exactly three parts, or fails to parse.
        objResult = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        Try
            If InStr(xmlNodeName, "/", CompareMethod.Text) Then
                '    xPath.
                xmlNode = xmlDoc.SelectSingleNode(xmlNodeName)
            Else
                '    Node.
                xmlNode = xmlDoc.GetElementsByTagName(xmlNodeName).Item(0)
            End If

            strResult = xmlNode.Attributes(xmlAttributeName).Value
            If strResult.Trim <> "" Then
                ' The expected form is a name, then a size with an optional pt, then style=Name.
                ' For example, "Verdana, 8pt, style=Italic" gives name "Verdana", size "8" and
                ' style Italic, which produces an 8-point italic Verdana. Text with more or fewer
                ' commas, such as a combined style list, leaves the default.
                Dim strSplit As Array = Split(strResult, ",")

                If strSplit.Length = 3 Then
                    Dim strFontName As String = strSplit(0).ToString.Trim
                    ' The pt suffix and the style= prefix are stripped case-insensitively. CSng
                    ' below throws on a size that is still not numeric, and the Catch turns that
                    ' into the default font.
                    Dim strFontSize As String = Replace(strSplit(1).ToString.Trim, "pt", "", Compare:=CompareMethod.Text)
                    Dim strFontStyle As String = Replace(strSplit(2).ToString.Trim, "style=", "", Compare:=CompareMethod.Text)
                    Dim objFontStyle As FontStyle = Nothing
                    ' Only one style name is recognised per font. An unknown style becomes Regular
                    ' rather than falling back to the bold default.
                    Select Case strFontStyle.ToUpper
                        Case "BOLD"
                            objFontStyle = FontStyle.Bold

                        Case "ITALIC"
                            objFontStyle = FontStyle.Italic

                        Case "REGULAR"
                            objFontStyle = FontStyle.Regular

                        Case "STRIKEOUT"
                            objFontStyle = FontStyle.Strikeout

                        Case "UNDERLINE"
                            objFontStyle = FontStyle.Underline

                        Case Else
                            objFontStyle = FontStyle.Regular

                    End Select
                    objResult = New System.Drawing.Font(strFontName, CSng(strFontSize), objFontStyle)
                End If
                strSplit = Nothing
            End If

        Catch ex As Exception
            objResult = New System.Drawing.Font("Arial", 10, FontStyle.Bold)

        End Try

        Return objResult
    End Function

    '   Load chart settings XML.
    Public Sub LoadChartSettings()
        ' Loads the settings file from the application root into xmlChartSettings, using
        ' Server.MapPath to resolve the path. A failure is not rethrown. Instead lblSysMsg is made
        ' visible with the exception source and message, and the caller carries on.
        Try
            xmlChartSettings.Load(HttpContext.Current.Server.MapPath("~/reporting_dashboard_chartsettings.xml"))

        Catch ex As Exception
            lblSysMsg.Visible = True
            lblSysMsg.Text = "Failed to load Default Chart Settings.<br /><br />Source: " & ex.Source & " Error: " & ex.Message

        End Try

    End Sub

End Class
