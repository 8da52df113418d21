' Holds an ordered list of header name and value pairs and copies them onto an HttpWebRequest.
' Names may repeat, since AddHeader never replaces an entry. GetHeader returns the first entry
' whose name matches, ignoring case.
Imports System.Net

Partial Public Class cWebRequest

    Public Class cHeaderInfo
        Public m_arrHeaders As New ArrayList

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szName As String, ByVal szVal As String)
            m_arrHeaders.Add(New cHeaderInfoRec(szName, szVal))
        End Sub

        Public Function GetHeader(ByVal szName As String) As cHeaderInfoRec
            If m_arrHeaders Is Nothing = False Then
                For Each objRec As cHeaderInfoRec In m_arrHeaders
                    If objRec.HeaderName.ToLower = szName.ToLower Then
                        Return objRec
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Adds every entry to the request's header collection, carrying on past failures, and
        ''' returns False if any Add threw. InitWebRequest stores that in m_bHeadersOK without
        ''' failing the request. Headers that HttpWebRequest exposes as properties, such as
        ''' Content-Type, are rejected by Headers.Add and make this return False. A repeated name is
        ''' joined onto the earlier value by the collection.
        ''' </summary>
        Public Function InitHeaders(ByRef objReq As HttpWebRequest) As Boolean
            Dim bRet As Boolean = True

            If objReq Is Nothing = False Then
                If m_arrHeaders.Count > 0 Then
                    For Each objRec As cHeaderInfoRec In m_arrHeaders
                        If objRec Is Nothing = False Then
                            Try
                                objReq.Headers.Add(objRec.HeaderName, objRec.HeaderValue)
                            Catch ex As Exception
                                bRet = False
                            End Try
                        End If
                    Next
                End If
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Name and value read back as empty strings when constructed with Nothing.
        ''' </summary>
        Public Class cHeaderInfoRec
            Private m_szName As String
            Private m_szVal As String

            Public ReadOnly Property HeaderValue() As String
                Get
                    If m_szVal Is Nothing Then
                        Return String.Empty
                    End If
                    Return m_szVal
                End Get
            End Property

            Public ReadOnly Property HeaderName() As String
                Get
                    If m_szName Is Nothing Then
                        Return String.Empty
                    End If
                    Return m_szName
                End Get
            End Property

            Public Sub New(ByVal szName As String, ByVal szVal As String)
                m_szName = szName
                m_szVal = szVal
            End Sub
        End Class
    End Class

End Class
