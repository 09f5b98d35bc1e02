' Helper types for a web application: region-dependent date formatting and parsing, a base user
' control that reaches its module's settings, a settings record that sorts by ControlOrder, and a
' general string utility class. The utility class offers two reversible character ciphers,
' query-string field extraction with checksum validation, HTML detection, stripping and escaping,
' and hex or decimal character-code conversions. ValidateQSCheckSum chains DecryptString,
' RequestDString and CalcCheckSum, so a checksum must be the sum over the plain text with its
' CHECKSUM field removed. HexToWord and ASCToWord store their input in strMessage, which
' ReturnMessage later hands back.
Imports System.Web
Imports System.Web.UI


Public Class DateFormat
	''' <summary>
	''' Chooses the date layout: 2 means day before month, while 1 and any other value, including
	''' the default 0, mean month before day.
	''' </summary>
	Private _intRegionID As Integer


	Public Property Region() As Integer
		Get
			Return _intRegionID

		End Get
		Set(ByVal Value As Integer)
			_intRegionID = Value
		End Set
	End Property


	''' <summary>
	''' Format treats "/" as the current culture's date separator and "tt" as its AM/PM designator,
	''' so the exact text can vary by culture; under region 2 a value on day 5 of month 3 starts
	''' "05/03", otherwise "03/05".
	''' </summary>
	Public Function DisplayFormat(ByVal datFormDate As Date) As String

		Select Case _intRegionID
			Case 1
				DisplayFormat = Format(datFormDate, "MM/dd/yyyy h:mm:ss tt")
			Case 2
				DisplayFormat = Format(datFormDate, "dd/MM/yyyy h:mm:ss tt")
			Case Else
				DisplayFormat = Format(datFormDate, "MM/dd/yyyy h:mm:ss tt")
		End Select

	End Function


	Public Function DisplayShortFormat(ByVal datFormDate As Date) As String

		Select Case _intRegionID
			Case 1
				DisplayShortFormat = Format(datFormDate, "MM/dd/yyyy")
			Case 2
				DisplayShortFormat = Format(datFormDate, "dd/MM/yyyy")
			Case Else
				DisplayShortFormat = Format(datFormDate, "MM/dd/yyyy")
		End Select

	End Function


	''' <summary>
	''' Turns a typed date, with an optional time after it, into year-month-day text, or returns ""
	''' when the result is not a date. For example, "03/15/2024 10:30" under region 1 gives parts
	''' "03", "15" and "2024" and a suffix " 10:30", which yields "2024-03-15 10:30"; the same date
	''' typed as "15/03/2024" under region 2 gives the same output.
	''' </summary>
	Public Function CorrectFormat(ByVal strFormDate As String) As String

		Dim intStrCount As Integer
		'===============================================================
		Dim intDateCount As Integer = 1
		' Index 0 is never used; the date parts live in indexes 1 to 3 and start empty so digits
		' can be appended to them.
		Dim intDateParts(3) As String

		intDateParts(1) = ""
		intDateParts(2) = ""
		intDateParts(3) = ""
		'===============================================================
		Dim strTempDate As String
		Dim strChar As String = ""
		Dim strForwardSlash As String = ""
		Dim strDateSplit As String = ""
		'===============================================================

		For intStrCount = 1 To Len(strFormDate)

			strChar = Mid(strFormDate, intStrCount, 1)

			' Digits fill the current part; each non-digit moves on to the next part, so any
			' separator character works, and runs of separators leave parts empty.
			If IsNumeric(strChar) And intDateCount < 4 Then
				intDateParts(intDateCount) += strChar
			Else

				' Once the third part is reached, the separator after the year and every later
				' character, digits included, are kept as the time suffix.
				If intDateCount >= 3 Then
					strForwardSlash += strChar
				End If

				intDateCount += 1

			End If

		Next
		'===============================================================

		Select Case _intRegionID
			Case 1
				strTempDate = intDateParts(3) + "-" + intDateParts(1) + "-" + intDateParts(2)

			Case 2
				strTempDate = intDateParts(3) + "-" + intDateParts(2) + "-" + intDateParts(1)

			Case Else
				strTempDate = intDateParts(3) + "-" + intDateParts(1) + "-" + intDateParts(2)

		End Select

		strDateSplit = Trim(strTempDate + strForwardSlash)

		' Invalid or empty input, such as "" which becomes "--", returns "" rather than raising an
		' error.
		If IsDate(strDateSplit) = False Then
			strDateSplit = ""
		End If

		CorrectFormat = strDateSplit

	End Function

End Class

Public Class ModuleControl
	Inherits System.Web.UI.UserControl


	Private _moduleConfiguration As ModuleSettings
	Private _controlID As Integer = 0
	Private _settings As Hashtable


	''' <summary>
	''' These attributes hide the property from the designer's property grid and stop the designer
	''' from serializing it.
	''' </summary>
	<System.ComponentModel.BrowsableAttribute(False), System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ControlID() As Integer
		Get
			' Reads through the configuration object, so ModuleConfiguration must be assigned
			' before this property is read, or a NullReferenceException follows.
			Return Me._moduleConfiguration.ControlID
		End Get
	End Property

	<System.ComponentModel.BrowsableAttribute(False), System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property ModuleConfiguration() As ModuleSettings
		Get
			Return _moduleConfiguration
		End Get
		Set(ByVal Value As ModuleSettings)
			_moduleConfiguration = Value
		End Set
	End Property


	<System.ComponentModel.BrowsableAttribute(False), System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Settings() As Hashtable
		Get
			If _settings Is Nothing Then
			End If
			Return _settings
		End Get
	End Property

	Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
		MyBase.Render(output)

	End Sub

End Class


Public Class ModuleSettings
	Implements IComparable

	Public ControlID As Integer
	Public ControlOrder As Integer
	Public ControlPath As String
	Public DefaultName As String
	Public CustomName As String
	Public Properties As String
	''' <summary>
	''' Orders settings by ControlOrder, for example 3 against 5 gives -1. A null argument gives 1,
	''' so null entries sort first, and an argument of any other type throws InvalidCastException at
	''' the cast.
	''' </summary>
	Protected Overridable Function CompareTo(ByVal value As Object) As Integer Implements IComparable.CompareTo

		If (value Is Nothing) Then
			Return 1
		End If

		Dim compareOrder As Integer = CType(value, ModuleSettings).ControlOrder

		If Me.ControlOrder = compareOrder Then
			Return 0
		ElseIf Me.ControlOrder < compareOrder Then
			Return -1
		ElseIf Me.ControlOrder > compareOrder Then
			Return 1
		End If

	End Function


