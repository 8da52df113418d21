Imports Newtonsoft.Json.Linq

''' <summary>
''' Reads a JSON reply as records. Decode takes the objects of an array at the top (or the one
''' object there) and walks them with EOF and MoveNext; DecodeWithFields takes every object, at
''' any depth, that holds one of the fields named with AddField, for GetRecord. A field is found by
''' name in any letter case, in the record or, failing that, anywhere within it; a parent name
''' ("TokenDetailsList", or "TokenDetailsList.2" for the second of several) narrows the search to
''' that object. Before Decode the whole reply is the one record.
''' </summary>
Public Class cJSONDecoderEx

    Private ReadOnly m_objRoot As JToken
    Private ReadOnly m_arrFields As New List(Of String)
    Private m_arrRecords As New List(Of JObject)
    Private m_iCurrent As Integer

    Public Sub New(ByVal szJSON As String)
        Try
            Using objReader As New Newtonsoft.Json.JsonTextReader(New IO.StringReader(cUtilities.StringtoString(szJSON)))
                objReader.DateParseHandling = Newtonsoft.Json.DateParseHandling.None
                m_objRoot = JToken.ReadFrom(objReader)
            End Using
        Catch ex As Exception
            m_objRoot = Nothing
        End Try
        If TypeOf m_objRoot Is JObject Then m_arrRecords.Add(CType(m_objRoot, JObject))
    End Sub

    Public Sub AddField(ByVal szField As String)
        m_arrFields.Add(szField)
    End Sub

    Public Sub Decode()
        m_arrRecords = New List(Of JObject)
        If TypeOf m_objRoot Is JArray Then
            m_arrRecords.AddRange(m_objRoot.Children(Of JObject)())
        ElseIf TypeOf m_objRoot Is JObject Then
            m_arrRecords.Add(CType(m_objRoot, JObject))
        End If
        m_iCurrent = 0
    End Sub

    Public Sub DecodeWithFields()
        m_arrRecords = New List(Of JObject)
        If m_objRoot IsNot Nothing Then
            For Each objToken As JToken In Descendants(m_objRoot).Prepend(m_objRoot)
                Dim objRecord As JObject = TryCast(objToken, JObject)
                If objRecord IsNot Nothing AndAlso m_arrFields.Exists(Function(f) objRecord.GetValue(f, StringComparison.OrdinalIgnoreCase) IsNot Nothing) Then m_arrRecords.Add(objRecord)
            Next
        End If
        m_iCurrent = 0
    End Sub

    Public ReadOnly Property RecordCount As Integer
        Get
            Return m_arrRecords.Count
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean
        Get
            Return m_iCurrent >= m_arrRecords.Count
        End Get
    End Property

    Public Sub MoveNext()
        If m_iCurrent < m_arrRecords.Count Then m_iCurrent += 1
    End Sub

    Public Function GetRecord(ByVal iRecord As Integer) As cRecordObject
        If iRecord < 0 OrElse iRecord >= m_arrRecords.Count Then Return Nothing
        Return New cRecordObject(m_arrRecords(iRecord))
    End Function

    Private ReadOnly Property Current As JToken
        Get
            If m_iCurrent < m_arrRecords.Count Then Return m_arrRecords(m_iCurrent)
            Return m_objRoot
        End Get
    End Property

    ''' <summary>The first property of that name in the token: its own first, then any within it.</summary>
    Friend Shared Function FindField(ByVal objIn As JToken, ByVal szName As String) As JToken
        If objIn Is Nothing Then Return Nothing
        If TypeOf objIn Is JObject Then
            Dim objOwn As JToken = CType(objIn, JObject).GetValue(szName, StringComparison.OrdinalIgnoreCase)
            If objOwn IsNot Nothing Then Return objOwn
        End If
        For Each objProperty As JProperty In Descendants(objIn).OfType(Of JProperty)()
            If String.Compare(objProperty.Name, szName, True) = 0 Then Return objProperty.Value
        Next
        Return Nothing
    End Function

    ''' <summary>Every token within the token (none within a plain value).</summary>
    Friend Shared Function Descendants(ByVal objToken As JToken) As IEnumerable(Of JToken)
        Dim objContainer As JContainer = TryCast(objToken, JContainer)
        If objContainer Is Nothing Then Return New JToken() {}
        Return objContainer.Descendants()
    End Function

    Friend Shared Function TokenText(ByVal objToken As JToken) As String
        If objToken Is Nothing OrElse objToken.Type = JTokenType.Null Then Return String.Empty
        If objToken.Type = JTokenType.Object OrElse objToken.Type = JTokenType.Array Then Return objToken.ToString(Newtonsoft.Json.Formatting.None)
        Return CStr(objToken)
    End Function

    Private Function Lookup(ByVal szName As String, ByVal szParent As String) As JToken
        Dim objIn As JToken = Current
        If Not String.IsNullOrEmpty(szParent) Then
            Dim arrParent() As String = szParent.Split("."c)
            objIn = FindField(objIn, arrParent(0))
            If TypeOf objIn Is JArray Then
                Dim iItem As Integer = If(arrParent.Length > 1, cUtilities.StringToInt(arrParent(1)), 1)
                objIn = If(iItem >= 1 AndAlso iItem <= CType(objIn, JArray).Count, objIn(iItem - 1), Nothing)
            End If
        End If
        Return FindField(objIn, szName)
    End Function

    Public Function GetString(ByVal szName As String, Optional ByVal szParent As String = "") As String
        Return TokenText(Lookup(szName, szParent))
    End Function

    Public Function GetLong(ByVal szName As String, Optional ByVal szParent As String = "") As Long
        Return cUtilities.StringToLong(GetString(szName, szParent))
    End Function

    Public Function GetInteger(ByVal szName As String, Optional ByVal szParent As String = "") As Integer
        Return cUtilities.StringToInt(GetString(szName, szParent))
    End Function

    Public Function GetDouble(ByVal szName As String, Optional ByVal szParent As String = "") As Double
        Return cUtilities.StringToDouble(GetString(szName, szParent))
    End Function

    ''' <summary>How many fields of that name the current record holds, at any depth.</summary>
    Public Function MaxObjects(ByVal szName As String) As Integer
        If Current Is Nothing Then Return 0
        Return Descendants(Current).OfType(Of JProperty)().Count(Function(p) String.Compare(p.Name, szName, True) = 0)
    End Function

    ''' <summary>One record found by DecodeWithFields.</summary>
    Public Class cRecordObject

        Private ReadOnly m_objRecord As JObject

        Friend Sub New(ByVal objRecord As JObject)
            m_objRecord = objRecord
        End Sub

        Public Function GetString(ByVal szName As String) As String
            Return TokenText(FindField(m_objRecord, szName))
        End Function

        Public Function GetDouble(ByVal szName As String) As Double
            Return cUtilities.StringToDouble(GetString(szName))
        End Function

        Public Function GetInt(ByVal szName As String) As Integer
            Return cUtilities.StringToInt(GetString(szName))
        End Function

    End Class

End Class
