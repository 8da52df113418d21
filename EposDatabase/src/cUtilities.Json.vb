Imports System.Xml

''' <summary>
''' Builds JSON text piece by piece ("name": value, with a trailing comma when asked) and reads
''' values out of XML and HTML text.
''' </summary>
Partial Public Class cUtilities

    ''' <summary>Control characters that the till's serial and socket protocols frame with.</summary>
    Public Const ACK As Char = ChrW(6)
    Public Const lfUnicode As Char = ChrW(10)

    ''' <summary>The text as a JSON string body: quotes, backslashes and control characters escaped.</summary>
    Public Shared Function FixJsonString(ByVal szText As String) As String
        Dim objRet As New System.Text.StringBuilder
        For Each c As Char In StringtoString(szText)
            Select Case c
                Case """"c : objRet.Append("\""")
                Case "\"c : objRet.Append("\\")
                Case ChrW(8) : objRet.Append("\b")
                Case ChrW(12) : objRet.Append("\f")
                Case ChrW(10) : objRet.Append("\n")
                Case ChrW(13) : objRet.Append("\r")
                Case ChrW(9) : objRet.Append("\t")
                Case Else
                    If AscW(c) < 32 Then objRet.Append("\u" & AscW(c).ToString("x4")) Else objRet.Append(c)
            End Select
        Next
        Return objRet.ToString()
    End Function

    ''' <summary>Escapes the text in place so it can stand between quotes in JSON.</summary>
    Public Shared Sub FixJsonChars(ByRef szText As String)
        szText = FixJsonString(szText)
    End Sub

    ''' <summary>
    ''' A value as JSON: quoted and escaped when bString, else a number, true/false, or null for
    ''' Nothing. Dates are written "yyyy-MM-ddTHH:mm:ss", an enum as its number.
    ''' </summary>
    Private Shared Function JsonValue(ByVal objValue As Object, ByVal bString As Boolean) As String
        Dim szValue As String
        If objValue Is Nothing OrElse IsDBNull(objValue) Then
            If bString = False Then Return "null"
            szValue = String.Empty
        ElseIf TypeOf objValue Is [Enum] Then
            szValue = Convert.ToInt64(objValue, m_objInvariant).ToString(m_objInvariant)
        ElseIf TypeOf objValue Is Date Then
            szValue = CDate(objValue).ToString("yyyy-MM-ddTHH:mm:ss", m_objInvariant)
        ElseIf TypeOf objValue Is Boolean Then
            szValue = If(CBool(objValue), "true", "false")
        ElseIf TypeOf objValue Is IFormattable Then
            szValue = CType(objValue, IFormattable).ToString(Nothing, m_objInvariant)
        Else
            szValue = objValue.ToString()
        End If
        If bString Then Return """" & FixJsonString(szValue) & """"
        Return szValue
    End Function

    ''' <summary>"name": value, followed by a comma when bAddComma.</summary>
    Public Shared Function AddJSONField(ByVal szName As String, ByVal objValue As Object, Optional ByVal bString As Boolean = True, Optional ByVal bAddComma As Boolean = True) As String
        Return """" & szName & """: " & JsonValue(objValue, bString) & If(bAddComma, ",", "")
    End Function

    ''' <summary>Adds "name": value to the JSON text, after a comma when it already holds a field.</summary>
    Public Shared Sub AppendJSONField(ByRef szJSON As String, ByVal szName As String, ByVal objValue As Object, ByVal bString As Boolean)
        szJSON = StringtoString(szJSON)
        If szJSON.Length > 0 AndAlso szJSON.EndsWith("{") = False AndAlso szJSON.EndsWith("[") = False AndAlso szJSON.EndsWith(",") = False Then szJSON &= ","
        szJSON &= AddJSONField(szName, objValue, bString, False)
    End Sub

    ''' <summary>"name": value on its own, with no comma.</summary>
    Public Shared Function OutPutJsonLine(ByVal szName As String, ByVal objValue As Object, ByVal bString As Boolean) As String
        Return AddJSONField(szName, objValue, bString, False)
    End Function

    ''' <summary>"name": [items], the items being JSON text already.</summary>
    Public Shared Function AddJSONArray(ByVal szName As String, ByVal szItems As String) As String
        Return """" & szName & """: [" & StringtoString(szItems) & "]"
    End Function

    ''' <summary>"name": {members}, the members being JSON text already.</summary>
    Public Shared Function AddJSONElement(ByVal szName As String, ByVal szMembers As String) As String
        Return """" & szName & """: {" & StringtoString(szMembers) & "}"
    End Function

    Public Shared Function AddJSONStartObject(ByVal szName As String) As String
        Return """" & szName & """: {"
    End Function

    Public Shared Function AddJSONEndObject(ByVal bAddComma As Boolean) As String
        Return "}" & If(bAddComma, ",", "")
    End Function

    Public Shared Function AddJSONStartArray(ByVal szName As String) As String
        Return """" & szName & """: ["
    End Function

    Public Shared Function AddJSONEndArray(ByVal bAddComma As Boolean) As String
        Return "]" & If(bAddComma, ",", "")
    End Function

    ''' <summary>The object as JSON text.</summary>
    Public Shared Function ToJson(Of T)(ByVal objValue As T) As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(objValue)
    End Function

    ''' <summary>The error message in a JSON reply (its "message", "error" or "title"), or the text itself.</summary>
    Public Shared Function GetJsonError(ByVal szData As String) As String
        Dim objRead As New cSimpleJSONRead(StringtoString(szData))
        For Each szField As String In New String() {"message", "error", "title"}
            Dim szError As String = objRead.GetString(szField)
            If szError.Length > 0 Then Return szError
        Next
        Return StringtoString(szData)
    End Function

    ''' <summary>"yyyy-MM-ddTHH:mm:ss"; with bUTC the time is turned to UTC and marked "Z".</summary>
    Public Shared Function MakeJSONDateTime(ByVal dtDate As Date, ByVal bUTC As Boolean) As String
        If bUTC Then Return dtDate.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss", m_objInvariant) & "Z"
        Return dtDate.ToString("yyyy-MM-ddTHH:mm:ss", m_objInvariant)
    End Function

    ''' <summary>"yyyy-MM-dd"; with bUTC the day is the UTC day.</summary>
    Public Shared Function MakeJSONDate(ByVal dtDate As Date, ByVal bUTC As Boolean) As String
        Return If(bUTC, dtDate.ToUniversalTime(), dtDate).ToString("yyyy-MM-dd", m_objInvariant)
    End Function

    ''' <summary>A JSON date ("2024-03-13T15:04:00", with or without zone) in local time; Date.MinValue when unreadable.</summary>
    Public Shared Function DecodeJSONDate2(ByVal szDate As String) As Date
        Dim objDate As DateTimeOffset
        szDate = Trim(StringtoString(szDate))
        If DateTimeOffset.TryParse(szDate, m_objInvariant, Globalization.DateTimeStyles.AssumeLocal, objDate) Then
            If szDate.EndsWith("Z") OrElse szDate.Contains("+") OrElse szDate.LastIndexOf("-"c) > 9 Then Return objDate.LocalDateTime
            Return objDate.DateTime
        End If
        Return Date.MinValue
    End Function

    Public Shared Function DecodeXMLDate2(ByVal szDate As String) As Date
        Return DecodeJSONDate2(szDate)
    End Function

    ''' <summary>An xs:dateTime with the local zone: "2024-03-13T15:04:05+00:00".</summary>
    Public Shared Function XMLTimeStamp(ByVal dtDate As Date) As String
        Return XmlConvert.ToString(dtDate, XmlDateTimeSerializationMode.Local)
    End Function

    ''' <summary>The text with the five XML special characters as entities.</summary>
    Public Shared Function FormatXML(ByVal szText As String) As String
        Return Security.SecurityElement.Escape(StringtoString(szText))
    End Function

    ''' <summary>Adds name="value" to an XML start tag being built (with bAddSpace a space before it).</summary>
    Public Shared Sub OutPutXMLAttribute(ByRef szText As String, ByVal szName As String, ByVal objValue As Object, ByVal bAddSpace As Boolean)
        szText &= If(bAddSpace, " ", "") & szName & "=""" & FormatXML(ObjectToString(objValue)) & """"
    End Sub

    ''' <summary>An XML element from its text, or Nothing when the text is not XML.</summary>
    Public Shared Function CreateXMLElement(ByVal szXML As String) As XmlElement
        Dim objDoc As New XmlDocument
        Try
            objDoc.LoadXml(szXML)
            Return objDoc.DocumentElement
        Catch ex As XmlException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reduces an error reply to its message: the text of its first "message", "faultstring" or
    ''' "error" element when it is XML, else the text unchanged.
    ''' </summary>
    Public Shared Sub DecodeXMLError(ByRef szText As String)
        Dim objElement As XmlElement = CreateXMLElement(StringtoString(szText))
        If objElement Is Nothing Then Return
        For Each szName As String In New String() {"message", "faultstring", "error"}
            For Each objNode As XmlNode In objElement.GetElementsByTagName("*")
                If String.Compare(objNode.LocalName, szName, True) = 0 AndAlso objNode.InnerText.Length > 0 Then
                    szText = objNode.InnerText
                    Return
                End If
            Next
        Next
        szText = objElement.InnerText
    End Sub

    ''' <summary>
    ''' The text of the first element with the given tag in the text ("h1 class=..." matches that start tag); a tag
    ''' ending "=" ("ret=") is an attribute, whose first value in the text is given.
    ''' </summary>
    Public Shared Function GetXMLValue(ByVal szText As String, ByVal szTag As String) As String
        szText = StringtoString(szText)
        If szTag.EndsWith("=") Then
            Dim iValue As Integer = szText.IndexOf(" " & szTag, StringComparison.OrdinalIgnoreCase)
            If iValue < 0 OrElse iValue + szTag.Length + 1 >= szText.Length Then Return String.Empty
            iValue += szTag.Length + 1
            Dim iClose As Integer = szText.IndexOf(szText(iValue), iValue + 1)
            If iClose < 0 Then Return String.Empty
            Return System.Net.WebUtility.HtmlDecode(szText.Substring(iValue + 1, iClose - iValue - 1))
        End If
        Dim iStart As Integer = szText.IndexOf("<" & szTag, StringComparison.OrdinalIgnoreCase)
        If iStart < 0 Then Return String.Empty
        iStart = szText.IndexOf(">"c, iStart)
        If iStart < 0 Then Return String.Empty
        Dim szName As String = szTag.Split(" "c)(0)
        Dim iEnd As Integer = szText.IndexOf("</" & szName, iStart, StringComparison.OrdinalIgnoreCase)
        If iEnd < 0 Then Return String.Empty
        Return Trim(System.Net.WebUtility.HtmlDecode(szText.Substring(iStart + 1, iEnd - iStart - 1)))
    End Function

    ''' <summary>The text of the first node with the given name in the list, or an empty string.</summary>
    Public Shared Function GetXMLValue(ByVal childNodes As XmlNodeList, ByVal szFieldName As String) As String
        Dim objNode As XmlNode = FindNode(childNodes, szFieldName)
        If objNode Is Nothing Then Return String.Empty
        Return objNode.InnerText
    End Function

    ''' <summary>The text of the document's first element with that (qualified) name, or an empty string.</summary>
    Public Shared Function GetXMLValue(ByVal objDoc As XmlDocument, ByVal szName As String) As String
        If objDoc Is Nothing Then Return String.Empty
        Dim objNodes As XmlNodeList = objDoc.GetElementsByTagName(szName)
        If objNodes.Count = 0 Then Return String.Empty
        Return objNodes(0).InnerText
    End Function

    ''' <summary>An attribute of the first node with the given name in the list, or an empty string.</summary>
    Public Shared Function GetXMLValueField(ByVal objNodes As XmlNodeList, ByVal szName As String, ByVal szAttribute As String) As String
        Dim objNode As XmlNode = FindNode(objNodes, szName)
        If objNode Is Nothing OrElse objNode.Attributes Is Nothing OrElse objNode.Attributes(szAttribute) Is Nothing Then Return String.Empty
        Return objNode.Attributes(szAttribute).Value
    End Function

    Private Shared Function FindNode(ByVal objNodes As XmlNodeList, ByVal szName As String) As XmlNode
        If objNodes Is Nothing Then Return Nothing
        For Each objNode As XmlNode In objNodes
            If objNode.Name = szName OrElse objNode.LocalName = szName Then Return objNode
        Next
        Return Nothing
    End Function

    ''' <summary>The value of one line "&lt;tag&gt;value&lt;/tag&gt;".</summary>
    Public Shared Function GetXMLValueString(ByVal szLine As String, ByVal szTag As String) As String
        Return GetXMLValue(szLine, szTag)
    End Function

    ''' <summary>The text of the node's child element of that name, or an empty string.</summary>
    Public Shared Function GetNodeString(ByVal objNode As XmlNode, ByVal szName As String) As String
        If objNode Is Nothing Then Return String.Empty
        Return GetXMLValue(objNode.ChildNodes, szName)
    End Function

    Public Shared Function GetNodeVal(ByVal objNode As XmlNode, ByVal szName As String) As Long
        Return StringToLong(GetNodeString(objNode, szName))
    End Function

    Public Shared Function GetNodeDate(ByVal objNode As XmlNode, ByVal szName As String) As Date
        Return DecodeXMLDate2(GetNodeString(objNode, szName))
    End Function

    ''' <summary>The number in an attribute of the first element of that name among the elements.</summary>
    Public Shared Function GETxmlElementVal(ByVal arrElements() As XmlElement, ByVal szElement As String, ByVal szAttribute As String) As Double
        If arrElements Is Nothing Then Return 0
        For Each objElement As XmlElement In arrElements
            If objElement Is Nothing Then Continue For
            Dim objFound As XmlElement = If(objElement.LocalName = szElement, objElement, TryCast(objElement.GetElementsByTagName(szElement).Item(0), XmlElement))
            If objFound IsNot Nothing Then Return StringToDouble(objFound.GetAttribute(szAttribute))
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The text inside the first &lt;element&gt;...&lt;/element&gt; of an HTML or XML reply; where
    ''' only the end tag is found, the text before it back to the last "&gt;". With
    ''' bReturnDefaultIfNotFound the whole text comes back when nothing is found.
    ''' </summary>
    Public Shared Function getHTTPElement(ByVal szElement As String, ByVal szHTTP As String, ByVal bReturnDefaultIfNotFound As Boolean) As String
        Dim szRet As String = String.Empty
        szHTTP = StringtoString(szHTTP)
        Dim szEndTag As String = "</" & szElement & ">"
        Dim iStart As Integer = szHTTP.IndexOf("<" & szElement & ">", StringComparison.OrdinalIgnoreCase)
        If iStart > -1 Then
            iStart += szElement.Length + 2
            Dim iEnd As Integer = szHTTP.IndexOf(szEndTag, iStart, StringComparison.OrdinalIgnoreCase)
            If iEnd > -1 Then szRet = szHTTP.Substring(iStart, iEnd - iStart)
        Else
            Dim iEnd As Integer = szHTTP.IndexOf(szEndTag, StringComparison.OrdinalIgnoreCase)
            If iEnd > -1 Then
                iStart = szHTTP.LastIndexOf(">"c, Math.Max(0, iEnd - 1)) + 1
                If iStart > 0 AndAlso iEnd - iStart > 2 Then szRet = szHTTP.Substring(iStart, iEnd - iStart)
            End If
        End If
        If bReturnDefaultIfNotFound AndAlso szRet.Length = 0 Then szRet = szHTTP
        Return szRet
    End Function

    ''' <summary>
    ''' Takes the first tag-length-value item off szData (tag one character, length two hex
    ''' digits, then the value): szName gets the tag and the value comes back; szData keeps the rest
    ''' and is emptied when it does not hold a whole item.
    ''' </summary>
    Public Shared Function GetTVL(ByRef szData As String, ByRef szName As String) As String
        szName = String.Empty
        szData = StringtoString(szData)
        If szData.Length < 3 Then szData = String.Empty : Return String.Empty
        Dim iLen As Integer = CInt(hextoLong(szData.Substring(1, 2)))
        If szData.Length < 3 + iLen Then szData = String.Empty : Return String.Empty
        szName = szData.Substring(0, 1)
        Dim szValue As String = szData.Substring(3, iLen)
        szData = szData.Substring(3 + iLen)
        Return szValue
    End Function

    ''' <summary>Writes the object (a Serializable class) into the stream in binary form.</summary>
    Public Shared Function Serialize(Of T)(ByVal objValue As T, ByVal objStream As IO.Stream) As SerializeResult
        Dim objRet As New SerializeResult
        Try
            Dim objFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            objFormatter.Serialize(objStream, objValue)
        Catch ex As Exception
            objRet.m_bError = True
            objRet.m_szError = ex.Message
        End Try
        Return objRet
    End Function

    ''' <summary>Reads an object written by Serialize from the stream into objValue.</summary>
    Public Shared Function Deserialize(Of T)(ByRef objValue As T, ByVal objStream As IO.Stream) As SerializeResult
        Dim objRet As New SerializeResult
        Try
            Dim objFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            objValue = CType(objFormatter.Deserialize(objStream), T)
        Catch ex As Exception
            objRet.m_bError = True
            objRet.m_szError = ex.Message
        End Try
        Return objRet
    End Function

    ''' <summary>Fills objTarget's members from a JSON object (text not starting "{", or bad JSON, leaves it as it is); False when nothing was taken.</summary>
    Public Shared Function PopulateFromJSON(ByVal szJson As String, ByVal objTarget As Object) As Boolean
        If String.IsNullOrEmpty(szJson) OrElse Not szJson.TrimStart.StartsWith("{") Then Return False
        Try
            Newtonsoft.Json.JsonConvert.PopulateObject(szJson, objTarget)
            Return True
        Catch ex As Newtonsoft.Json.JsonException
            Return False
        End Try
    End Function

End Class
