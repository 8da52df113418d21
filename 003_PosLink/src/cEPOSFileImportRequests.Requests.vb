Imports EposDatabase
Imports EposWebComms

Partial Public Class cEPOSFileImportRequests

    ''' <summary>The GuestLine service a GuestPay environment uses: its address and key.</summary>
    Public Class GuestLineInfoResult
        Inherits Result

        Public Property Url As String = String.Empty
        Public Property Key As String = String.Empty
    End Class

#Region "Service setup"
    ''' <summary>
    ''' Points the SOAP client at szURL (or the file-import service URL of the options) and gives
    ''' the same address, ending in "/", as the base of the REST calls.
    ''' </summary>
    Private Function SetupService(Optional ByVal szURL As String = "") As cSetupServiceResult
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.FileImportServiceTimeout
        ClearExceptions()

        If szURL.Length = 0 Then szURL = cGlobalOptions.GetOption.FileImportServiceURL
        If szURL.Length > 5 Then
            If Not szURL.EndsWith("/") Then szURL &= "/"
            objResult.m_szBaseURL = szURL
            Try
                If m_objService Is Nothing Then m_objService = New cFileImportSoapRequests
                m_objService.Url = szURL & "FileImportService.asmx"
                m_objService.UserAgent = "PosLink"
                m_objService.AuthHeader = MakeAuthHeader()
                m_objService.Timeout = objResult.m_iTimeOutSeconds * 1000
                m_objService.Proxy = m_objProxy
                m_objService.KeepAliveService = KeepAliveService
                m_objService.SendChunked = SendChunked
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        Else
            LastException = "Invalid WebService URL Setup"
            objResult.m_bResult = False
        End If

        If Not objResult.m_bResult Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If
        Return objResult
    End Function

    ''' <summary>"area/company/location/terminal", the path of this terminal's requests.</summary>
    Private Function TerminalPath(ByVal szArea As String) As String
        Return szArea & "/" & Uri.EscapeDataString(CompanyCode) & "/" & Uri.EscapeDataString(LocationCode) & "/" & m_objThisEcr.EcrNo
    End Function

    Private Overloads Function RestRequest(Of T As Class)(ByVal szPath As String, ByVal bPost As Boolean, Optional ByVal objData As Object = Nothing,
                                                Optional ByVal iTimeOutSeconds As Integer = 0, Optional ByVal objProgressBar As ProgressBar = Nothing) As T
        Dim objSetup As cSetupServiceResult = SetupService()
        If iTimeOutSeconds > 0 Then objSetup.m_iTimeOutSeconds = iTimeOutSeconds
        objSetup.m_objProgressBar = objProgressBar
        Return RestRequest(Of T)(objSetup, szPath, bPost, objData)
    End Function

    ''' <summary>The result, or one that carries LastException as its error when there is none.</summary>
    Private Function OrError(Of T As {Result, New})(ByVal objResult As T) As T
        If objResult Is Nothing Then
            objResult = New T
            objResult.IsError = True
            objResult.ErrorMessage = LastException
        End If
        Return objResult
    End Function
#End Region

#Region "Service and terminal"
    ''' <summary>Tests the service at szURL: reachable, and these credentials accepted.</summary>
    Public Function TestWebService(ByVal szURL As String) As ServiceTestResult
        Dim objResult As ServiceTestResult = RestRequest(Of ServiceTestResult)(SetupService(szURL), TerminalPath("servicetest"), False)
        If objResult Is Nothing Then
            objResult = New ServiceTestResult With {.IsError = True, .ErrorMessage = LastException}
        End If
        Return objResult
    End Function

    ''' <summary>Whether this company's tills use the new (REST) API, and where telemetry goes.</summary>
    Public Function ApiCheck() As CoreAPI.ApiCheckResult
        Dim objResult As CoreAPI.ApiCheckResult = RestRequest(Of CoreAPI.ApiCheckResult)(TerminalPath("apicheck"), False)
        If objResult Is Nothing Then
            objResult = New CoreAPI.ApiCheckResult With {.IsError = True, .ErrorMessage = LastException}
        End If
        Return objResult
    End Function

    Public Function CheckSuspendedStatus(ByVal iEcrNo As Integer) As CheckSuspendedStatusResult
        Return RestRequest(Of CheckSuspendedStatusResult)("terminal/suspended/" & Uri.EscapeDataString(CompanyCode) & "/" & Uri.EscapeDataString(LocationCode) & "/" & iEcrNo, False)
    End Function

    ''' <summary>Tells the service this terminal is alive, with its details, and returns what waits for it.</summary>
    Public Function Heartbeat(ByVal objInfo As TerminalInfoRec) As HeartbeatResult
        Dim objResult As HeartbeatResult = RestRequest(Of HeartbeatResult)(TerminalPath("terminal/heartbeat"), True, objInfo)
        If objResult Is Nothing Then objResult = New HeartbeatResult With {.IsError = True, .Errormessage = LastException}
        Return objResult
    End Function

    ''' <summary>Tells the service this terminal needs no further heartbeat answer for the application.</summary>
    Public Sub RemoveBeatRequest(ByVal eAppID As SoapApis.FileImport.eApplicationID)
        RestRequest(Of Result)(TerminalPath("terminal/removebeat") & "?appid=" & CInt(eAppID), True)
    End Sub

    ''' <summary>Clears the repatch flag of the terminals listed in szTills.</summary>
    Public Sub UnflagRepatch(ByVal szTills As String)
        RestRequest(Of Result)(TerminalPath("terminal/unflagrepatch") & "?tills=" & Uri.EscapeDataString(szTills), True)
    End Sub
