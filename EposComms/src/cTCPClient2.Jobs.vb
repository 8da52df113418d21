' Each public method here runs one job on another terminal by passing a job name and its values to
' DoJob, then turns the string array that comes back into the type its caller wants. Done decides
' whether the job succeeded. Value picks fields by position, starting at 1. m_szLastError supplies
' the error text whenever a job fails or gets no answer. WithTimeOut changes the instance-wide
' TimeOutSeconds for a single job and restores it afterwards. The file-sending methods read the
' whole local file into memory before the job runs. The fetching methods write reply field 1 to
' disk through SaveBytes, and ShowMessage reports progress on an optional label from any thread.
Imports System.IO

''' <summary>
''' The jobs another terminal's job server carries out for this one. Each sends its values in
''' argument order under its own name and reads the answer's values in the order the result
''' holds them.
''' </summary>
Partial Public Class cTCPClient2

#Region "Jobs"

    ''' <summary>Runs a terminal job by its IRC name; the answer's values are lines of the data.</summary>
    Public Function InitJob(ByVal eJobCode As cTCPServer2.IRCJobTypes, ByVal szData As String, ByVal iTimeOutSeconds As Integer) As cTCPDataBuffer2
        ' A timeout of 0 or less leaves the current TimeOutSeconds in force, because WithTimeOut
        ' only replaces it for positive values. The reply becomes a buffer through AsBuffer.
        Return AsBuffer(WithTimeOut(iTimeOutSeconds, Function() DoJob("InitJob", eJobCode, szData)))
    End Function

    ''' <summary>Runs a kitchen video job by its name.</summary>
    Public Function InitKVJob(ByVal eJobCode As cTCPServer2.IRCKV2JobTypes, ByVal szData As String, ByVal iTimeOutSeconds As Integer) As cTCPDataBuffer2
        ' This works like InitJob but takes the kitchen video job codes; the reply is read by
        ' AsBuffer in the same way.
        Return AsBuffer(WithTimeOut(iTimeOutSeconds, Function() DoJob("InitKVJob", eJobCode, szData)))
    End Function

    ''' <summary>Tells a kitchen video unit the business day the terminal has moved on to (end of day).</summary>
    Public Function ResetKVMonitor(ByVal dtBusDate As Date) As Boolean
        ' Only success or failure is reported; any values in the answer are ignored.
        Return Done(DoJob("ResetKVMonitor", dtBusDate))
    End Function

    ''' <summary>
    ''' Sends data (text or bytes) to the device the other terminal opened for this one, and reads
    ''' its answer; iTimeOutSeconds 0 keeps the usual wait.
    ''' </summary>
    Public Function SendAndReply(ByVal objData As Object, ByVal iTimeOutSeconds As Integer) As cTCPDataBuffer2
        ' The object goes across as one value whether it is text or bytes. With iTimeOutSeconds 0
        ' the job runs under the current TimeOutSeconds.
        Return AsBuffer(WithTimeOut(iTimeOutSeconds, Function() DoJob("SendAndReply", objData)))
    End Function

    ''' <summary>Runs a job on every terminal through the other terminal (this one too with bIncludeThis).</summary>
    Public Function RunJobAllTerminals(ByVal bIncludeThis As Boolean, ByVal eJobCode As cTCPServer2.IRCJobTypes, ByVal szData As String) As Boolean
        ' The values are sent in this order (bIncludeThis, eJobCode, szData), and that is the
        ' order the job server reads them in.
        Return Done(DoJob("RunJobAllTerminals", bIncludeThis, eJobCode, szData))
    End Function

    ''' <summary>
    ''' This terminal's TCPSendString is the only value sent. Just the outcome and the error text
    ''' are kept from the reply.
    ''' </summary>
    Public Function InitThisTerminal() As cInitTerminalResult
        Dim objResult As New cInitTerminalResult
        Dim arrReply() As String = DoJob("InitThisTerminal", m_objThisEcr.TCPSendString)
        objResult.m_bError = Not Done(arrReply)
        ' m_szError is set only on failure, so a successful result always carries an empty string.
        objResult.m_szError = If(objResult.m_bError, m_szLastError, String.Empty)
        Return objResult
    End Function

    ''' <summary>
    ''' Runs fnJob under a temporary timeout. For example, if TimeOutSeconds is 30 and the call asks
    ''' for 120, the job runs with 120 and the setting goes back to 30 afterwards; if the call asks
    ''' for 0, the job simply runs with 30. TimeOutSeconds belongs to the instance, so the changed
    ''' value applies to anything else using it while the job runs.
    ''' </summary>
    Private Function WithTimeOut(ByVal iTimeOutSeconds As Integer, ByVal fnJob As Func(Of String())) As String()
        Dim iKeep As Integer = TimeOutSeconds
        If iTimeOutSeconds > 0 Then TimeOutSeconds = iTimeOutSeconds
        Try
            Return fnJob()
        Finally
            ' The restore is in Finally so that it still happens when the job throws, and a long
            ' wait cannot carry over into later jobs.
            TimeOutSeconds = iKeep
        End Try
    End Function

    ''' <summary>
    ''' Gives three outcomes: no answer gives eNoReply with no data; otherwise the status is eOK or
    ''' eError according to Done, and the data is copied in both cases.
    ''' </summary>
    Private Function AsBuffer(ByVal arrReply() As String) As cTCPDataBuffer2
        Dim objBuffer As New cTCPDataBuffer2
        If arrReply Is Nothing Then
            objBuffer.Status = cTCPDataBuffer2.StatusTypes.eNoReply
            Return objBuffer
        End If
        objBuffer.Status = If(Done(arrReply), cTCPDataBuffer2.StatusTypes.eOK, cTCPDataBuffer2.StatusTypes.eError)
        ' The join starts at element 1 and takes Length - 1 items, so element 0 is left out. For
        ' example, {x, "a", "b"} gives "a" & vbLf & "b".
        objBuffer.DataString = String.Join(vbLf, arrReply, 1, arrReply.Length - 1)
        Return objBuffer
    End Function

#End Region

#Region "Printer and device ports of the other terminal"

    ''' <summary>
    ''' Each Open job sends its settings in parameter order, and the other terminal reads them
    ''' positionally. This is the only one that carries a baud rate.
    ''' </summary>
    Public Function OpenComPort(ByVal szPort As String, ByVal lBaudRate As Long, ByVal iSendBufferSize As Integer, ByVal iRetries As Integer, ByVal eHandShake As Integer, ByVal iDelay As Integer, ByVal bGetStatus As Boolean, ByVal bSendWholePacket As Boolean) As cOpenPortResult
        Return OpenPort(DoJob("OpenComPort", szPort, lBaudRate, iSendBufferSize, iRetries, eHandShake, iDelay, bGetStatus, bSendWholePacket))
    End Function

    Public Function OpenLPTPort(ByVal szPort As String, ByVal iSendBufferSize As Integer, ByVal iRetries As Integer, ByVal eHandShake As Integer, ByVal iDelay As Integer, ByVal bGetStatus As Boolean, ByVal bSendWholePacket As Boolean) As cOpenPortResult
        Return OpenPort(DoJob("OpenLPTPort", szPort, iSendBufferSize, iRetries, eHandShake, iDelay, bGetStatus, bSendWholePacket))
    End Function

    Public Function OpenUSBPort(ByVal iUsbPort As Integer, ByVal iSendBufferSize As Integer, ByVal iRetries As Integer, ByVal eHandShake As Integer, ByVal iDelay As Integer, ByVal bGetStatus As Boolean, ByVal bSendWholePacket As Boolean) As cOpenPortResult
        Return OpenPort(DoJob("OpenUSBPort", iUsbPort, iSendBufferSize, iRetries, eHandShake, iDelay, bGetStatus, bSendWholePacket))
    End Function

    ''' <summary>
    ''' Compared with the LPT and USB forms, the OPOS form adds bSendLogo and iCodePage between
    ''' iDelay and bGetStatus.
    ''' </summary>
    Public Function OpenOPOSPort(ByVal szPort As String, ByVal iSendBufferSize As Integer, ByVal iRetries As Integer, ByVal eHandShake As Integer, ByVal iDelay As Integer, ByVal bSendLogo As Boolean, ByVal iCodePage As Integer, ByVal bGetStatus As Boolean, ByVal bSendWholePacket As Boolean) As cOpenPortResult
        Return OpenPort(DoJob("OpenOPOSPort", szPort, iSendBufferSize, iRetries, eHandShake, iDelay, bSendLogo, iCodePage, bGetStatus, bSendWholePacket))
    End Function

    ''' <summary>
    ''' The Windows form also sends lPrinterNo, placed just before bSendWholePacket, so the order
    ''' must match the receiving job.
    ''' </summary>
    Public Function OpenWindowsPort(ByVal szPrinter As String, ByVal iSendBufferSize As Integer, ByVal iRetries As Integer, ByVal eHandShake As Integer, ByVal iDelay As Integer, ByVal bSendLogo As Boolean, ByVal iCodePage As Integer, ByVal bGetStatus As Boolean, ByVal lPrinterNo As Long, ByVal bSendWholePacket As Boolean) As cOpenPortResult
        Return OpenPort(DoJob("OpenWindowsPort", szPrinter, iSendBufferSize, iRetries, eHandShake, iDelay, bSendLogo, iCodePage, bGetStatus, lPrinterNo, bSendWholePacket))
    End Function

    ''' <summary>
    ''' The answers to the Close jobs are discarded, so these methods give the caller nothing to
    ''' test.
    ''' </summary>
    Public Sub CloseComPort()
        DoJob("CloseComPort")
    End Sub

    Public Sub CloseLPTPort()
        DoJob("CloseLPTPort")
    End Sub

    Public Sub CloseUSBPort()
        DoJob("CloseUSBPort")
    End Sub

    Public Sub CloseOPOSPort()
        DoJob("CloseOPOSPort")
    End Sub

    ''' <summary>The answer: the port's status and the printer's paper status.</summary>
    Private Function OpenPort(ByVal arrReply() As String) As cOpenPortResult
        Dim objResult As New cOpenPortResult
        ' Nothing is checked before Done so that a missing answer gets its own status,
        ' eTerminalNotfound, distinct from a job that answered with a failure.
        If arrReply Is Nothing Then
            objResult.m_eResult = eComPortStatus.eTerminalNotfound
            objResult.m_szError = m_szLastError
        ElseIf Not Done(arrReply) Then
            objResult.m_eResult = eComPortStatus.OpenFailure
            objResult.m_szError = m_szLastError
        Else
            ' Field 1 holds the port status number, converted to eComPortStatus; field 2 holds the
            ' paper status. Both are read only on success.
            objResult.m_eResult = CType(cUtilities.StringToInt(Value(arrReply, 1)), eComPortStatus)
            objResult.m_ePaperStatus = cUtilities.StringToInt(Value(arrReply, 2))
        End If
        Return objResult
    End Function

