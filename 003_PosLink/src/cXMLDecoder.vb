''' <summary>
''' Flattens a simple XML string into a map from lowercased tag name to text. Callers construct it,
''' call Decode once, then read fields as strings or numbers; until Decode runs, every lookup finds
''' nothing.
''' </summary>
Public Class cXMLDecoder

    Private m_szXML As String = String.Empty
    Private m_arrXMLVals As Hashtable = New Hashtable

    Public Sub New(ByVal szXML As String)
        m_szXML = szXML
    End Sub

    Public Function GetString(ByVal szField As String) As String
        ' Decode stores keys lowercased, so lookups are case-insensitive; a missing field gives an
        ' empty string, never Nothing.
        If m_arrXMLVals.ContainsKey(szField.ToLower) Then
            Return CStr(m_arrXMLVals(szField.ToLower))
        End If
        Return String.Empty
    End Function

    Public Function GetDouble(ByVal szField As String) As Double
        Return EposDatabase.cUtilities.StringToDouble(GetString(szField))
    End Function

    Public Function GetLong(ByVal szField As String) As Long
        Return EposDatabase.cUtilities.StringToLong(GetString(szField))
    End Function

    Public Function GetInt(ByVal szField As String) As Integer
        Return EposDatabase.cUtilities.StringToInt(GetString(szField))
    End Function

    Public Function HasField(ByVal szfield As String) As Boolean
        If m_arrXMLVals.ContainsKey(szfield.ToLower()) Then
            Return True
        End If
        Return False
    End Function

    Public Sub Decode()
        If (m_szXML Is Nothing = False) AndAlso (m_szXML.Length > 0) Then
            For Each str As String In m_szXML.Split("<"c)
                ' Each piece is text after a "<": "<Amount>12.50</Amount>" splits into "",
                ' "Amount>12.50" and "/Amount>"; closing tags hold no value.
                If str.StartsWith("/") = True Then Continue For
                Dim i As Integer = str.IndexOf(">")

                If i > -1 Then
                    Dim szField As String = Mid(str, 1, i)
                    ' Mid is 1-based, so i+2 starts just after ">", giving "amount" = "12.50"; any
                    ' attributes stay in the key.
                    Dim szValue As String = Mid(str, i + 2)

                    ' The first occurrence of a tag wins; later repeats are dropped.
                    If m_arrXMLVals.ContainsKey(szField.ToLower) = False Then
                        m_arrXMLVals.Add(szField.ToLower, szValue)
                    End If
                End If
            Next
        End If
    End Sub

End Class
