''' <summary>
''' Text and number conversions. A value that does not convert gives 0, False or an empty string.
''' </summary>
Partial Public Class cUtilities

    Public Enum EncodingFormat
        ASCII
        eASCII
        [BYTE]
        UTF8
        Unicode
    End Enum

    Private Shared ReadOnly m_objInvariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>The text, or an empty string for Nothing.</summary>
    Public Shared Function StringtoString(ByVal szValue As String) As String
        If szValue Is Nothing Then Return String.Empty
        Return szValue
    End Function

    Public Shared Function StringValue(ByVal szValue As String) As String
        Return StringtoString(szValue)
    End Function

    Public Shared Function IsNullOrEmpty(ByVal szValue As String) As Boolean
        Return String.IsNullOrEmpty(szValue) OrElse szValue.Trim.Length = 0
    End Function

    Public Shared Function ObjectToString(ByVal objValue As Object) As String
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return String.Empty
        Return objValue.ToString()
    End Function

    Public Shared Function ObjectToLong(ByVal objValue As Object) As Long
        Return StringToLong(ObjectToString(objValue))
    End Function

    Public Shared Function ObjectToInt(ByVal objValue As Object) As Integer
        Return StringToInt(ObjectToString(objValue))
    End Function

    Public Shared Function ObjectToDouble(ByVal objValue As Object) As Double
        Return StringToDouble(ObjectToString(objValue))
    End Function

    Public Shared Function ObjectToBool(ByVal objValue As Object) As Boolean
        If TypeOf objValue Is Boolean Then Return CBool(objValue)
        Return StringToBool(ObjectToString(objValue))
    End Function

    ''' <summary>Whole number in the text, or 0 (a number past Integer's range gives 0 too).</summary>
    Public Shared Function StringToInt(ByVal szValue As String) As Integer
        Dim lValue As Long = StringToLong(szValue)
        If lValue > Integer.MaxValue OrElse lValue < Integer.MinValue Then Return 0
        Return CInt(lValue)
    End Function

    Public Shared Function IntFromString(ByVal szValue As String) As Integer
        Return StringToInt(szValue)
    End Function

    Public Shared Function LongFromString(ByVal szValue As String) As Long
        Return StringToLong(szValue)
    End Function

    ''' <summary>Number in the text, read with "." as the decimal point, or 0: "12.50" gives 12.5.</summary>
    Public Shared Function StringToDouble(ByVal szValue As String) As Double
        Dim dRet As Double
        If Double.TryParse(Trim(szValue), Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, m_objInvariant, dRet) Then
            Return dRet
        End If
        Return 0
    End Function

    Public Shared Function DoubleFromString(ByVal szValue As String) As Double
        Return StringToDouble(szValue)
    End Function

    Public Shared Function StringToSingle(ByVal szValue As String) As Single
        Return CSng(StringToDouble(szValue))
    End Function

    Public Shared Function StringToDecimal(ByVal szValue As String) As Decimal
        Dim dRet As Decimal
        If Decimal.TryParse(Trim(szValue), Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, m_objInvariant, dRet) Then
            Return dRet
        End If
        Return 0
    End Function

    Public Shared Function FormatToDecimal(ByVal dValue As Double) As Decimal
        Return CDec(Math.Round(dValue, 2, MidpointRounding.AwayFromZero))
    End Function

    ''' <summary>
    ''' An amount held in minor units (pence, cents) as digits: "1250" gives 12.5. Text holding a
    ''' decimal point is read as it stands.
    ''' </summary>
    Public Shared Function DoubleFromLongString(ByVal szValue As String) As Double
        If szValue Is Nothing Then Return 0
        If szValue.Contains(".") Then Return StringToDouble(szValue)
        Return StringToLong(szValue) / 100
    End Function

    Public Shared Function LongStringToDouble(ByVal szValue As String) As Double
        Return DoubleFromLongString(szValue)
    End Function

    ''' <summary>True for "1", "true", "yes", "y", "t" and "on" in any case.</summary>
    Public Shared Function StringToBool(ByVal szValue As String) As Boolean
        Select Case Trim(StringtoString(szValue)).ToLower
            Case "1", "true", "yes", "y", "t", "on", "-1"
                Return True
        End Select
        Return False
    End Function

    Public Shared Function BoolFromString(ByVal szValue As String) As Boolean
        Return StringToBool(szValue)
    End Function

    Public Shared Function TrueFalse(ByVal szValue As String) As Boolean
        Return StringToBool(szValue)
    End Function

    Public Shared Function BoolToNumber(ByVal bValue As Boolean) As String
        Return If(bValue, "1", "0")
    End Function

    Public Shared Function BoolToYesNO(ByVal bValue As Boolean) As String
        Return If(bValue, "Yes", "No")
    End Function

    Public Shared Function isNumber(ByVal chValue As Char) As Boolean
        Return Char.IsDigit(chValue)
    End Function

    ''' <summary>True when the text holds at least one character and every one is a digit.</summary>
    Public Shared Function AllNumbers(ByVal szValue As String) As Boolean
        If String.IsNullOrEmpty(szValue) Then Return False
        For Each c As Char In szValue
            If Char.IsDigit(c) = False Then Return False
        Next
        Return True
    End Function

    ''' <summary>The digits of the text as a number: "AB-123x4" gives 1234.</summary>
    Public Shared Function GetNumbers(ByVal szValue As String) As Long
        Dim objRet As New System.Text.StringBuilder
        For Each c As Char In StringtoString(szValue)
            If Char.IsDigit(c) Then objRet.Append(c)
        Next
        Return StringToLong(objRet.ToString())
    End Function

    Public Shared Function hextoLong(ByVal szHex As String) As Long
        Dim lRet As Long
        If Long.TryParse(Trim(StringtoString(szHex)), Globalization.NumberStyles.HexNumber, m_objInvariant, lRet) Then Return lRet
        Return 0
    End Function

    ''' <summary>Each character's code as two hex digits, space separated: "AB" gives "41 42".</summary>
    Public Shared Function StringToHex(ByVal szValue As String) As String
        Dim arrParts As New List(Of String)
        For Each c As Char In StringtoString(szValue)
            arrParts.Add(AscW(c).ToString("X2"))
        Next
        Return String.Join(" ", arrParts)
    End Function

    ''' <summary>A binary digit string as its value: "1010" gives 10.</summary>
    Public Shared Function BinaryToValue(ByVal szBinary As String) As Long
        Dim lRet As Long = 0
        For Each c As Char In Trim(StringtoString(szBinary))
            If c <> "0"c AndAlso c <> "1"c Then Return 0
            lRet = lRet * 2 + If(c = "1"c, 1, 0)
        Next
        Return lRet
    End Function

    Public Shared Function GetBitValue(ByVal iValue As Integer, ByVal iBit As Integer) As Boolean
        Return (iValue And (1 << iBit)) <> 0
    End Function

    ''' <summary>The quotient, with the remainder left in iRemainder.</summary>
    Public Shared Function DivRem(ByVal iValue As Integer, ByVal iDivisor As Integer, ByRef iRemainder As Integer) As Integer
        Return Math.DivRem(iValue, iDivisor, iRemainder)
    End Function

    Public Shared Function RoundUp(ByVal dValue As Double, ByVal iDP As Integer) As Double
        Dim dFactor As Double = Math.Pow(10, iDP)
        Return Math.Ceiling(Math.Round(dValue * dFactor, 6)) / dFactor
    End Function

    ''' <summary>The value rounded up to the next whole unit (100 of the minor unit); a whole value stays.</summary>
    Public Shared Function RoundNext100(ByVal dValue As Decimal) As Decimal
        Return Math.Ceiling(dValue)
    End Function

    ''' <summary>True when szValue is a number (sign and decimal point allowed).</summary>
    Public Shared Function isStringNumber(ByVal szValue As String) As Boolean
        Dim dValue As Decimal
        Return Not String.IsNullOrEmpty(szValue) AndAlso Decimal.TryParse(szValue.Trim, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, dValue)
    End Function

    ''' <summary>The host name of a URL ("https://host:443/path" gives "host"); empty when it isn't one.</summary>
    Public Shared Function HostFromURL(ByVal szURL As String) As String
        Dim objUri As Uri = Nothing
        If String.IsNullOrEmpty(szURL) Then Return String.Empty
        If Not Uri.TryCreate(If(szURL.Contains("://"), szURL, "http://" & szURL), UriKind.Absolute, objUri) Then Return String.Empty
        Return objUri.Host
    End Function

    Public Shared Function RoundDown(ByVal dValue As Double, ByVal iDP As Integer) As Double
        Dim dFactor As Double = Math.Pow(10, iDP)
        Return Math.Floor(Math.Round(dValue * dFactor, 6)) / dFactor
    End Function

    ''' <summary>True when the value has no more than iDP decimal places: 1.25 at 2 is, 1.255 is not.</summary>
    Public Shared Function ValueCorrectDP(ByVal dValue As Double, ByVal iDP As Integer) As Boolean
        Return Math.Abs(Math.Round(dValue, iDP) - dValue) < 0.0000001
    End Function

    ''' <summary>The tax held within a gross amount at the rate in percent: 120 at 20 gives 20.</summary>
    Public Shared Function CalcTaxOnGross(ByVal dGross As Decimal, ByVal dRate As Decimal) As Decimal
        If dRate = -100 Then Return 0
        Return Math.Round(dGross - dGross / (1 + dRate / 100), 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>The value with iDP decimal places (two when not given) and "." or the separator given: 12.5 gives "12.50".</summary>
    Public Shared Function FormatNumber(ByVal dValue As Double, Optional ByVal iDP As Integer = 2, Optional ByVal szDecimalSeparator As String = ".") As String
        Dim szRet As String = Math.Round(dValue, iDP, MidpointRounding.AwayFromZero).ToString("F" & iDP, m_objInvariant)
        If iDP > 0 AndAlso szDecimalSeparator <> "." Then
            szRet = szRet.Replace(".", StringtoString(szDecimalSeparator))
        End If
        Return szRet
    End Function

    ''' <summary>An amount with two decimal places and no symbol: -3.5 gives "-3.50".</summary>
    Public Shared Function FormatVal(ByVal dValue As Double) As String
        Return FormatVal(String.Empty, dValue)
    End Function

    ''' <summary>An amount after the currency symbol, the minus sign first: "£", -3.5 gives "-£3.50".</summary>
    Public Shared Function FormatVal(ByVal szCurrencySymbol As String, ByVal dValue As Double) As String
        Dim szRet As String = StringtoString(szCurrencySymbol) & Format(Math.Abs(dValue), "#0.00")
        If dValue < 0 Then szRet = "-" & szRet
        Return szRet
    End Function

    Public Shared Function FormatValAsString(ByVal dValue As Double) As String
        Return FormatVal(dValue)
    End Function

    Public Shared Function FormatDouble(ByVal dValue As Double) As String
        Return FormatVal(dValue)
    End Function

    ''' <summary>"1 Day" or "n Days".</summary>
    Public Shared Function FormatDaysString(ByVal iDays As Integer) As String
        Return iDays & If(iDays = 1, " Day", " Days")
    End Function

    Public Shared Function PadStars(ByVal iLength As Integer) As String
        Return New String("*"c, Math.Max(0, iLength))
    End Function

    Public Shared Function ReverseString(ByVal szValue As String) As String
        Dim arrChars() As Char = StringtoString(szValue).ToCharArray()
        Array.Reverse(arrChars)
        Return New String(arrChars)
    End Function

    Public Shared Sub RemoveSpaces(ByRef szValue As String)
        szValue = StringtoString(szValue).Replace(" ", String.Empty)
    End Sub

    ''' <summary>Replaces every occurrence of the placeholder in the text with the value (case-insensitive).</summary>
    Public Shared Sub ReplaceString2(ByRef szText As String, ByVal szFind As String, ByVal objValue As Object)
        szText = Replace(StringtoString(szText), szFind, ObjectToString(objValue), 1, -1, CompareMethod.Text)
    End Sub

    Public Shared Function RemoveVBCRLf(ByVal szValue As String) As String
        Return StringtoString(szValue).Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)
    End Function

    ''' <summary>Trims the value and makes Nothing an empty string.</summary>
    Public Shared Sub FixField(ByRef szValue As String)
        szValue = Trim(StringtoString(szValue))
    End Sub

    ''' <summary>Every character but letters, digits and "-_.~" percent-encoded.</summary>
    Public Shared Function UrlEncode(ByVal szText As String) As String
        Return UrlEncode2(szText)
    End Function

    ''' <summary>As UrlEncode, with spaces sent as "+" as a form body does.</summary>
    Public Shared Function UrlEncode3(ByVal szText As String) As String
        Return UrlEncode2(szText).Replace("%20", "+")
    End Function

    ''' <summary>Adds "name=value" (value percent-encoded) to a form body, "&amp;" between fields.</summary>
    Public Shared Sub AddRequestField(ByRef szRequest As String, ByVal szName As String, ByVal szValue As String)
        If StringtoString(szRequest).Length > 0 Then szRequest &= "&"
        szRequest &= szName & "=" & UrlEncode2(szValue)
    End Sub

    ''' <summary>Adds "name=value" to a query string, "?" before the first and "&amp;" before the rest.</summary>
    Public Shared Sub AddParams(ByRef szParams As String, ByVal szParam As String)
        szParams = StringtoString(szParams) & If(StringtoString(szParams).Length = 0, "?", "&") & szParam
    End Sub

    ''' <summary>Splits on the separator text, dropping empty parts.</summary>
    Public Shared Function SplitString(ByVal szText As String, ByVal szSeparator As String) As ArrayList
        Return New ArrayList(StringtoString(szText).Split(New String() {szSeparator}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    ''' <summary>
    ''' Wraps the text at spaces into lines of at most iWidth characters (half that when it prints
    ''' double width); a word longer than a line is cut.
    ''' </summary>
    Public Shared Function SplitLine(ByVal szText As String, ByVal bDoubleWidth As Boolean, ByVal iWidth As Integer) As ArrayList
        Dim arrRet As New ArrayList
        Dim iMax As Integer = Math.Max(1, If(bDoubleWidth, iWidth \ 2, iWidth))
        Dim szLine As String = String.Empty
        For Each szWord As String In StringtoString(szText).Split(" "c)
            While szWord.Length > iMax
                If szLine.Length > 0 Then arrRet.Add(szLine) : szLine = String.Empty
                arrRet.Add(szWord.Substring(0, iMax))
                szWord = szWord.Substring(iMax)
            End While
            If szLine.Length = 0 Then
                szLine = szWord
            ElseIf szLine.Length + 1 + szWord.Length <= iMax Then
                szLine &= " " & szWord
            Else
                arrRet.Add(szLine)
                szLine = szWord
            End If
        Next
        If szLine.Length > 0 OrElse arrRet.Count = 0 Then arrRet.Add(szLine)
        Return arrRet
    End Function

    ''' <summary>The card number with all but its first six and last four digits as "*".</summary>
    Public Shared Function MaskCard(ByVal szCardNo As String) As String
        szCardNo = Trim(StringtoString(szCardNo))
        If szCardNo.Length <= 10 Then Return MaskCardShowLast4(szCardNo)
        Return szCardNo.Substring(0, 6) & New String("*"c, szCardNo.Length - 10) & szCardNo.Substring(szCardNo.Length - 4)
    End Function

    ''' <summary>The card number with all but its last four characters as "*".</summary>
    Public Shared Function MaskCardShowLast4(ByVal szCardNo As String) As String
        szCardNo = Trim(StringtoString(szCardNo))
        If szCardNo.Length <= 4 Then Return szCardNo
        Return New String("*"c, szCardNo.Length - 4) & szCardNo.Substring(szCardNo.Length - 4)
    End Function

    ''' <summary>Title, first and last name joined by single spaces, the empty ones left out.</summary>
    Public Shared Function FormatName(ByVal szTitle As String, ByVal szFirstName As String, ByVal szLastName As String) As String
        Dim arrParts As New List(Of String)
        For Each szPart As String In New String() {szTitle, szFirstName, szLastName}
            If Trim(StringtoString(szPart)).Length > 0 Then arrParts.Add(Trim(szPart))
        Next
        Return String.Join(" ", arrParts)
    End Function

    ''' <summary>As FormatName; with no name at all, "Customer n" for a customer number above 0.</summary>
    Public Shared Function MakeName(ByVal lCustomerNo As Long, ByVal szTitle As String, ByVal szFirstName As String, ByVal szLastName As String) As String
        Dim szName As String = FormatName(szTitle, szFirstName, szLastName)
        If szName.Length = 0 AndAlso lCustomerNo > 0 Then
            szName = cUsrTxt.Txt("Customer #1", CStr(lCustomerNo))
        End If
        Return szName
    End Function

    ''' <summary>The address lines and post code that are not empty, one a line.</summary>
    Public Shared Function FormatAddress(ByVal szAddress1 As String, ByVal szAddress2 As String, ByVal szAddress3 As String, ByVal szAddress4 As String, ByVal szPostCode As String) As String
        Dim arrParts As New List(Of String)
        For Each szPart As String In New String() {szAddress1, szAddress2, szAddress3, szAddress4, szPostCode}
            If Trim(StringtoString(szPart)).Length > 0 Then arrParts.Add(Trim(szPart))
        Next
        Return String.Join(vbCrLf, arrParts)
    End Function

    Private Shared ReadOnly m_arrNumberWords() As String = {"Zero", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
        "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
    Private Shared ReadOnly m_arrTensWords() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}

    ''' <summary>The number in English words: 21 gives "Twenty One", 105 gives "One Hundred And Five".</summary>
    Public Shared Function GetNumberWords(ByVal lNumber As Long) As String
        If lNumber < 0 Then Return "Minus " & GetNumberWords(-lNumber)
        If lNumber < 20 Then Return m_arrNumberWords(CInt(lNumber))
        If lNumber < 100 Then Return (m_arrTensWords(CInt(lNumber \ 10)) & If(lNumber Mod 10 > 0, " " & m_arrNumberWords(CInt(lNumber Mod 10)), ""))
        For Each objUnit As KeyValuePair(Of Long, String) In New KeyValuePair(Of Long, String)() {
                New KeyValuePair(Of Long, String)(1000000000, "Billion"), New KeyValuePair(Of Long, String)(1000000, "Million"),
                New KeyValuePair(Of Long, String)(1000, "Thousand"), New KeyValuePair(Of Long, String)(100, "Hundred")}
            If lNumber >= objUnit.Key Then
                Dim lRest As Long = lNumber Mod objUnit.Key
                Return GetNumberWords(lNumber \ objUnit.Key) & " " & objUnit.Value &
                    If(lRest = 0, "", If(lRest < 100, " And ", " ") & GetNumberWords(lRest))
            End If
        Next
        Return String.Empty
    End Function

    Private Const BASE36_DIGITS As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    ' Base 34 leaves out the letters I and O, which read as 1 and 0.
    Private Const BASE34_DIGITS As String = "0123456789ABCDEFGHJKLMNPQRSTUVWXYZ"

    Private Shared Function EncodeInBase(ByVal lValue As Long, ByVal szDigits As String) As String
        If lValue <= 0 Then Return "0"
        Dim szRet As String = String.Empty
        While lValue > 0
            szRet = szDigits(CInt(lValue Mod szDigits.Length)) & szRet
            lValue \= szDigits.Length
        End While
        Return szRet
    End Function

    Public Shared Function Base36Encode(ByVal lValue As Long) As String
        Return EncodeInBase(lValue, BASE36_DIGITS)
    End Function

    Public Shared Function Base34Encode(ByVal lValue As Long) As String
        Return EncodeInBase(lValue, BASE34_DIGITS)
    End Function

    ''' <summary>
    ''' The Luhn (mod 10) check digit of the digits in szNumber, as text after szPrefix: "7992739871"
    ''' gives "3".
    ''' </summary>
    Public Shared Function Mod10Checkdigit2(ByVal szNumber As String, ByVal szPrefix As String) As String
        Dim iSum As Integer = 0
        Dim bDouble As Boolean = True
        Dim szDigits As String = StringtoString(szNumber)
        For i As Integer = szDigits.Length - 1 To 0 Step -1
            If Char.IsDigit(szDigits(i)) Then
                Dim iDigit As Integer = AscW(szDigits(i)) - 48
                If bDouble Then iDigit *= 2 : If iDigit > 9 Then iDigit -= 9
                iSum += iDigit
                bDouble = Not bDouble
            End If
        Next
        Return StringtoString(szPrefix) & ((10 - iSum Mod 10) Mod 10).ToString()
    End Function

    ''' <summary>True when the card number's last digit is its Luhn check digit.</summary>
    Public Shared Function ValidLuhn(ByVal szCardNo As String) As Boolean
        szCardNo = Trim(StringtoString(szCardNo))
        If szCardNo.Length < 2 OrElse AllNumbers(szCardNo) = False Then Return False
        Return Mod10Checkdigit2(szCardNo.Substring(0, szCardNo.Length - 1), "") = szCardNo.Substring(szCardNo.Length - 1)
    End Function

    ''' <summary>True for an 8, 12, 13 or 14 digit GTIN whose last digit is its check digit.</summary>
    Public Shared Function IsValidGtin(ByVal szCode As String) As Boolean
        szCode = Trim(StringtoString(szCode))
        If AllNumbers(szCode) = False OrElse Array.IndexOf(New Integer() {8, 12, 13, 14}, szCode.Length) < 0 Then Return False
        Dim iSum As Integer = 0
        For i As Integer = szCode.Length - 2 To 0 Step -1
            iSum += (AscW(szCode(i)) - 48) * If((szCode.Length - 2 - i) Mod 2 = 0, 3, 1)
        Next
        Return (10 - iSum Mod 10) Mod 10 = AscW(szCode(szCode.Length - 1)) - 48
    End Function

    ''' <summary>XOR of the bytes (a block check character).</summary>
    Public Shared Function CalcBCCFromBytes(ByVal arrBytes() As Byte) As Integer
        Dim iBcc As Integer = 0
        If arrBytes IsNot Nothing Then
            For Each b As Byte In arrBytes
                iBcc = iBcc Xor b
            Next
        End If
        Return iBcc
    End Function

    ''' <summary>XOR of the characters' byte values, as ISO framing takes it.</summary>
    Public Shared Function CalcBCCISO(ByVal szData As String) As Byte
        Return CByte(CalcBCCFromBytes(ConvertStringToByteArray(szData, EncodingFormat.BYTE)))
    End Function

    ''' <summary>Sum of the character codes, as hex: a cheap check that a text has not changed.</summary>
    Public Shared Function StringChecksum(ByVal szData As String) As String
        Dim lSum As Long = 0
        For Each c As Char In StringtoString(szData)
            lSum = (lSum + AscW(c)) And &HFFFFFFFFL
        Next
        Return lSum.ToString("X8")
    End Function

    ''' <summary>The text's bytes: one byte a character for BYTE (codes above 255 lose their high bits).</summary>
    Public Shared Function ConvertStringToByteArray(ByVal szData As String, ByVal eFormat As EncodingFormat) As Byte()
        szData = StringtoString(szData)
        Select Case eFormat
            Case EncodingFormat.BYTE
                Dim arrRet(szData.Length - 1) As Byte
                For i As Integer = 0 To szData.Length - 1
                    arrRet(i) = CByte(AscW(szData(i)) And &HFF)
                Next
                Return arrRet
            Case EncodingFormat.UTF8
                Return System.Text.Encoding.UTF8.GetBytes(szData)
            Case EncodingFormat.Unicode
                Return System.Text.Encoding.Unicode.GetBytes(szData)
            Case Else
                Return System.Text.Encoding.ASCII.GetBytes(szData)
        End Select
    End Function

    Public Shared Function ConvertByteArrayToString(ByVal arrData() As Byte, ByVal eFormat As EncodingFormat) As String
        If arrData Is Nothing Then Return String.Empty
        Select Case eFormat
            Case EncodingFormat.BYTE
                Dim objRet As New System.Text.StringBuilder(arrData.Length)
                For Each b As Byte In arrData
                    objRet.Append(ChrW(b))
                Next
                Return objRet.ToString()
            Case EncodingFormat.UTF8
                Return System.Text.Encoding.UTF8.GetString(arrData)
            Case EncodingFormat.Unicode
                Return System.Text.Encoding.Unicode.GetString(arrData)
            Case Else
                Return System.Text.Encoding.ASCII.GetString(arrData)
        End Select
    End Function

    Public Shared Function StringToByteArray(ByVal szData As String) As Byte()
        Return ConvertStringToByteArray(szData, EncodingFormat.BYTE)
    End Function

    ''' <summary>Appends one byte to the array, creating it when it is Nothing.</summary>
    Public Shared Sub AddByteToArray(ByVal bValue As Byte, ByRef arrBytes() As Byte)
        If arrBytes Is Nothing Then
            ReDim arrBytes(0)
        Else
            ReDim Preserve arrBytes(arrBytes.Length)
        End If
        arrBytes(arrBytes.Length - 1) = bValue
    End Sub

    ''' <summary>
    ''' Appends arrFrom to arrTo, or with a length and start, that many bytes of arrFrom from the start
    ''' (fewer where arrFrom ends first).
    ''' </summary>
    Public Shared Sub AddToArray(ByVal arrFrom() As Byte, ByRef arrTo() As Byte, Optional ByVal lLength As Long = -1, Optional ByVal lStart As Long = 0)
        If arrFrom Is Nothing Then Return
        If lLength < 0 OrElse lStart + lLength > arrFrom.Length Then lLength = Math.Max(0, arrFrom.Length - lStart)
        Dim lOld As Long = If(arrTo Is Nothing, 0, arrTo.Length)
        ReDim Preserve arrTo(CInt(lOld + lLength - 1))
        Array.Copy(arrFrom, lStart, arrTo, lOld, lLength)
    End Sub

    Public Shared Function ToBase64String(ByVal szText As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(StringtoString(szText)))
    End Function

    Public Shared Function ConvertToBase64String(ByVal szText As String) As String
        Return ToBase64String(szText)
    End Function

    ''' <summary>The UTF-8 text held in Base64, or an empty string where it is not Base64.</summary>
    Public Shared Function FromBase64String(ByVal szBase64 As String) As String
        Try
            Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(Trim(StringtoString(szBase64))))
        Catch ex As FormatException
            Return String.Empty
        End Try
    End Function

    Public Shared Function ConvertFromBase64String(ByVal szBase64 As String) As String
        Return FromBase64String(szBase64)
    End Function

    ''' <summary>Base64 with "-" and "_" for "+" and "/" and no padding (RFC 4648 section 5).</summary>
    Public Shared Function Base64UrlEncode(ByVal arrData() As Byte) As String
        Return Convert.ToBase64String(arrData).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Public Shared Function Base64UrlEncode(ByVal szText As String) As String
        Return Base64UrlEncode(System.Text.Encoding.UTF8.GetBytes(StringtoString(szText)))
    End Function

    Private Shared Function ToHex(ByVal arrHash() As Byte) As String
        Dim objRet As New System.Text.StringBuilder
        For Each b As Byte In arrHash
            objRet.Append(b.ToString("x2"))
        Next
        Return objRet.ToString()
    End Function

    ''' <summary>The SHA-1 of the text followed by the salt, as lower-case hex.</summary>
    Public Shared Function CreateSHA1Hash(ByVal szText As String, ByVal szSalt As String) As String
        Using objSha As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
            Return ToHex(objSha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(StringtoString(szText) & StringtoString(szSalt))))
        End Using
    End Function

    ''' <summary>The SHA-256 of the text, as lower-case hex.</summary>
    Public Shared Function CreateSHA256Hash(ByVal szText As String) As String
        Using objSha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Return ToHex(objSha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(StringtoString(szText))))
        End Using
    End Function

    Public Shared Function GetHashString(ByVal szText As String) As String
        Return CreateSHA256Hash(szText)
    End Function

    ''' <summary>The HMAC-SHA256 of the text under the key, Base64url-encoded as a JWT signature is.</summary>
    Public Shared Function HMACSHA256(ByVal szText As String, ByVal szKey As String) As String
        Using objHmac As New System.Security.Cryptography.HMACSHA256(System.Text.Encoding.UTF8.GetBytes(StringtoString(szKey)))
            Return Base64UrlEncode(objHmac.ComputeHash(System.Text.Encoding.UTF8.GetBytes(StringtoString(szText))))
        End Using
    End Function

    ''' <summary>The first eight bytes of the GUID as a number (0 where the text is not a GUID).</summary>
    Public Shared Function GuidToLong(ByVal szGuid As String) As Long
        Dim objGuid As Guid
        If Guid.TryParse(StringtoString(szGuid), objGuid) = False Then Return 0
        Return BitConverter.ToInt64(objGuid.ToByteArray(), 0)
    End Function

    Public Shared Function Encrypt(ByVal szText As String, ByVal szKey As String) As String
        Return DesEncryption.Encrypt(szText, szKey)
    End Function

    ''' <summary>
    ''' A colour from its name ("Red"), "#RRGGBB" or its ARGB number as text; unknown text gives
    ''' Color.Empty.
    ''' </summary>
    Public Shared Function ColourFromString(ByVal szColour As String) As Color
        szColour = Trim(StringtoString(szColour))
        If szColour.Length = 0 Then Return Color.Empty
        Dim lValue As Long
        If Long.TryParse(szColour, lValue) Then Return Color.FromArgb(BitConverter.ToInt32(BitConverter.GetBytes(lValue), 0))
        Try
            Return ColorTranslator.FromHtml(szColour)
        Catch ex As Exception
            Return Color.Empty
        End Try
    End Function

    ''' <summary>Lists every value of the enum in the combo, by its name (after its prefix letter), ItemData the value.</summary>
    Friend Shared Sub InitEnumCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal objEnum As Type)
        objCombo.Items.Clear()
        For Each objValue As Object In [Enum].GetValues(objEnum)
            Dim szName As String = [Enum].GetName(objEnum, objValue)
            If szName.Length > 1 AndAlso Char.IsLower(szName(0)) AndAlso Char.IsUpper(szName(1)) Then szName = szName.Substring(1)
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt(szName), CInt(objValue)))
        Next
    End Sub

End Class