#End Region

#Region "Files, images and programs"

    ''' <summary>Sends a file to the other terminal's folder szFolder (its own name kept).</summary>
    Public Function SendFile(ByVal szFileName As String, ByVal objProgress As ProgressBar, ByVal lblMessage As Label, ByVal szFolder As String, ByVal bDeleteAfter As Boolean, ByVal objEcr As cECRRec) As Boolean
        ' The message appears before the existence check, so the label shows "Sending" even for a
        ' file that turns out to be missing and returns False.
        ShowMessage(lblMessage, "Sending " & Path.GetFileName(szFileName))
        If Not File.Exists(szFileName) Then Return False
        ' Only the name part of the path is sent, so the other terminal stores the file in
        ' szFolder under its own name. The bytes are sent last.
        Dim bOK As Boolean = Done(DoJob("SendFile", Path.GetFileName(szFileName), szFolder, File.ReadAllBytes(szFileName)))
        ' The local file is deleted only after a confirmed send, so a failed send leaves it in
        ' place to be tried again.
        If bOK AndAlso bDeleteAfter Then cUtilities.DeleteFile(szFileName)
        Return bOK
    End Function

    ''' <summary>
    ''' This follows SendFile's flow; the clerk number and the two flags go between the folder and
    ''' the file bytes.
    ''' </summary>
    Public Function SendClerkMessageFile(ByVal szFileName As String, ByVal lblMessage As Label, ByVal szFolder As String, ByVal bDeleteAfter As Boolean, ByVal lClerkNo As Long, ByVal bHasRead As Boolean, ByVal bFromStockNet As Boolean) As Boolean
        ShowMessage(lblMessage, "Sending " & Path.GetFileName(szFileName))
        If Not File.Exists(szFileName) Then Return False
        Dim bOK As Boolean = Done(DoJob("SendClerkMessageFile", Path.GetFileName(szFileName), szFolder, lClerkNo, bHasRead, bFromStockNet, File.ReadAllBytes(szFileName)))
        If bOK AndAlso bDeleteAfter Then cUtilities.DeleteFile(szFileName)
        Return bOK
    End Function

    ''' <summary>
    ''' Unlike SendFile, szFileName is sent exactly as given and is not cut down to its name part.
    ''' </summary>
    Public Function DeleteFile(ByVal szFileName As String, ByVal lblMessage As Label, ByVal szFolder As String) As Boolean
        ShowMessage(lblMessage, "Deleting " & szFileName)
        Return Done(DoJob("DeleteFile", szFileName, szFolder))
    End Function

    ''' <summary>Fetches szFileName from the other terminal's folder szFolder into szLocalFile.</summary>
    Public Function GetFile(ByVal szFileName As String, ByVal szFolder As String, ByVal szLocalFile As String) As Boolean
        Dim arrReply() As String = DoJob("GetFile", szFileName, szFolder)
        ' AndAlso means nothing is written unless the job succeeds. The result is True only when
        ' both the job and the save of field 1 succeed.
        Return Done(arrReply) AndAlso SaveBytes(Value(arrReply, 1), szLocalFile)
    End Function

    Public Function SendTheme(ByVal szFileName As String, ByVal objEcr As cECRRec) As Boolean
        ' Themes go through SendFile into the "Themes" folder, with no label and without deleting
        ' the local copy.
        Return SendFile(szFileName, Nothing, Nothing, "Themes", False, objEcr)
    End Function

    ''' <summary>Sends the images of one kind from this terminal's image folder.</summary>
    Public Function SendImages(ByVal eImageType As cImages.eImageType, ByVal lblMessage As Label, ByVal objEcr As cECRRec) As Boolean
        ' The folder is the app path, then "Images", a separator and the enum member's name.
        ' eClerkBioMetricTemplate, for example, gives an "Images" subfolder named
        ' eClerkBioMetricTemplate.
        Dim szFolder As String = m_szAppPath & "Images" & Path.DirectorySeparatorChar & eImageType.ToString
        ' A missing folder counts as success because there is nothing to send.
        If Not Directory.Exists(szFolder) Then Return True
        Dim bOK As Boolean = True
        For Each szFile As String In Directory.GetFiles(szFolder)
            ' SendImage is called before the AndAlso, so every file is still tried after an
            ' earlier failure. The total becomes False if any one of them fails.
            bOK = SendImage(eImageType, szFile, objEcr) AndAlso bOK
            ' "Sent" is shown for each file whether or not that file's job succeeded.
            ShowMessage(lblMessage, "Sent " & Path.GetFileName(szFile))
        Next
        Return bOK
    End Function

    Public Function SendImage(ByVal eImageType As cImages.eImageType, ByVal szFileName As String, ByVal objEcr As cECRRec) As Boolean
        If Not File.Exists(szFileName) Then Return False
        Return Done(DoJob("SendImage", eImageType, Path.GetFileName(szFileName), File.ReadAllBytes(szFileName)))
    End Function

    Public Function SendSingleImage(ByVal eImageType As cImages.eImageType, ByVal szFileName As String) As Boolean
        ' Delegates to SendImage with no terminal record.
        Return SendImage(eImageType, szFileName, Nothing)
    End Function

    Public Function DeleteALLImages(ByVal eImageType As cImages.eImageType) As Boolean
        Return Done(DoJob("DeleteALLImages", eImageType))
    End Function

    ''' <summary>Fetches the other terminal's images of one kind into this terminal's image folder.</summary>
    Public Function GetImages(ByVal eImageType As cImages.eImageType, ByVal lblMessage As Label, ByVal bOverwrite As Boolean) As Boolean
        Dim arrReply() As String = DoJob("GetImages", eImageType)
        If Not Done(arrReply) Then Return False
        Dim szFolder As String = m_szAppPath & "Images" & Path.DirectorySeparatorChar & eImageType.ToString
        ' From element 1 on, the reply holds pairs of name and bytes. With Length 5, i takes 1 and
        ' 3 (files at 1–2 and 3–4). With Length 4, i takes only 1, so element 3 has no partner and
        ' is skipped.
        For i As Integer = 1 To arrReply.Length - 2 Step 2
            ' GetFileName removes any folder part from the name that was sent, so every file lands
            ' in the local image folder.
            Dim szFile As String = Path.Combine(szFolder, Path.GetFileName(arrReply(i)))
            ' When bOverwrite is False, existing files are kept. SaveBytes's result is not
            ' checked, and the method returns True once the job itself succeeded.
            If bOverwrite OrElse Not File.Exists(szFile) Then SaveBytes(arrReply(i + 1), szFile)
            ShowMessage(lblMessage, "Got " & arrReply(i))
        Next
        Return True
    End Function

    Public Function SendBiometricTemplates(ByVal lblMessage As Label, ByVal objEcr As cECRRec) As Boolean
        ' Biometric templates are sent as the images of one particular type.
        Return SendImages(cImages.eImageType.eClerkBioMetricTemplate, lblMessage, objEcr)
    End Function

    ''' <summary>Sends a program (a database dump) to the other terminal, showing the progress.</summary>
    Public Function SendProgram(ByVal objStream As FileStream, ByVal objProgress As ProgressBar) As Boolean
        ' The open stream travels as the job's value, together with the name part of the stream's
        ' file.
        Dim bOK As Boolean = Done(DoJob("SendProgram", Path.GetFileName(objStream.Name), objStream))
        ' The bar is filled after the job whether it succeeded or not. Any exception from the
        ' control is caught so that it cannot change the returned result.
        If objProgress IsNot Nothing Then
            Try
                objProgress.Value = objProgress.Maximum
            Catch ex As Exception
            End Try
        End If
        Return bOK
    End Function

    ''' <summary>Fetches program szProgram of terminal lFromEcr into szLocalFile; the file name, or empty.</summary>
    Public Function GetProgram(ByVal lFromEcr As Long, ByVal szProgram As String, ByVal iTimeOutSeconds As Integer, ByVal szLocalFile As String) As String
        ' The timeout override works as in InitJob: 0 or less keeps the current setting.
        Dim arrReply() As String = WithTimeOut(iTimeOutSeconds, Function() DoJob("GetProgram", lFromEcr, szProgram))
        ' The local path is returned only when both the job and the save succeed; in every other
        ' case the result is an empty string.
        If Done(arrReply) AndAlso SaveBytes(Value(arrReply, 1), szLocalFile) Then Return szLocalFile
        Return String.Empty
    End Function

    Public Function UpdateDbConfig(ByVal szConfig As String) As Boolean
        Return Done(DoJob("UpdateDbConfig", szConfig))
    End Function

    Public Function SetWorkingFolder(ByVal szFolder As String) As Boolean
        Return Done(DoJob("SetWorkingFolder", szFolder))
    End Function

    Public Function SetDateAndTime() As Boolean
        ' Sends this terminal's current local time as the job's value.
        Return Done(DoJob("SetDateAndTime", Date.Now))
    End Function

    Public Function GetPluStock(ByVal szLocalFile As String) As Boolean
        Dim arrReply() As String = DoJob("GetPluStock")
        ' Both this method and GetSalesItemEnabled save reply field 1 to szLocalFile, and return
        ' True only when the job and the save both succeed.
        Return Done(arrReply) AndAlso SaveBytes(Value(arrReply, 1), szLocalFile)
    End Function

    Public Function GetSalesItemEnabled(ByVal szLocalFile As String) As Boolean
        Dim arrReply() As String = DoJob("GetSalesItemEnabled")
        Return Done(arrReply) AndAlso SaveBytes(Value(arrReply, 1), szLocalFile)
    End Function

    ''' <summary>Report iReport of terminal iEcrNo for the business date, fetched to a temp file.</summary>
    Public Function GetReportFile(ByVal iEcrNo As Integer, ByVal iReport As Integer, ByVal szParams As String, ByVal dtBusinessDate As Date) As cGetReportFileResult
        Dim objResult As New cGetReportFileResult
        Dim arrReply() As String = DoJob("GetReportFile", iEcrNo, iReport, szParams, dtBusinessDate)
        ' When the job fails, the result keeps its defaults, with no file name set.
        If Done(arrReply) Then
            ' A random GUID in "N" form (32 hex digits, no hyphens) names the file in the temp
            ' folder, so reports fetched one after another never overwrite each other. The name is
            ' set even if the save then fails; m_bOK tells which happened.
            objResult.m_szFileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
            objResult.m_bOK = SaveBytes(Value(arrReply, 1), objResult.m_szFileName)
        End If
        Return objResult
    End Function

    Public Function WriteHandHeldSales(ByVal szFileName As String, ByVal dtBusinessDate As Date, ByVal bDeleteAfter As Boolean) As Boolean
        If Not File.Exists(szFileName) Then Return False
        ' The values go in this order: file name only, business date, then the file's bytes. The
        ' local file is deleted only when the job succeeds and bDeleteAfter is set.
        Dim bOK As Boolean = Done(DoJob("WriteHandHeldSales", Path.GetFileName(szFileName), dtBusinessDate, File.ReadAllBytes(szFileName)))
        If bOK AndAlso bDeleteAfter Then cUtilities.DeleteFile(szFileName)
        Return bOK
    End Function

    Public Function PendingSalesFilesCount(ByVal iLoopTimes As Integer) As Long
        Dim arrReply() As String = DoJob("PendingSalesFilesCount", iLoopTimes)
        ' -1 tells a failed job apart from a real count of zero pending files.
        If Not Done(arrReply) Then Return -1
        Return cUtilities.StringToLong(Value(arrReply, 1))
    End Function

    ''' <summary>A receipt (its print document in objStream) kept on the master, which is told this terminal (the last value) as the one it came from.</summary>
    Public Function SaveReceipt(ByVal objStream As Stream, ByVal lClerkID As Long, ByVal dtBusinessDate As Date, ByVal lTransactionNo As Long, ByVal lTransactionPos As Long, ByVal eTransactionType As Integer, ByVal lTransactionOffset As Long, ByVal dSaleTotal As Double, ByVal szTrackName As String, ByVal szTransactionGUID As String, ByVal lMainMedia As Long, ByVal dDiscountTotal As Double) As cSaveReceiptResult
        Dim objResult As New cSaveReceiptResult
        ' Only m_bSent is filled. This terminal's record is appended after the stream as the job's
        ' last value.
        objResult.m_bSent = Done(DoJob("SaveReceipt", lClerkID, dtBusinessDate, lTransactionNo, lTransactionPos, eTransactionType, lTransactionOffset, dSaleTotal, szTrackName, szTransactionGUID, lMainMedia, dDiscountTotal, objStream, m_objThisEcr))
        Return objResult
    End Function

    Public Function SendTransItemsToKV(ByVal szData As String) As Boolean
        Return Done(DoJob("SendTransItemsToKV", szData))
    End Function

    ''' <summary>
    ''' A Nothing label means there is nothing to show. From another thread the text is set through
    ''' Invoke, which waits until the UI thread has done it. On the UI thread, Refresh repaints the
    ''' label straight away so the text shows during long loops. Any exception, such as one from a
    ''' disposed label, is swallowed so that progress reporting never stops a transfer.
    ''' </summary>
    Private Shared Sub ShowMessage(ByVal lblMessage As Label, ByVal szText As String)
        If lblMessage Is Nothing Then Exit Sub
        Try
            If lblMessage.InvokeRequired Then
                lblMessage.Invoke(New Action(Sub() lblMessage.Text = szText))
            Else
                lblMessage.Text = szText
                lblMessage.Refresh()
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
