' Builds the request text for terminal report and receipt-reprint commands and reads back the
' terminal's newline-separated "key=value" reply. SendString picks a fixed set of field lines by
' ReportType and ends them with field 99. DecodeReply stores the field 48 value as report data and
' sets the completion flag when field 99 arrives. XML then parses that stored data, so DecodeReply
' must run before XML returns anything useful.
Imports System.IO
Imports EposDatabase.cUtilities
Imports System.Xml

Public Class cWorldPayReportRecord
    Public Enum eNumReportType
        eNONE
        eXReport
        eZReport
        eReprintsCustomerReceipt
        eReprintsMerchantReceipt
    End Enum

    Private m_bPacketOK As Boolean = False            '  True when Station commmand record is returning a good result  
    Private m_eReportType As eNumReportType = eNumReportType.eNONE
    ''' <summary>
    ''' Holds the last field 48 value. DecodeReply never clears it, so a reply without field 48
    ''' keeps the previous report data.
    ''' </summary>
    Private m_szReportData As String = String.Empty
    Private m_iInstanceNo As Integer

    Public ReadOnly Property ReportComplete() As Boolean
        Get
            Return m_bPacketOK
        End Get
    End Property

    Public Property ReportType() As eNumReportType
        Set(ByVal value As eNumReportType)
            m_eReportType = value
        End Set
        Get
            Return m_eReportType
        End Get
    End Property

    Public Property InstanceNo() As Integer
        Set(ByVal value As Integer)
            m_iInstanceNo = value
        End Set
        Get
            Return m_iInstanceNo
        End Get
    End Property

    ''' <summary>
    ''' Each character becomes one byte holding its Asc code, so the array length equals the string
    ''' length. A code above 255 makes CByte throw.
    ''' </summary>
    Private Function ConvertStringToByteArray(ByVal stringToConvert As String) As Byte()
        Dim rtn(0 To stringToConvert.Length - 1) As Byte
        Dim t As Char

        Dim i As Int64 = 0
        For Each t In stringToConvert
            rtn(i) = CByte(Asc(t))
            i = i + 1
        Next
        Return rtn
    End Function

    ''' <summary>
    ''' Parses again on every read. It returns an empty document when there is no report data.
    ''' </summary>
    Public ReadOnly Property XML() As XmlDocument
        Get
            Dim xmlDoc As New XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities.
            xmlDoc.XmlResolver = Nothing
            If m_szReportData.Length > 0 Then
                'Convert string to byte array 
                Dim bytes As Byte() = ConvertStringToByteArray(m_szReportData)
                'Create a memory stream 
                Dim ms As New MemoryStream(bytes)
                ' A parse failure is swallowed, so callers get a document whose DocumentElement is
                ' Nothing instead of an exception.
                Try
                    xmlDoc.Load(ms)
                Catch ex As Exception

                End Try
                CloseMemoryStream(ms)
            End If
            Return xmlDoc
        End Get
    End Property

    ''' <summary>
    ''' Clears the flag first, so the result reflects only this reply. It returns True only if some
    ''' line had key 99, e.g. "48=&lt;r/&gt;" LF "99=0" stores "&lt;r/&gt;" and returns True.
    ''' </summary>
    Public Function DecodeReply(ByVal szData As String) As Boolean
        m_bPacketOK = False
        If szData.Length = 0 Then Return m_bPacketOK

        ' Splitting only on LF leaves any CR from CRLF endings at the end of each value, including
        ' the stored report data.
        Dim szLines() As String = szData.Split(New Char() {Chr(10)})
        For iLoop As Integer = 0 To szLines.Length - 1
            ' Only the first "=" separates key from value, so a value may itself hold "=".
            ' A line without "=" is skipped like a malformed line.
            Dim szFields() As String = szLines(iLoop).Split(New Char() {Chr(61)}, 2)
            If szFields.Length <> 2 Then Continue For
            ' Val reads leading digits, so a non-numeric key gives 0 and falls to Case Else.
            Dim iField As Integer = CInt(Val(szFields(0)))
            Dim szData1 As String = szFields(1)

            ' Every listed key other than 48 and 99 is accepted and ignored.
            Select Case iField
                Case 1                                  '  Result
                Case 2                                  '  Function code
                Case 3                                  '  Version number
                Case 13                                 '  TID
                Case 14
                Case 15
                Case 16
                Case 17
                Case 18
                Case 19
                Case 25 '  20 - 29
                Case 41
                Case 98
                Case 107  '  102 - 110
                Case 48
                    m_szReportData = szData1
                Case 99                                 '  End of data flag
                    m_bPacketOK = True
                Case Else
            End Select
        Next
        Return m_bPacketOK
    End Function

    ''' <summary>
    ''' For eXReport with InstanceNo 3 this yields "1=2217", "2=36", "107=INST3", "99=0", each
    ''' ending in LF. eNONE yields an empty string.
    ''' </summary>
    Public Function SendString() As String
        Dim szData As String = String.Empty

        Select Case m_eReportType
            Case eNumReportType.eReprintsCustomerReceipt
                szData &= "1=1234" & vbLf
                szData &= "2=23" & vbLf
                ' The instance line is added only for positive numbers, so zero or negative sends
                ' no instance field.
                If InstanceNo > 0 Then szData &= "107=INST" & InstanceNo & vbLf
                szData &= "99=0" & vbLf
            Case eNumReportType.eReprintsMerchantReceipt
                szData &= "1=121" & vbLf
                szData &= "2=22" & vbLf
                If InstanceNo > 0 Then szData &= "107=INST" & InstanceNo & vbLf
                szData &= "99=0" & vbLf
            Case eNumReportType.eXReport
                szData &= "1=2217" & vbLf
                szData &= "2=36" & vbLf
                If InstanceNo > 0 Then szData &= "107=INST" & InstanceNo & vbLf
                szData &= "99=0" & vbLf
            Case eNumReportType.eZReport
                szData &= "1=2218" & vbLf
                szData &= "2=37" & vbLf
                If InstanceNo > 0 Then szData &= "107=INST" & InstanceNo & vbLf
                szData &= "99=0" & vbLf
        End Select

        Return szData
    End Function
End Class
