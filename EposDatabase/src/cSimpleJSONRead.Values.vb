Imports Newtonsoft.Json.Linq

''' <summary>
''' Reads named values out of a JSON text (the object at its top, or the first object of an
''' array at its top). Text that does not parse reads as holding no values.
''' </summary>
Partial Public Class cSimpleJSONRead

    Private m_objRoot As JObject

    Public Sub New(ByVal szJSON As String)
        Try
            Dim objToken As JToken = JToken.Parse(szJSON)
            If TypeOf objToken Is JArray AndAlso CType(objToken, JArray).Count > 0 Then
                objToken = CType(objToken, JArray)(0)
            End If
            m_objRoot = TryCast(objToken, JObject)
        Catch ex As Exception
            m_objRoot = Nothing
        End Try
    End Sub

    ''' <summary>The named value, or Nothing where the text holds none.</summary>
    Public Function GetValue(ByVal szName As String) As cFieldRec
        If m_objRoot Is Nothing Then Return Nothing
        Dim objToken As JToken = m_objRoot(szName)
        If objToken Is Nothing OrElse objToken.Type = JTokenType.Null Then Return Nothing
        Return New cFieldRec(objToken)
    End Function

    ''' <summary>The named value as text, or an empty string where the text holds none.</summary>
    Public Function GetString(ByVal szName As String) As String
        Dim objField As cFieldRec = GetValue(szName)
        If objField Is Nothing Then Return ""
        Return objField.StringValue
    End Function

    Partial Public Class cFieldRec

        Private m_objToken As JToken

        Friend Sub New(ByVal objToken As JToken)
            m_objToken = objToken
        End Sub

        Public ReadOnly Property StringValue As String
            Get
                If m_objToken.Type = JTokenType.Object OrElse m_objToken.Type = JTokenType.Array Then
                    Return m_objToken.ToString(Newtonsoft.Json.Formatting.None)
                End If
                Return CStr(m_objToken)
            End Get
        End Property

        ''' <summary>The value as a whole number, or 0 where it is not one.</summary>
        Public ReadOnly Property LongValue As Long
            Get
                Dim lValue As Long = 0
                Long.TryParse(StringValue, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, lValue)
                Return lValue
            End Get
        End Property

    End Class

End Class
