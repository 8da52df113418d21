Imports Newtonsoft.Json.Linq

''' <summary>
''' Reads values out of a JSON text by path: "profile.vouchers[2].reward.name", or the same given in
''' parts, names and indexes in turn ("profile.vouchers", 2, "reward.name"). Where the text holds an
''' array at its top, a path not starting with an index reads the first element. Names match as
''' written, or in any letter case when the reader is made to ignore case. Text that does not
''' parse reads as holding no values. The reader remembers which values were read, so that the
''' values a reply held and the caller did not read can be listed.
''' </summary>
Partial Public Class cSimpleJSONRead

    Private m_objRoot As JToken
    Private ReadOnly m_eNameMatch As StringComparison
    Private ReadOnly m_colRead As New HashSet(Of String)

    ''' <summary>Every value the text holds, or Nothing when it holds none.</summary>
    Public m_arrValues As ArrayList

    ''' <summary>The JSON text read.</summary>
    Public ReadOnly Property Json As String

    Public Sub New(ByVal szJSON As String, Optional ByVal bIgnoreCase As Boolean = False)
        Json = cUtilities.StringtoString(szJSON)
        m_eNameMatch = If(bIgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        Try
            Using objReader As New Newtonsoft.Json.JsonTextReader(New IO.StringReader(Json))
                objReader.DateParseHandling = Newtonsoft.Json.DateParseHandling.None
                m_objRoot = JToken.ReadFrom(objReader)
            End Using
        Catch ex As Exception
            m_objRoot = Nothing
        End Try
        If m_objRoot IsNot Nothing AndAlso m_objRoot.HasValues Then
            m_arrValues = New ArrayList
            For Each objLeaf As JToken In cJSONDecoderEx.Descendants(m_objRoot)
                If TypeOf objLeaf Is JValue Then m_arrValues.Add(New cFieldRec(objLeaf))
            Next
        End If
    End Sub

    ''' <summary>The path from its parts: names joined with ".", numbers as "[n]".</summary>
    Private Shared Function MakePath(ByVal arrParts() As Object) As String
        Dim objPath As New System.Text.StringBuilder
        For Each objPart As Object In arrParts
            If objPart Is Nothing Then Continue For
            If TypeOf objPart Is String Then
                Dim szPart As String = CStr(objPart)
                If szPart.Length = 0 Then Continue For
                If objPath.Length > 0 AndAlso Not szPart.StartsWith("[") Then objPath.Append(".")
                objPath.Append(szPart)
            Else
                objPath.Append("[" & CLng(objPart) & "]")
            End If
        Next
        Return objPath.ToString()
    End Function

    Private Function Find(ByVal arrParts() As Object) As JToken
        If m_objRoot Is Nothing Then Return Nothing
        Dim szPath As String = MakePath(arrParts)
        Dim objFrom As JToken = m_objRoot
        If TypeOf m_objRoot Is JArray AndAlso Not szPath.StartsWith("[") AndAlso CType(m_objRoot, JArray).Count > 0 Then objFrom = m_objRoot(0)
        Dim objToken As JToken = objFrom
        For Each objStep As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(szPath, "\[(\d+)\]|[^.\[\]]+")
            If objStep.Groups(1).Success Then
                Dim objArray As JArray = TryCast(objToken, JArray)
                Dim iItem As Integer = CInt(objStep.Groups(1).Value)
                objToken = If(objArray IsNot Nothing AndAlso iItem < objArray.Count, objArray(iItem), Nothing)
            Else
                Dim objObject As JObject = TryCast(objToken, JObject)
                objToken = If(objObject Is Nothing, Nothing, objObject.GetValue(objStep.Value, m_eNameMatch))
            End If
            If objToken Is Nothing Then Return Nothing
        Next
        If objToken Is Nothing OrElse objToken.Type = JTokenType.Null Then Return Nothing
        SyncLock m_colRead
            m_colRead.Add(objToken.Path)
            For Each objLeaf As JToken In cJSONDecoderEx.Descendants(objToken)
                m_colRead.Add(objLeaf.Path)
            Next
        End SyncLock
        Return objToken
    End Function

    ''' <summary>The value at the path, or Nothing where the text holds none.</summary>
    Public Function GetValue(ByVal ParamArray arrPath() As Object) As cFieldRec
        Dim objToken As JToken = Find(arrPath)
        If objToken Is Nothing Then Return Nothing
        Return New cFieldRec(objToken)
    End Function

    Public Function HasField(ByVal ParamArray arrPath() As Object) As Boolean
        Return Find(arrPath) IsNot Nothing
    End Function

    ''' <summary>The value as text, or an empty string where the text holds none.</summary>
    Public Function GetString(ByVal ParamArray arrPath() As Object) As String
        Dim objField As cFieldRec = GetValue(arrPath)
        If objField Is Nothing Then Return ""
        Return objField.StringValue
    End Function

    Public Function GetBool(ByVal ParamArray arrPath() As Object) As Boolean
        Dim objField As cFieldRec = GetValue(arrPath)
        Return objField IsNot Nothing AndAlso objField.BoolValue
    End Function

    Public Function GetInteger(ByVal ParamArray arrPath() As Object) As Integer
        Return cUtilities.StringToInt(GetString(arrPath))
    End Function

    Public Function GetLong(ByVal ParamArray arrPath() As Object) As Long
        Return cUtilities.StringToLong(GetString(arrPath))
    End Function

    Public Function GetDouble(ByVal ParamArray arrPath() As Object) As Double
        Return cUtilities.StringToDouble(GetString(arrPath))
    End Function

    Public Function GetDecimal(ByVal ParamArray arrPath() As Object) As Decimal
        Return cUtilities.StringToDecimal(GetString(arrPath))
    End Function

    ''' <summary>The date and time at the path (local time), or Date.MinValue.</summary>
    Public Function GetDate(ByVal ParamArray arrPath() As Object) As Date
        Return cUtilities.DecodeJSONDate2(GetString(arrPath))
    End Function

    ''' <summary>The elements of the array at the path as text, or Nothing where there is no array.</summary>
    Public Function GetArray(ByVal ParamArray arrPath() As Object) As ArrayList
        Dim objField As cFieldRec = GetValue(arrPath)
        If objField Is Nothing OrElse objField.m_arrArrayVals Is Nothing Then Return Nothing
        Return New ArrayList(objField.m_arrArrayVals)
    End Function

    ''' <summary>The paths of the values under the prefix that nothing has read.</summary>
    Public Function UnReadFieldNames(ByVal szPrefix As String) As List(Of String)
        Dim arrRet As New List(Of String)
        If m_arrValues Is Nothing Then Return arrRet
        SyncLock m_colRead
            For Each objField As cFieldRec In m_arrValues
                If objField.m_szField.StartsWith(cUtilities.StringtoString(szPrefix)) AndAlso Not m_colRead.Contains(objField.m_szField) Then arrRet.Add(objField.m_szField)
            Next
        End SyncLock
        Return arrRet
    End Function

    ''' <summary>How many of the values the text holds nothing has read.</summary>
    Public ReadOnly Property UnReadFields As Integer
        Get
            Return UnReadFieldNames(String.Empty).Count
        End Get
    End Property

    ''' <summary>The JSON text as an object of type T, or Nothing where it does not read as one.</summary>
    Public Shared Function DeserializeJsonObject(Of T)(ByVal szJSON As String) As T
        Try
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of T)(szJSON)
        Catch ex As Newtonsoft.Json.JsonException
            Return Nothing
        End Try
    End Function

    Public Shared Function SerializeJsonObject(ByVal objValue As Object) As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(objValue)
    End Function

    Partial Public Class cFieldRec

        Private ReadOnly m_objToken As JToken

        ''' <summary>For an array, its elements' values as text (an object element as its JSON); else Nothing.</summary>
        Public m_arrArrayVals As List(Of String)

        Friend Sub New(ByVal objToken As JToken)
            m_objToken = objToken
            m_szField = objToken.Path
            m_iMaxArray = -1
            If TypeOf objToken Is JArray Then
                m_iMaxArray = CType(objToken, JArray).Count - 1
                m_arrArrayVals = New List(Of String)
                For Each objItem As JToken In CType(objToken, JArray)
                    m_arrArrayVals.Add(TokenText(objItem))
                Next
            End If
        End Sub

        Private Shared Function TokenText(ByVal objToken As JToken) As String
            If objToken.Type = JTokenType.Null Then Return String.Empty
            If objToken.Type = JTokenType.Object OrElse objToken.Type = JTokenType.Array Then
                Return objToken.ToString(Newtonsoft.Json.Formatting.None)
            End If
            Return CStr(objToken)
        End Function

        Public ReadOnly Property StringValue As String
            Get
                Return TokenText(m_objToken)
            End Get
        End Property

        ''' <summary>The value as a whole number, or 0 where it is not one.</summary>
        Public ReadOnly Property LongValue As Long
            Get
                Return cUtilities.StringToLong(StringValue)
            End Get
        End Property

        Public ReadOnly Property IntValue As Integer
            Get
                Return cUtilities.StringToInt(StringValue)
            End Get
        End Property

        Public ReadOnly Property DoubleValue As Double
            Get
                Return cUtilities.StringToDouble(StringValue)
            End Get
        End Property

        ''' <summary>True for JSON true (or a text such as "true", "1" or "yes").</summary>
        Public ReadOnly Property BoolValue As Boolean
            Get
                Return cUtilities.StringToBool(StringValue)
            End Get
        End Property

        Public ReadOnly Property DateValue As Date
            Get
                Return cUtilities.DecodeJSONDate2(StringValue)
            End Get
        End Property

        ''' <summary>The paths of an array's elements (or an object's members), to read their values by.</summary>
        Public ReadOnly Property ArrayFields As List(Of String)
            Get
                Dim arrRet As New List(Of String)
                For Each objChild As JToken In m_objToken.Children()
                    arrRet.Add(If(TypeOf objChild Is JProperty, CType(objChild, JProperty).Value.Path, objChild.Path))
                Next
                Return arrRet
            End Get
        End Property

    End Class

End Class
