' Loads name=address pairs from Hosts.txt in the application folder into a table keyed by name,
' and returns the entry for a given name.
Option Explicit On

Public Class cHosts

#Region "Members"
    Private m_arrHosts As Hashtable
#End Region

#Region "Class cHost"
    Public Class cHost
        Public m_szHost As String
        Public m_szIP As String
    End Class
#End Region

#Region "Sub New"
    Public Sub New()
        m_arrHosts = New Hashtable
    End Sub
#End Region

#Region "InitHosts"
    ''' <summary>
    ''' szAppPath is joined directly to "Hosts.txt", so it must already end with a path separator.
    ''' </summary>
    Public Sub InitHosts(ByVal szAppPath As String)
        Dim arr As ArrayList
        Dim pos As String
        Dim arrSplit As String()
        Dim ob As cHost

        arr = EposDatabase.cUtilities.ReadFileLines(szAppPath & "Hosts.txt")
        If arr.Count > 0 Then
            For Each pos In arr
                If pos.StartsWith("//") = False Then
                    arrSplit = pos.Split(CChar("="))
                    ' Only lines with exactly one "=" are used. The text on each side is kept as
                    ' it is, without trimming.
                    If arrSplit.Length = 2 Then
                        ob = New cHost
                        ob.m_szHost = arrSplit(0)
                        ob.m_szIP = arrSplit(1)
                        ' Entries with an empty name or address are skipped, and when a name
                        ' repeats, the first line wins.
                        If ob.m_szHost.Length > 0 AndAlso ob.m_szIP.Length > 0 AndAlso m_arrHosts.ContainsKey(ob.m_szHost) = False Then
                            m_arrHosts.Add(ob.m_szHost, ob)
                        End If
                    End If
                End If
            Next
        End If
    End Sub
#End Region

#Region "GetHost"
    Public Function GetHost(ByVal szHost As String) As cHost
        Dim objRet As cHost

        objRet = Nothing
        ' Returns Nothing for a name that was not loaded. Lookups are case-sensitive because the
        ' Hashtable uses the default comparer.
        If m_arrHosts.ContainsKey(szHost) Then objRet = CType(m_arrHosts(szHost), cHost)
        Return objRet
    End Function
#End Region

End Class
