''' <summary>
''' The electronic journal: what happened at the terminal outside sales (clock on, errors,
''' reports, end of day ...). An entry is written as a .JNL file under ReportTotals, which the
''' background sales task appends (AppendJournal) to the business day's journal
''' Journal\yyyyMMdd.txt and queues in JournalDataToSend for head office. A journal line is
''' tab-separated: date and time, terminal, session, clerk number, clerk, entry type, offset
''' (the function or item it concerns), value, text. Failures to write are logged, never raised.
''' </summary>
Public Class cJournalFile

    Private Shared ReadOnly m_objLock As New Object

    Private Shared Function JournalPath(ByVal szAppPath As String, ByVal dtBusDate As Date) As String
        Return szAppPath & "Journal\" & dtBusDate.ToString("yyyyMMdd") & ".txt"
    End Function

    Private Shared Function MakeLine(ByVal szText As String, ByVal eType As cTransaction.eManualJournalTypes, ByVal objThisEcr As cECRRec, ByVal objClerk As cClerkRec,
                                     ByVal iSessionNo As Integer, ByVal lOffset As Long, ByVal lValue As Long) As String
        Return String.Join(vbTab, {DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), If(objThisEcr Is Nothing, "0", CStr(objThisEcr.EcrNo)), CStr(iSessionNo),
                                   If(objClerk Is Nothing, "0", CStr(objClerk.ClerkID)), If(objClerk Is Nothing, String.Empty, objClerk.Description),
                                   CStr(CInt(eType)), CStr(lOffset), CStr(lValue), If(szText, String.Empty).Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")})
    End Function

    ''' <summary>Queues lines as a .JNL file for the business day, terminal and session (name as the sales files').</summary>
    Private Shared Function QueueLines(ByVal szAppPath As String, ByVal arrLines As IEnumerable(Of String), ByVal dtBusDate As Date, ByVal iEcrNo As Integer, ByVal iSessionNo As Integer) As Boolean
        Dim szFile As String = szAppPath & "ReportTotals\" & dtBusDate.ToString("yyyyMMdd") & Math.Max(0, iEcrNo).ToString("000") & Math.Max(0, iSessionNo).ToString("000") &
                               "-" & DateTime.Now.ToString("HHmmssfff") & Guid.NewGuid.ToString("N").Substring(0, 6)
        If Not cUtilities.WriteToFile(szFile & ".{d}", String.Join(vbCrLf, arrLines) & vbCrLf, False, True) Then
            cLog.Log(szAppPath, cLog.eLogType.Application, "Journal Entry Not Written: " & String.Join(" / ", arrLines), cLog.SeverityLevel.Error)
            Return False
        End If
        Return cUtilities.MoveFileEx(szFile & ".{d}", szFile & ".JNL")
    End Function

    ''' <summary>
    ''' Writes an entry to the journal of the terminal's business day; with bAddToSale it is also
    ''' kept in objTrans (as a hidden line, lOffset its reference). objPosError is not used (a
    ''' failure is logged).
    ''' </summary>
    Public Shared Function AddJournalEntry(ByVal szAppPath As String, ByVal szText As String, ByVal eType As cTransaction.eManualJournalTypes, ByVal objThisEcr As cECRRec,
                                           ByVal objClerk As cClerkRec, ByVal objTrans As cTransaction, Optional ByVal bAddToSale As Boolean = False,
                                           Optional ByVal lOffset As Long = 0, Optional ByVal lValue As Long = 0, Optional ByVal objPosError As cPosError = Nothing,
                                           Optional ByVal iSessionNo As Integer = 0, Optional ByVal lThreadID As Long = 0) As Boolean
        If bAddToSale AndAlso objTrans IsNot Nothing Then objTrans.AddJournalEntry(szText, eType, objThisEcr, objClerk, 0, lOffset)
        Dim dtBusDate As Date = If(objThisEcr Is Nothing, DateTime.Today, objThisEcr.BusinessDate)
        If QueueLines(szAppPath, {MakeLine(szText, eType, objThisEcr, objClerk, iSessionNo, lOffset, lValue)}, dtBusDate, If(objThisEcr Is Nothing, 0, objThisEcr.EcrNo), iSessionNo) Then Return True
        If lThreadID <> 0 Then cLog.Log(szAppPath, cLog.eLogType.Application, "Journal Entry Failed On Thread " & lThreadID)
        Return False
    End Function

    ''' <summary>
    ''' Writes an entry to the journal of dtBusDate (an end of day writes to the day it closes).
    ''' There is no sale here, so bAddToSale has nothing to add to; objPosError is not used.
    ''' </summary>
    Public Shared Function AddJournalEntryForBusDate(ByVal szAppPath As String, ByVal szText As String, ByVal eType As cTransaction.eManualJournalTypes, ByVal objThisEcr As cECRRec,
                                                     ByVal objClerk As cClerkRec, ByVal bAddToSale As Boolean, ByVal lOffset As Long, ByVal lValue As Long,
                                                     ByVal objPosError As cPosError, ByVal dtBusDate As Date, ByVal iSessionNo As Integer) As Boolean
        Return QueueLines(szAppPath, {MakeLine(szText, eType, objThisEcr, objClerk, iSessionNo, lOffset, lValue)}, dtBusDate, If(objThisEcr Is Nothing, 0, objThisEcr.EcrNo), iSessionNo)
    End Function

    ''' <summary>Writes each line of arrLines (a report, device details ...) as an entry; bQueue False writes them straight into the day's journal.</summary>
    Public Shared Function AddJournalEntryArray(ByVal szAppPath As String, ByVal arrLines As ArrayList, ByVal eType As cTransaction.eManualJournalTypes, ByVal objThisEcr As cECRRec,
                                                ByVal objClerk As cClerkRec, ByVal bQueue As Boolean, Optional ByVal objPosError As cPosError = Nothing,
                                                Optional ByVal lOffset As Long = 0, Optional ByVal lValue As Long = 0) As Boolean
        If arrLines Is Nothing OrElse arrLines.Count = 0 Then Return True
        Dim arrEntries As List(Of String) = arrLines.Cast(Of Object).Select(Function(o) MakeLine(CStr(o), eType, objThisEcr, objClerk, 0, lOffset, lValue)).ToList
        Dim dtBusDate As Date = If(objThisEcr Is Nothing, DateTime.Today, objThisEcr.BusinessDate)
        If bQueue Then Return QueueLines(szAppPath, arrEntries, dtBusDate, If(objThisEcr Is Nothing, 0, objThisEcr.EcrNo), 0)
        SyncLock m_objLock
            Return cUtilities.WriteToFile(JournalPath(szAppPath, dtBusDate), String.Join(vbCrLf, arrEntries) & vbCrLf, True, True)
        End SyncLock
    End Function

    ''' <summary>
    ''' Appends a queued .JNL file to the journal of its business day and queues a copy for head
    ''' office (named for the terminal and session it came from); False when either fails.
    ''' </summary>
    Public Shared Function AppendJournal(ByVal szAppPath As String, ByVal dtBusDate As Date, ByVal szFile As String, ByVal objThisEcr As cECRRec, ByVal bIsMaster As Boolean,
                                         ByVal iTerminalNo As Integer, ByVal iSessionNo As Integer) As Boolean
        Dim szText As String
        Try
            szText = IO.File.ReadAllText(szFile)
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.Application, "AppendJournal " & szFile & ": " & ex.Message, cLog.SeverityLevel.Error)
            Return False
        End Try
        SyncLock m_objLock
            If Not cUtilities.WriteToFile(JournalPath(szAppPath, dtBusDate), szText, True, True) Then Return False
        End SyncLock
        If Not bIsMaster Then Return True
        Dim iEcrNo As Integer = If(iTerminalNo > 0, iTerminalNo, If(objThisEcr Is Nothing, 0, objThisEcr.EcrNo))
        Return cUtilities.CopyFile(szFile, szAppPath & "JournalDataToSend\" & dtBusDate.ToString("yyyyMMdd") & iEcrNo.ToString("000") & Math.Max(0, iSessionNo).ToString("000") &
                                   "-" & IO.Path.GetFileName(szFile).Split("-"c).Last)
    End Function

    ''' <summary>
    ''' Closes the business day's journal: moves Journal\yyyyMMdd.txt into Journal\szFolder (where
    ''' a resend finds it), clears objJournal and says so on objLabel when they are given.
    ''' </summary>
    Public Shared Function ResetJournal(ByVal szAppPath As String, ByVal objJournal As CustomControl.CustomJournal, ByVal objLabel As Label, ByVal dtBusDate As Date,
                                        ByVal szFolder As String, ByVal iSessionNo As Integer, ByVal eLogType As cLog.eLogType) As Boolean
        If objLabel IsNot Nothing Then objLabel.Text = cUsrTxt.Txt("Resetting Journal")
        Dim szFile As String = JournalPath(szAppPath, dtBusDate)
        Dim bOK As Boolean = True
        SyncLock m_objLock
            If IO.File.Exists(szFile) Then
                cUtilities.CreateFolder(szAppPath & "Journal\" & szFolder)
                bOK = cUtilities.MoveFileEx(szFile, szAppPath & "Journal\" & szFolder & "\" & IO.Path.GetFileNameWithoutExtension(szFile) & "_" & iSessionNo.ToString("000") & ".txt")
            End If
        End SyncLock
        cLog.Log(szAppPath, eLogType, "ResetJournal " & dtBusDate.ToString("yyyy-MM-dd") & If(bOK, " OK", " Failed"))
        If objJournal IsNot Nothing Then objJournal.ClearItems()
        Return bOK
    End Function

End Class
