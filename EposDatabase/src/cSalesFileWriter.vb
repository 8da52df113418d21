''' <summary>
''' A data file for a background sender: written under the kind's folder as
''' yyyyMMdd + terminal (3 digits) + session (3 digits) + "-" + a unique stamp + "." + the
''' extension given, first as a ".{d}" file that senders pass over, renamed to its extension
''' when closed (or deleted when cancelled). The lines written are kept too, for a caller that
''' sends them itself (GetByteArray).
''' </summary>
Public Class cSalesFileWriter

    Private Const WRITING_EXT As String = ".{d}"

    Private ReadOnly m_eType As eNumType
    Private ReadOnly m_szAppPath As String
    Private ReadOnly m_szFileName As String
    Private ReadOnly m_objLines As New Text.StringBuilder
    Private m_objWriter As IO.StreamWriter

    Public Property LastError As String = String.Empty
    ''' <summary>GetByteArray ends each line with CR LF (else the lines run on).</summary>
    Public Property IncludeCRLFInByteStream As Boolean

    Public Sub New(ByVal eType As eNumType, ByVal szAppPath As String, ByVal dtBusDate As Date, ByVal iEcrNo As Integer, ByVal iSessionNo As Integer, ByVal szExtension As String)
        m_eType = eType
        m_szAppPath = szAppPath
        m_szFileName = dtBusDate.ToString("yyyyMMdd") & Math.Max(0, iEcrNo).ToString("000") & Math.Max(0, iSessionNo).ToString("000") & "-" &
                       DateTime.Now.ToString("HHmmssfff") & Guid.NewGuid.ToString("N").Substring(0, 6) & "." & If(szExtension, String.Empty).TrimStart("."c)
    End Sub

    ''' <summary>The folder, under the application's, that a kind of file is written to and its sender reads.</summary>
    Public Shared Function GetFolder(ByVal eType As eNumType) As String
        Select Case eType
            Case eNumType.PosLink, eNumType.eLedgerTransaction, eNumType.eLoyaltyFile, eNumType.NewCustomers, eNumType.SpecialRecordType
                Return "LoyaltyDataToSend"
            Case eNumType.CS_IP : Return "CashLessDataToSend"
            Case eNumType.ePlayLink, eNumType.ePlayLinkBookings, eNumType.eChkINOUT, eNumType.PLink_UPD : Return "PlayLinkUpdates"
            Case eNumType.eClerkMessageResponse : Return "ClerkMessagesToSend"
            Case eNumType.eWebOrderStatusChange : Return "WebOrderStatusToSend"
            Case eNumType.FailedVouchers, eNumType.eICSaleFile : Return "FailedWebVouchers"
            Case eNumType.PLAYTECH_NEON, eNumType.ePlaytechNeonTransData : Return "PlaytechNeonToSend"
            Case eNumType.PLAYTECH_VOUCHER, eNumType.eOrderExportFile : Return "AtreemoToSend"
            Case eNumType.EAGLEEYE, eNumType.eCustomerFilesPending : Return "EagleEyeToSend"
            Case eNumType.THANKQ : Return "ThankQToSend"
            Case Else : Return "SalesDataToSend"
        End Select
    End Function

    Private ReadOnly Property FolderPath As String
        Get
            Return IO.Path.Combine(m_szAppPath, GetFolder(m_eType))
        End Get
    End Property

    ''' <summary>The file's name once closed (no folder).</summary>
    Public Function FileNameUsed() As String
        Return m_szFileName
    End Function

    Public Function OpenFile() As Boolean
        Try
            IO.Directory.CreateDirectory(FolderPath)
            m_objWriter = New IO.StreamWriter(IO.Path.Combine(FolderPath, m_szFileName & WRITING_EXT), False, New Text.UTF8Encoding(False))
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    Public Function WriteLine(ByVal szLine As String) As Boolean
        If m_objWriter Is Nothing Then
            LastError = "File Not Open"
            Return False
        End If
        Try
            m_objWriter.Write(szLine & vbCrLf)
            m_objLines.Append(szLine)
            If IncludeCRLFInByteStream Then m_objLines.Append(vbCrLf)
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>The lines written so far, as UTF-8.</summary>
    Public Function GetByteArray() As Byte()
        Return New Text.UTF8Encoding(False).GetBytes(m_objLines.ToString)
    End Function

    ''' <summary>Closes the file and gives it its extension, so its sender takes it.</summary>
    Public Function CloseFile() As Boolean
        If m_objWriter Is Nothing Then Return False
        Try
            m_objWriter.Close()
            m_objWriter = Nothing
            Dim szFinal As String = IO.Path.Combine(FolderPath, m_szFileName)
            If IO.File.Exists(szFinal) Then IO.File.Delete(szFinal)
            IO.File.Move(szFinal & WRITING_EXT, szFinal)
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Closes and deletes the file: nothing is left to send.</summary>
    Public Sub CancelFile()
        If m_objWriter IsNot Nothing Then
            m_objWriter.Close()
            m_objWriter = Nothing
        End If
        cUtilities.DeleteFile(IO.Path.Combine(FolderPath, m_szFileName & WRITING_EXT))
    End Sub

    Public Enum eNumType
        CS_IP
        EAGLEEYE
        eChkINOUT
        eClerkMessageResponse
        eCustomerFilesPending
        eICSaleFile
        eLedgerTransaction
        eLoyaltyFile
        eOrderExportFile
        ePlayLink
        ePlayLinkBookings
        ePlaytechNeonTransData
        ePresetCollectionTimes
        eWebOrderStatusChange
        FailedVouchers
        NewCustomers
        PLAYTECH_NEON
        PLAYTECH_VOUCHER
        PLink_UPD
        PosLink
        SpecialRecordType
        STOCKNET
        THANKQ
    End Enum

End Class