#End Region

#Region "Licence"
    ''' <summary>
    ''' Sends the licence's state (number, PC serial, pay code, expiry) to the licence service and
    ''' returns its answer: payment status, a disabled flag, new licence data and the service
    ''' address. Nothing when the service can't be reached.
    ''' </summary>
    Public Function CheckLicenceFile(ByVal iTimeOutSeconds As Integer, ByVal lLicenceNo As Long, ByVal szPCID As String, ByVal bPayCodeEntered As Boolean,
                                     ByVal szPaycode As String, ByVal szVersion As String, ByVal lDaysToExpire As Long, ByVal bExtraCodeEntered As Boolean,
                                     ByVal iGenMethod As Integer, ByVal lRemainingDays As Long, ByVal bDotNet4Compatable As Boolean, ByVal iTLSStatus As Integer) As CheckLicenceResult
        Dim objData As New Dictionary(Of String, Object) From {
            {"description", m_objThisEcr.Description}, {"ipAddress", m_objThisEcr.IPAddress}, {"licenceNo", lLicenceNo}, {"pcId", szPCID},
            {"payCodeEntered", bPayCodeEntered}, {"payCode", szPaycode}, {"version", szVersion}, {"daysToExpire", lDaysToExpire},
            {"extraCodeEntered", bExtraCodeEntered}, {"genMethod", iGenMethod}, {"remainingDays", lRemainingDays},
            {"dotNet4Compatable", bDotNet4Compatable}, {"tlsStatus", iTLSStatus}}
        Return RestRequest(Of CheckLicenceResult)(TerminalPath("licence/check"), True, objData, iTimeOutSeconds)
    End Function

    ''' <summary>The licence file for a licence number the user entered, for this PC.</summary>
    Public Function GetLicenceFile(ByVal lLicenceNo As Long, ByVal szPCID As String, ByVal iEcrNo As Integer, ByVal szDescription As String,
                                   ByVal szIPAddress As String, ByVal szVersion As String) As GetLicenceFileResult
        Dim objData As New Dictionary(Of String, Object) From {
            {"licenceNo", lLicenceNo}, {"pcId", szPCID}, {"terminalNo", iEcrNo}, {"description", szDescription}, {"ipAddress", szIPAddress}, {"version", szVersion}}
        Return RestRequest(Of GetLicenceFileResult)("licence/file", True, objData)
    End Function

    ''' <summary>The licence file the service holds for this terminal and PC.</summary>
    Public Function GetLicenceNumber(ByVal szPCID As String, ByVal iEcrNo As Integer, ByVal szDescription As String, ByVal szIPAddress As String,
                                     ByVal szVersion As String, ByVal iGenMethod As Integer) As GetLicenceFileResult
        Dim objData As New Dictionary(Of String, Object) From {
            {"pcId", szPCID}, {"description", szDescription}, {"ipAddress", szIPAddress}, {"version", szVersion}, {"genMethod", iGenMethod}}
        Return RestRequest(Of GetLicenceFileResult)("licence/number/" & Uri.EscapeDataString(CompanyCode) & "/" & Uri.EscapeDataString(LocationCode) & "/" & iEcrNo, True, objData)
    End Function
#End Region

#Region "Files"
    Private Function FileQuery(ByVal szFileName As String, ByVal szFolder As String) As String
        Return "?file=" & Uri.EscapeDataString(szFileName) & "&folder=" & Uri.EscapeDataString(szFolder)
    End Function

    ''' <summary>A file of the application's release on the update server.</summary>
    Public Function GetApplicationFile(ByVal iTimeOutSeconds As Integer, ByVal szDomain As String, ByVal szPath As String, ByVal szFileName As String,
                                       ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal bBeta As Boolean, ByVal bCompress As Boolean,
                                       ByVal objProgressBar As ProgressBar) As GetFileResult
        Dim szQuery As String = "?domain=" & Uri.EscapeDataString(szDomain) & "&path=" & Uri.EscapeDataString(szPath) & "&file=" & Uri.EscapeDataString(szFileName) &
                                "&apptype=" & CInt(eAppType) & "&beta=" & bBeta & "&compress=" & bCompress
        Return RestRequest(Of GetFileResult)(TerminalPath("posupdates/applicationfile") & szQuery, False, Nothing, iTimeOutSeconds, objProgressBar)
    End Function

    ''' <summary>A pending update file for this terminal.</summary>
    Public Function GetUpdateFile(ByVal szFileName As String, ByVal szFolder As String) As GetFileResult
        Return RestRequest(Of GetFileResult)(TerminalPath("posupdates/getfile") & FileQuery(szFileName, szFolder), False)
    End Function

    ''' <summary>Marks an update file as installed, so it is no longer offered.</summary>
    Public Function RemoveUpdateFile(ByVal szFileName As String, ByVal szFolder As String) As SendFileResult
        Return RestRequest(Of SendFileResult)(TerminalPath("posupdates/removefile") & FileQuery(szFileName, szFolder), True)
    End Function

    ''' <summary>A file of the company's StockNet data (for example the biometric consent text).</summary>
    Public Function GetFileFromStockNetData(ByVal szFileName As String) As GetFileResult
        Return RestRequest(Of GetFileResult)(TerminalPath("stocklink/datafile") & "?file=" & Uri.EscapeDataString(szFileName), False)
    End Function

    ''' <summary>The support file the service holds for this application.</summary>
    Public Function GetSupportFile() As GetFileResult
        Return RestRequest(Of GetFileResult)(TerminalPath("support/file") & "?apptype=" & CInt(SoapApis.FileImport.eApplicationType.SalesPOS), False)
    End Function

    ''' <summary>
    ''' An image of this location; szChecksum is the hash of the copy held, so the service can
    ''' answer FileHashMatch instead of sending it, and bGetFile False asks for the check alone.
    ''' </summary>
    Public Function GetImageFile(ByVal szFileName As String, ByVal szFolder As String, ByVal szChecksum As String, ByVal bGetFile As Boolean) As GetFileResult
        Return RestRequest(Of GetFileResult)(TerminalPath("images/getfile") & FileQuery(szFileName, szFolder) & "&hash=" & Uri.EscapeDataString(szChecksum) & "&getfile=" & bGetFile, False)
    End Function

    ''' <summary>The file of an image update CheckForImageUpdates listed.</summary>
    Public Function GetImageUpdateFile(ByVal objRec As ImageUpdateFileRec) As GetFileResult
        Return RestRequest(Of GetFileResult)(TerminalPath("images/getupdatefile") & "?file=" & Uri.EscapeDataString(objRec.FileName) & "&imagetype=" & CInt(objRec.Imagetype), False)
    End Function

    ''' <summary>Tells the service an image update has been applied here.</summary>
    Public Sub GetImageUpdateFileComplete(ByVal objRec As ImageUpdateFileRec)
        RestRequest(Of Result)(TerminalPath("images/updatecomplete") & "?file=" & Uri.EscapeDataString(objRec.FileName) & "&imagetype=" & CInt(objRec.Imagetype), True)
    End Sub

    ''' <summary>Sends one block of a program file exported to StockNet.</summary>
    Public Function ImportPosLinkFile(ByVal arrBuffer() As Byte, ByVal lDataLength As Long, ByVal bIsContinueFile As Boolean, ByVal lOffset As Long, ByVal szOffsetField As String) As ImportFileResult
        Dim objData As New Dictionary(Of String, Object) From {
            {"data", arrBuffer}, {"length", lDataLength}, {"isContinue", bIsContinueFile}, {"offset", lOffset}, {"offsetField", szOffsetField}}
        Dim objResult As ImportFileResult = RestRequest(Of ImportFileResult)(TerminalPath("stocklink/importfile"), True, objData)
        If objResult Is Nothing Then objResult = New ImportFileResult With {.ErrorMessage = LastException, .ErrorCount = 1}
        Return objResult
    End Function

    ''' <summary>Sends an image file to the company's folder on the service.</summary>
    Public Function ImportPosLinkImageFile(ByVal arrBuffer() As Byte, ByVal lDataLength As Long, ByVal szFolder As String, ByVal szFileName As String) As SendFileResult
        Dim objData As New Dictionary(Of String, Object) From {{"data", arrBuffer}, {"length", lDataLength}, {"folder", szFolder}, {"fileName", szFileName}}
        Return RestRequest(Of SendFileResult)(TerminalPath("stocklink/importimage"), True, objData)
    End Function

    ''' <summary>Sends a clerk message file written on this terminal to the service.</summary>
    Public Function RecieveClerkMessageFile(ByVal szSerialNumber As String, ByVal szTransactionNumber As String, ByVal szFileExtension As String, ByVal arrData() As Byte) As SendFileResult
        Dim objData As New Dictionary(Of String, Object) From {
            {"serialNumber", szSerialNumber}, {"transactionNumber", szTransactionNumber}, {"fileExt", szFileExtension}, {"data", arrData}, {"computerId", ComputerID}}
        Return RestRequest(Of SendFileResult)(TerminalPath("clerkmessages/receive"), True, objData)
    End Function

    ''' <summary>
    ''' Fetches the commands queued for this terminal into szRequestPath, each as "name.txt", and
    ''' returns their names.
    ''' </summary>
    Public Function GetPOSComands(ByVal szRequestPath As String) As ArrayList
        Dim arrNames As New ArrayList
        Dim objList As FilesResult = RestRequest(Of FilesResult)(TerminalPath("poscommands/list"), False)
        If objList IsNot Nothing AndAlso Not objList.IsError AndAlso objList.Files IsNot Nothing Then
            Try
                IO.Directory.CreateDirectory(szRequestPath)
            Catch ex As Exception
                LastException = ex.Message
                Return arrNames
            End Try
            For Each objFile As FileRec In objList.Files
                Dim objFileResult As GetFileResult = RestRequest(Of GetFileResult)(TerminalPath("poscommands/getfile") & "?file=" & Uri.EscapeDataString(objFile.FileName), False)
                If objFileResult IsNot Nothing AndAlso Not objFileResult.IsError AndAlso objFileResult.Data IsNot Nothing Then
                    Dim szName As String = IO.Path.GetFileNameWithoutExtension(objFile.FileName)
                    Try
                        IO.File.WriteAllBytes(szRequestPath & szName & ".txt", objFileResult.Data)
                        arrNames.Add(szName)
                    Catch ex As Exception
                        LastException = ex.Message
                    End Try
                End If
            Next
        End If
        Return arrNames
    End Function

    ''' <summary>Reports what this terminal did with a command.</summary>
    Public Sub UpdatePosCmdStatus(ByVal szPosCmdName As String, ByVal szPosResponse As String)
        RestRequest(Of Result)(TerminalPath("poscommands/status") & "?file=" & Uri.EscapeDataString(szPosCmdName), True, New Dictionary(Of String, Object) From {{"response", szPosResponse}})
    End Sub
