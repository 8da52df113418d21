''' <summary>
''' Splits a query string into name and value pairs and exposes each pair with null-safe accessors.
''' GetQueryData builds the array of pairs, and the properties read single entries, turning a
''' Nothing name or value into an empty string and a non-numeric value into 0.
''' </summary>
Public Class cQueryData

    Private m_szParam As String
    Private m_szValue As String

    Public Sub New(ByVal szParam As String, ByVal szVal As String)
        m_szParam = szParam
        m_szValue = szVal
    End Sub

    ''' <summary>
    ''' CLng converts the stored text; any conversion failure, such as "abc", returns 0 rather than
    ''' throwing.
    ''' </summary>
    Public ReadOnly Property LongValue() As Long
        Get
            Try
                Return CLng(m_szValue)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The value comes back trimmed, while Param comes back exactly as stored.
    ''' </summary>
    Public ReadOnly Property StringValue() As String
        Get
            If m_szValue Is Nothing Then
                Return String.Empty
            Else
                Return Trim(m_szValue)
            End If
        End Get
    End Property

    Public ReadOnly Property Param() As String
        Get
            If m_szParam Is Nothing Then
                Return String.Empty
            Else
                Return m_szParam
            End If
        End Get
    End Property

    ''' <summary>
    ''' Every "?" is removed wherever it appears, and the rest is split on "&amp;". Only pieces with
    ''' exactly one "=" are kept, so "a=1&amp;b&amp;c=2=3" yields just a=1. Values are kept as
    ''' written, without decoding.
    ''' </summary>
    Public Shared Function GetQueryData(ByVal szQuery As String) As cQueryData()

        Dim z() As String = Nothing


        Dim arrQueryData() As cQueryData = Nothing
        Dim jj As Integer
        If Not szQuery Is Nothing Then
            If szQuery.Length > 0 Then

                szQuery = szQuery.Replace("?", "")

                If szQuery.Length > 0 Then
                    z = szQuery.Split("&"c)

                    If Not z Is Nothing Then

                        For Each t As String In z

                            If Not t Is Nothing Then
                                If t.Length > 0 Then
                                    Dim y() As String = t.Split("="c)
                                    If Not y Is Nothing Then
                                        ' A piece with no "=" or with several is dropped without
                                        ' error.
                                        If y.Length = 2 Then

                                            ' The array grows by one slot per accepted pair
                                            ' through ReDim Preserve, so the pairs keep their
                                            ' order in the query.
                                            If arrQueryData Is Nothing Then
                                                jj = 0
                                            Else
                                                jj = arrQueryData.Length
                                            End If
                                            ReDim Preserve arrQueryData(jj)
                                            arrQueryData(jj) = New cQueryData(y(0), y(1))
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    End If
                End If
            End If
        End If

        ' If no pair was accepted, including for Nothing or empty input, this is Nothing rather
        ' than an empty array.
        Return arrQueryData

    End Function
End Class