End Class

Public Class utils1

	Public strMessage As String = ""
	''' <summary>
	''' Key for EncryptString and DecryptString; its length sets how often the key repeats, and text
	''' encrypted under one key decrypts correctly only with that same key.
	''' </summary>
	Private strKey As String = "ghfyujyttrf67542wrgfy987vfhdde5646tuhkjo877edfdgfe65476jhgfvbcgfd"

	''' <summary>
	''' Shifts each digit or letter around a 36-symbol alphabet: mode 1 shifts forward and any other
	''' mode shifts back. For example, "A9" with shift 3 in mode 1 gives "DC" (A maps to 11, plus 3
	''' is 14, "D"; 9 maps to 10, plus 3 is 13, "C"), and mode 0 with shift 3 turns "DC" back into
	''' "A9".
	''' </summary>
	Public Function SimpleEncryptDecrypt(ByVal strSourceString As String, ByVal intShift As Integer, ByVal intMode As Integer) As String

		Dim intCount As Integer
		Dim intAscValue As Integer

		Dim strNewString As String
		' Index 0 is unused; symbols sit in indexes 1 to 36, so every index the code computes must
		' land in that range.
		Dim strSourceChars(36) As String

		strSourceChars(1) = "0"
		strSourceChars(2) = "1"
		strSourceChars(3) = "2"
		strSourceChars(4) = "3"
		strSourceChars(5) = "4"
		strSourceChars(6) = "5"
		strSourceChars(7) = "6"
		strSourceChars(8) = "7"
		strSourceChars(9) = "8"
		strSourceChars(10) = "9"
		strSourceChars(11) = "A"
		strSourceChars(12) = "B"
		strSourceChars(13) = "C"
		strSourceChars(14) = "D"
		strSourceChars(15) = "E"
		strSourceChars(16) = "F"
		strSourceChars(17) = "G"
		strSourceChars(18) = "H"
		strSourceChars(19) = "I"
		strSourceChars(20) = "J"
		strSourceChars(21) = "K"
		strSourceChars(22) = "L"
		strSourceChars(23) = "M"
		strSourceChars(24) = "N"
		strSourceChars(25) = "O"
		strSourceChars(26) = "P"
		strSourceChars(27) = "Q"
		strSourceChars(28) = "R"
		strSourceChars(29) = "S"
		strSourceChars(30) = "T"
		strSourceChars(31) = "U"
		strSourceChars(32) = "V"
		strSourceChars(33) = "W"
		strSourceChars(34) = "X"
		strSourceChars(35) = "Y"
		strSourceChars(36) = "Z"

		' Input is uppercased and stripped of hyphens first, so lowercase letters come out encoded
		' as uppercase and hyphens never appear in the output.
		strSourceString = strSourceString.ToUpper()
		strSourceString = Replace(strSourceString, "-", "")

		If intMode = 1 Then

			For intCount = 1 To strSourceString.Length

				intAscValue = Asc(Mid(strSourceString, intCount, 1))

				' Letters map to 11-36 (65 minus 54 is 11) and digits to 1-10 (48 minus 47 is 1);
				' any other character falls outside that range.
				If intAscValue >= 65 Then
					intAscValue = intAscValue - 54
					intAscValue = intAscValue + intShift
				Else
					intAscValue = intAscValue - 47
					intAscValue = intAscValue + intShift
				End If

				' Only one wrap is applied, so a shift between 0 and 36 keeps valid input inside
				' the table.
				If intAscValue > 36 Then
					intAscValue = intAscValue - 36
				End If

				strNewString += strSourceChars(intAscValue)

			Next

		Else

			For intCount = 1 To strSourceString.Length

				intAscValue = Asc(Mid(strSourceString, intCount, 1))

				If intAscValue >= 65 Then
					intAscValue = intAscValue - 54
					intAscValue = intAscValue - intShift
				Else
					intAscValue = intAscValue - 47
					intAscValue = intAscValue - intShift
				End If

				If intAscValue < 1 Then
					intAscValue = intAscValue + 36
				End If

				strNewString += strSourceChars(intAscValue)

			Next

		End If

		Return strNewString

	End Function

	''' <summary>
	''' Returns True as soon as any "&lt;" is later followed by "&gt;". For example, "a &lt; b &gt;
	''' c" counts as a tag, while "x &gt; y" does not, because the "&gt;" comes before any "&lt;".
	''' The result depends only on the two flags.
	''' </summary>
	Public Function HTMLCheck(ByVal _strInString As String) As Boolean

		Dim intCount As Integer
		Dim strChar As String
		Dim strFound As String = ""

		Dim blnExitSub As Boolean = False
		Dim blnStartTagFound As Boolean = False
		Dim blnEndTagFound As Boolean = False

		strChar = ""
		blnStartTagFound = False
		blnEndTagFound = False

		For intCount = 1 To Len(_strInString)

			strChar = Mid(_strInString, intCount, 1)

			If strChar = "<" Then
				blnStartTagFound = True
				strFound = strChar
			End If

			If strChar = ">" Then

				If blnStartTagFound Then
					blnEndTagFound = True
					strFound += strChar
				End If

			End If

			If strChar <> "<" And strChar <> ">" Then

				If blnStartTagFound Then
					strFound += strChar
				End If

			End If

			If blnStartTagFound And blnEndTagFound Then
				blnExitSub = True
				strFound = ""
				blnStartTagFound = False
				blnEndTagFound = False

			End If

		Next

		Return blnExitSub

	End Function

	''' <summary>
	''' Removes tags and keeps the text between them. For example, "a&lt;b&gt;c" gives "ac". A stray
	''' "&gt;" with no open tag is kept, a second "&lt;" inside an open tag sends the first "&lt;"
	''' to the output ("a&lt;&lt;b&gt;c" gives "a&lt;c"), and an unclosed "&lt;" drops the rest of
	''' the string.
	''' </summary>
	Public Function HTMLToPlainText(ByVal _strInString As String) As String

		Dim intCount As Integer
		Dim strInHTML As String = ""
		Dim strTag As String = ""
		Dim strChar As String = ""
		Dim blnTagOpen As Boolean = False
		Dim blnTagClose As Boolean = False

		For intCount = 1 To Len(_strInString)

			strChar = Mid(_strInString, intCount, 1)

			If strChar = "<" Then
				If blnTagOpen Then
					strInHTML += strTag
					strTag = ""
				Else
					blnTagOpen = True
					If Not blnTagClose Then
						strTag += strChar
					End If
				End If
			End If

			If strChar = ">" Then
				blnTagClose = True
				If Not blnTagOpen Then
					blnTagOpen = False
					blnTagClose = False
				End If

			End If

			If Not blnTagOpen And Not blnTagClose Then
				strInHTML += strChar
			End If

			' The flags are reset only after the output check above, so the closing ">" itself is
			' never copied.
			If blnTagOpen And blnTagClose Then
				blnTagOpen = False
				blnTagClose = False
			End If

		Next

		Return strInHTML

	End Function

	''' <summary>
	''' The ampersand is escaped first so that entities added by the later replacements are not
	''' escaped again; "&lt;" becomes "&amp;lt;", not "&amp;amp;lt;". Single quotes are left
	''' unchanged.
	''' </summary>
	Public Function ConvertToSpecialChars(ByVal _strInString As String) As String

		_strInString = Replace(_strInString, "&", "&amp;")
		_strInString = Replace(_strInString, Chr(34), "&quot;")
		_strInString = Replace(_strInString, ">", "&gt;")
		_strInString = Replace(_strInString, "<", "&lt;")

		Return _strInString

	End Function

	Public Function GUIDGen() As String

		Dim strGUID As String
		strGUID = System.Guid.NewGuid().ToString()

		Return strGUID

	End Function

	Public Function ConvertQuotes(ByVal strIn As String) As String

		strIn = Replace(strIn, Chr(39), Chr(34))
		Return strIn

	End Function

	''' <summary>
	''' Randomize seeds Rnd from the system timer. Rnd returns values in [0, 1), so the product lies
	''' in [39, 127), and because CInt rounds, the character codes span 39 through 127.
	''' </summary>
	Public Function QSKeyGen(ByVal intKeyLength As Integer) As String

		Dim intCount As Integer

		Dim minNum As Int32 = 39
		Dim maxNum As Int32 = 126
		Dim intAscValue As Integer

		Randomize()

		Dim strNewString As String = ""

		For intCount = 1 To intKeyLength

			intAscValue = CInt(((maxNum - minNum + 1) * Rnd()) + minNum)
			strNewString += Chr(intAscValue) + ""

		Next

		Return strNewString

	End Function

	''' <summary>
	''' Adds the code of each key character to the code of each source character, both offset by 39,
	''' and wraps modulo 88. For example, a key code of 50 and source "A" (65) give 11 + 26 = 37,
	''' which becomes 76, "L". Empty input or an empty key returns "".
	''' </summary>
	Public Function EncryptString(ByVal strSourceString As String) As String

		Dim intNewSourceAscii As Integer
		Dim intNewKeyAscii As Integer
		Dim intKeyLoop As Integer
		Dim intStringKeyLoop As Integer
		Dim intVernamKey As Integer
		Dim intVernamSource As Integer
		Dim intKeyCharAt As Integer
		Dim intStringCount As Integer

		Dim strNewString As String = ""

		If strSourceString = "" Or strKey = "" Then
		Else

			' Every "&" is turned into "*" before encryption, and DecryptString turns every "*"
			' back into "&", so a "*" in the original also comes back as "&".
			strSourceString = Replace(strSourceString, "&", "*")

			intStringKeyLoop = 0

			For intStringCount = 1 To Len(strSourceString)

				intKeyLoop = intStringKeyLoop * Len(strKey)

				' Cycles through the key. With a key of length 4, positions 1 to 4 use key
				' characters 1 to 4, position 5 moves the block on and uses character 1, and
				' position 6 gives 6 - 4 = 2.
				If intStringCount - intKeyLoop > Len(strKey) Then
					intStringKeyLoop += 1
					intKeyCharAt = 1
				Else
					intKeyCharAt = intStringCount - intKeyLoop
				End If

				intNewKeyAscii = Asc(Mid(strKey, intKeyCharAt, 1)) - 39
				intVernamSource = Asc(Mid(strSourceString, intStringCount, 1)) - 39
				intVernamKey = intVernamSource + intNewKeyAscii

				' One subtraction of 88 is enough only when the source and key codes both lie
				' between 39 and 126.
				If intVernamKey > 87 Then
					intVernamKey = intVernamKey - 88
				End If

				intVernamKey = intVernamKey + 39
				intNewSourceAscii = intVernamKey
				strNewString += Chr(intNewSourceAscii)

			Next

		End If

		Return strNewString

	End Function


	''' <summary>
	''' Reverses EncryptString with the same key walk: subtracting the key gives 37 - 11 = 26, plus
	''' 39 is 65, which turns "L" back into "A" in the example above.
	''' </summary>
	Public Function DecryptString(ByVal strSourceString As String) As String

		Dim intKeyLoop As Integer
		Dim intNewSourceAscii As Integer
		Dim intNewKeyAscii As Integer
		Dim intStringKeyLoop As Integer
		Dim intVernamKey As Integer
		Dim intVernamSource As Integer
		Dim intKeyCharAt As Integer
		Dim intStringCount As Integer

		Dim strNewString As String = ""

		If strSourceString = "" Or strKey = "" Then
		Else

			intStringKeyLoop = 0

			For intStringCount = 1 To Len(strSourceString)

				intKeyLoop = intStringKeyLoop * Len(strKey)

				If intStringCount - intKeyLoop > Len(strKey) Then
					intStringKeyLoop += 1
					intKeyCharAt = 1
				Else
					intKeyCharAt = intStringCount - intKeyLoop
				End If

				intNewKeyAscii = Asc(Mid(strKey, intKeyCharAt, 1)) - 39
				intVernamSource = Asc(Mid(strSourceString, intStringCount, 1)) - 39
				intVernamKey = intVernamSource - intNewKeyAscii

				If intVernamKey < 0 Then
					intVernamKey = intVernamKey + 88
				End If

				intVernamKey = intVernamKey + 39
				intNewSourceAscii = intVernamKey
				strNewString += Chr(intNewSourceAscii)

			Next

			strNewString = Replace(strNewString, "*", "&")

		End If

		Return strNewString

	End Function


	''' <summary>
	''' Decrypts the text, reads its CHECKSUM field, removes that field and compares the stored
	''' value with the sum of the remaining characters. For example, "id=5&amp;CHECKSUM=319" passes
	''' because "id=5" sums to 105 + 100 + 61 + 53 = 319. A non-numeric stored value counts as 0.
	''' </summary>
	Public Function ValidateQSCheckSum(ByVal strSourceString As String) As Boolean

		Dim intEncCheckSum As Integer
		Dim intCalcCheckSum As Integer

		Dim strNewString As String = DecryptString(strSourceString)
		Dim blnRetVal As Boolean

		Dim strEncCheckSum As String = RequestDString("checksum", strNewString)

		If Not IsNumeric(strEncCheckSum) Then
			intEncCheckSum = 0
		Else
			intEncCheckSum = CInt(strEncCheckSum)
		End If

		' Replace matches case-sensitively here, while RequestDString matched the field name in
		' any case, so the field must appear in the text exactly as "&CHECKSUM=" followed by the
		' number in plain form to be removed.
		strNewString = Replace(strNewString, "&CHECKSUM=" + CStr(intEncCheckSum), "")
		intCalcCheckSum = CalcCheckSum(strNewString)

		If Int(intEncCheckSum) = Int(intCalcCheckSum) Then
			blnRetVal = True
		Else
			blnRetVal = False
		End If

		Return blnRetVal

	End Function


	''' <summary>
	''' Sums the character codes as returned by Asc; an empty string gives 0.
	''' </summary>
	Public Function CalcCheckSum(ByVal strSourceString As String) As Integer

		Dim intCount As Integer
		Dim intCheckSum As Integer = 0

		If strSourceString = "" Then
			'Do nothing
		Else

			For intCount = 1 To Len(strSourceString)
				intCheckSum += Asc(Mid(strSourceString, intCount, 1))
			Next

		End If

		Return intCheckSum

	End Function


	''' <summary>
	''' Returns the value of a field in "name=value&amp;name=value" text, matching the name in any
	''' case, or "" if the field is absent.
	''' </summary>
	Public Function RequestDString(ByVal strFieldName As String, ByVal strSourceString As String) As String

		Dim intStartInStr As Integer
		Dim blnStringTrigger As Boolean
		Dim strNewString As String = ""
		Dim strChar As String

		blnStringTrigger = False
		' Putting "&" in front of both strings lets a field at the very start match and stops "id"
		' from matching inside "userid". For "a=1&id=5" with field "id", the match is found at 5,
		' and adding 3 points at the "5".
		intStartInStr = InStr(UCase("&" + strSourceString), UCase("&" + strFieldName + "="))

		If Not intStartInStr = 0 Then
			intStartInStr += Len(strFieldName) + 1

			Do

				If intStartInStr > Len(strSourceString) Then
					blnStringTrigger = True
				Else

					strChar = Mid(strSourceString, intStartInStr, 1)

					If Not strChar = "&" Then
						strNewString += strChar
						intStartInStr += 1
					Else
						blnStringTrigger = True
					End If

				End If

			Loop Until blnStringTrigger = True

		End If

		Return strNewString

	End Function


	''' <summary>
	''' Joins the uppercase hex of each character code without padding, so "Az" gives "41" and "7A",
	''' that is "417A". A code below 16 gives one digit, which HexToWord's fixed pairs cannot split
	''' back.
	''' </summary>
	Public Function WordToHex(ByVal strEncKey As String) As String

		Dim intCount As Integer
		Dim intEncLen As Integer

		Dim strChar As String = ""
		Dim strAscii As String = ""
		Dim strHex As String = ""

		Dim strNewKey As String = ""

		intEncLen = Len(strEncKey)
		For intCount = 1 To intEncLen

			strChar = Mid(strEncKey, intCount, 1)
			strAscii = Asc(strChar)
			strHex = Hex(strAscii)
			strNewKey = strNewKey + strHex

		Next

		Return strNewKey

	End Function


	Public Function HexToWord(ByVal strAscKey As String) As String

		Dim intCount As Integer
		Dim intLen As Integer
		Dim intHex As Int32 = 0

		Dim strChar As String = ""
		Dim strAscii As String = ""

		Dim strCharIn As String = ""
		Dim strNewKey As String = ""

		strMessage = "strAscKey=" + strAscKey
		' Dividing gives a Double that is rounded to even when stored in the Integer, so an odd
		' length of 5 reads 2 pairs and 7 reads 4.
		intLen = Len(strAscKey) / 2

		For intCount = 1 To intLen

			strCharIn = Mid(strAscKey, (2 * intCount - 2) + 1, 2)
			intHex = FromHexToDecimal(strCharIn)

			strChar = Chr(intHex)
			strNewKey = strNewKey + strChar

		Next

		Return strNewKey

	End Function


	''' <summary>
	''' "7A" gives 7 * 16 + 10 = 122. The first character is compared as a string against "9"; only
	''' uppercase A to F are decoded, and any other letter yields HexaToDigit's default of 0.
	''' </summary>
	Public Function FromHexToDecimal(ByVal HexaString As String) As Integer

		Dim FirstPart As String
		Dim SecondPart As String
		Dim FirstPartInt As Integer
		Dim SecondPartInt As Integer
		Dim intOut As Int32

		FirstPart = Left(HexaString, 1)
		SecondPart = Right(HexaString, 1)
		'okay call our conversion routine function
		If FirstPart <= "9" Then
			FirstPartInt = CInt(FirstPart) * 16
		Else
			FirstPartInt = HexaToDigit(FirstPart) * 16
		End If

		SecondPartInt = HexaToDigit(SecondPart)
		intOut = FirstPartInt + SecondPartInt
		Return intOut

	End Function

	Public Function HexaToDigit(ByVal strHexaChar As String) As Integer

		Select Case strHexaChar
			Case "0"
				HexaToDigit = 0
			Case "1"
				HexaToDigit = 1
			Case "2"
				HexaToDigit = 2
			Case "3"
				HexaToDigit = 3
			Case "4"
				HexaToDigit = 4
			Case "5"
				HexaToDigit = 5
			Case "6"
				HexaToDigit = 6
			Case "7"
				HexaToDigit = 7
			Case "8"
				HexaToDigit = 8
			Case "9"
				HexaToDigit = 9
			Case "A"
				HexaToDigit = 10
			Case "B"
				HexaToDigit = 11
			Case "C"
				HexaToDigit = 12
			Case "D"
				HexaToDigit = 13
			Case "E"
				HexaToDigit = 14
			Case "F"
				HexaToDigit = 15
		End Select

	End Function


	''' <summary>
	''' Joins decimal character codes with no separators, so "Az" gives "65122".
	''' </summary>
	Public Function WordToASC(ByVal strEncKey As String) As String

		Dim intCount As Integer
		Dim intEncLen As Integer

		Dim strChar As String = ""
		Dim strAscii As String = ""

		Dim strNewKey As String = ""


		intEncLen = Len(strEncKey)

		For intCount = 1 To intEncLen

			strChar = Mid(strEncKey, intCount, 1)
			strAscii = Asc(strChar)
			strNewKey = strNewKey + strAscii

		Next

		Return strNewKey

	End Function


	''' <summary>
	''' Reads the input two digits at a time, so it turns WordToASC output back into text only when
	''' every code lies between 10 and 99. An odd length is padded with "0", a pair of "00" becomes
	''' a space, and any non-numeric pair makes the whole result "".
	''' </summary>
	Public Function ASCToWord(ByVal strAscKey As String) As String

		Dim intCount As Integer
		Dim intLen As Integer
		Dim strCharIn As String = ""
		Dim strLenCheck As Integer

		Dim strChar As String = ""
		Dim strNewKey As String = ""

		strLenCheck = Len(strAscKey) Mod 2
		If strLenCheck > 0 Then
			strAscKey = strAscKey + "0"
		End If

		strMessage = "strAscKey=" + strAscKey

		intLen = Len(strAscKey) / 2

		Try
			For intCount = 1 To intLen

				strCharIn = Mid(strAscKey, (2 * intCount - 2) + 1, 2)

				If CInt(strCharIn) > 0 Then
					strChar = Chr(CInt(strCharIn))
				Else
					strChar = " "
				End If

				strNewKey = strNewKey + strChar

			Next
		Catch ex As Exception
			strNewKey = ""
		End Try
		Return strNewKey

	End Function


	''' <summary>
	''' Returns the input last recorded by HexToWord or ASCToWord.
	''' </summary>
	Public Function ReturnMessage() As String
		Return strMessage
	End Function

End Class