#End Region

#Region "Clerk messages"
    Private m_szSessionJob As String = String.Empty

    ''' <summary>Opens a file session of a job (clerk messages) and lists the files waiting in it.</summary>
    Public Function LogonSession(ByVal iLicenceNo As Integer, ByVal eJobCode As SoapApis.FileImport.eLoginJobCodes, ByVal szJob As String) As FilesResult
        m_szSessionJob = szJob
        Return RestRequest(Of FilesResult)(TerminalPath("sessions/logon") & "?licence=" & iLicenceNo & "&job=" & CInt(eJobCode), True)
    End Function

    Public Function GetFile(ByVal szFileName As String, ByVal szJob As String) As GetFileResult
        Return RestRequest(Of GetFileResult)(TerminalPath("sessions/getfile") & "?job=" & Uri.EscapeDataString(szJob) & "&file=" & Uri.EscapeDataString(szFileName), False)
    End Function

    Public Function DeleteFile(ByVal szFileName As String, ByVal szJob As String) As SendFileResult
        Return RestRequest(Of SendFileResult)(TerminalPath("sessions/deletefile") & "?job=" & Uri.EscapeDataString(szJob) & "&file=" & Uri.EscapeDataString(szFileName), True)
    End Function

    Public Sub LogoffSession()
        RestRequest(Of Result)(TerminalPath("sessions/logoff") & "?job=" & Uri.EscapeDataString(m_szSessionJob), True)
    End Sub

    ''' <summary>The clerk message files waiting for this terminal.</summary>
    Public Function GetClerkMessages() As ClerkMessageResult
        Dim objResult As ClerkMessageResult = RestRequest(Of ClerkMessageResult)(TerminalPath("clerkmessages/list"), False)
        If objResult Is Nothing Then objResult = New ClerkMessageResult With {.IsError = True, .ErrorMessage = LastException}
        Return objResult
    End Function

    Public Function GetClerkMessageFile(ByVal szFileName As String) As GetFileResult
        Return RestRequest(Of GetFileResult)(TerminalPath("clerkmessages/getfile") & "?file=" & Uri.EscapeDataString(szFileName), False)
    End Function

    ''' <summary>Tells the service a clerk message has been received, so it is deleted there.</summary>
    Public Sub GetClerkMessageFileComplete(ByVal szFileName As String)
        RestRequest(Of Result)(TerminalPath("clerkmessages/complete") & "?file=" & Uri.EscapeDataString(szFileName), True)
    End Sub

    ''' <summary>The StockNet users a clerk message can be sent to.</summary>
    Public Function GetStockNetUsersList(ByVal szComputerID As String) As UsersResult
        Return RestRequest(Of UsersResult)(TerminalPath("stocknet/users") & "?computerid=" & Uri.EscapeDataString(szComputerID), False)
    End Function
