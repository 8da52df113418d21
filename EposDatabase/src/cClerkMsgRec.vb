''' <summary>
''' A message between head office and a clerk. Its text file holds header lines "From:",
''' "UserID:", "Subject:" and "Date:" (yyyy-MM-dd HH:mm:ss), a blank line, then the message lines;
''' the ClerkMessages table holds the rest (clerk, read, received).
''' </summary>
Public Class cClerkMsgRec

    Public m_bFromStockNet As Boolean
    Public m_bHasRead As Boolean
    Public m_bReceived As Boolean
    Public m_dtDateTime As Date
    Public m_lClerkNo As Long
    Public m_lID As Long
    Public m_szFileName As String
    Public m_szFrom As String
    Public m_szStockNetUSERID As String
    Public m_szSubject As String
    Public m_arrMessageLines() As String

    Private Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

    Public Sub CopyFromRec(ByVal objRec As cClerkMsgRec)
        m_bFromStockNet = objRec.m_bFromStockNet
        m_bHasRead = objRec.m_bHasRead
        m_bReceived = objRec.m_bReceived
        m_dtDateTime = objRec.m_dtDateTime
        m_lClerkNo = objRec.m_lClerkNo
        m_lID = objRec.m_lID
        m_szFileName = objRec.m_szFileName
        m_szFrom = objRec.m_szFrom
        m_szStockNetUSERID = objRec.m_szStockNetUSERID
        m_szSubject = objRec.m_szSubject
        m_arrMessageLines = If(objRec.m_arrMessageLines Is Nothing, Nothing, CType(objRec.m_arrMessageLines.Clone, String()))
    End Sub

    ''' <summary>Reads a message file (the file's name, without extension, becomes m_szFileName); False when it can't be read.</summary>
    Public Function LoadFile(ByVal szFile As String) As Boolean
        Dim arrLines() As String
        Try
            arrLines = IO.File.ReadAllLines(szFile)
        Catch ex As Exception
            Return False
        End Try
        m_szFileName = IO.Path.GetFileNameWithoutExtension(szFile)
        Dim iLine As Integer = 0
        Do While iLine < arrLines.Length AndAlso arrLines(iLine).Length > 0
            Dim iColon As Integer = arrLines(iLine).IndexOf(":"c)
            If iColon > 0 Then
                Dim szValue As String = arrLines(iLine).Substring(iColon + 1).Trim
                Select Case arrLines(iLine).Substring(0, iColon).Trim.ToUpperInvariant
                    Case "FROM" : m_szFrom = szValue
                    Case "USERID" : m_szStockNetUSERID = szValue
                    Case "SUBJECT" : m_szSubject = szValue
                    Case "DATE" : Date.TryParseExact(szValue, DATE_FORMAT, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, m_dtDateTime)
                End Select
            End If
            iLine += 1
        Loop
        m_arrMessageLines = arrLines.Skip(iLine + 1).ToArray
        Return True
    End Function

    Public Function SaveFile(ByVal szFile As String) As Boolean
        Dim objText As New Text.StringBuilder
        objText.AppendLine("From: " & m_szFrom)
        objText.AppendLine("UserID: " & m_szStockNetUSERID)
        objText.AppendLine("Subject: " & m_szSubject)
        objText.AppendLine("Date: " & m_dtDateTime.ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture))
        objText.AppendLine()
        If m_arrMessageLines IsNot Nothing Then
            For Each szLine As String In m_arrMessageLines
                objText.AppendLine(If(szLine, String.Empty).Replace(vbLf, String.Empty))
            Next
        End If
        Return cUtilities.WriteToFile(szFile, objText.ToString, False, True)
    End Function

    ''' <summary>The read receipt sent back to head office: message file, clerk, head office user and when it was read, each ending ChrW(31).</summary>
    Public ReadOnly Property StockNetMessageReadLine As String
        Get
            Dim szSep As String = ChrW(31)
            Return m_szFileName & szSep & m_lClerkNo & szSep & m_szStockNetUSERID & szSep & DateTime.Now.ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture) & szSep
        End Get
    End Property

End Class