#End Region

#Region "Templates, biometrics, SMS, orders"
    ''' <summary>The company's screen templates (szCompanyCode empty: this company's).</summary>
    Public Function GetTemplates(ByVal szCompanyCode As String, ByVal iTimeOutSeconds As Integer) As GetTemplatesResult
        If szCompanyCode.Length = 0 Then szCompanyCode = CompanyCode
        Return RestRequest(Of GetTemplatesResult)("templates/list/" & Uri.EscapeDataString(szCompanyCode), False, Nothing, iTimeOutSeconds)
    End Function

    ''' <summary>Uploads (or with bDelete removes) a screen template taken from szFile.</summary>
    Public Function AddTemplates(ByVal szCompanyCode As String, ByVal objTemplate As WebTemplate, ByVal bDelete As Boolean, ByVal szFile As String) As SendFileResult
        cLog.Log(AppPath, m_eLogId, "AddTemplates: " & szFile)
        Return RestRequest(Of SendFileResult)("templates/add/" & Uri.EscapeDataString(szCompanyCode) & "?delete=" & bDelete, True, objTemplate)
    End Function

    ''' <summary>
    ''' The clerks' fingerprint templates that differ from the ones held here (each file lists the
    ''' fingers and hashes this terminal has).
    ''' </summary>
    Public Function RequestBioTemplates(ByVal arrTemplateFiles() As SoapApis.FileImport.BioTemplateFile) As RequestBioTemplatesResult
        Return RestRequest(Of RequestBioTemplatesResult)(TerminalPath("biometrics/templates"), True, arrTemplateFiles)
    End Function

    Public Function SendSms(ByVal objRequest As SmsMessageRequest) As SmsResult
        Return OrError(RestRequest(Of SmsResult)("sms/send", True, objRequest))
    End Function

    Public Function GetSmsStatus(ByVal objRequest As SmsStatusRequest) As SmsResult
        Return OrError(RestRequest(Of SmsResult)("sms/status", True, objRequest))
    End Function

    ''' <summary>Refunds an order taken through an integrator's API.</summary>
    Public Function DoAPIOrderRefund(ByVal dValue As Double, ByVal szBasketData As String, ByVal szIntegratorId As String) As DoAPIOrderRefundResult
        Dim objData As New Dictionary(Of String, Object) From {{"value", dValue}, {"basket", szBasketData}, {"integratorId", szIntegratorId}}
        Return OrError(RestRequest(Of DoAPIOrderRefundResult)(TerminalPath("orders/refund"), True, objData))
    End Function

    ''' <summary>The GuestLine address and key of a GuestPay environment.</summary>
    Public Function GetGuestLineInfo(ByVal szEnvironment As String) As GuestLineInfoResult
        Return OrError(RestRequest(Of GuestLineInfoResult)(TerminalPath("guestline/info") & "?environment=" & Uri.EscapeDataString(szEnvironment), False))
    End Function
#End Region

End Class
