' Makes the remote file-import web service available to the rest of the program, with one method
' per service operation. Each method passes its arguments, unchanged and in the same order, to the
' inner m_objService proxy and returns that proxy's result untouched. The proxy is created by the
' constructor in the other half of this partial class. Its connection settings (Url, Timeout,
' keep-alive, chunking, Basic authorization header, web proxy) reach every call through its
' GetWebRequest override. None of these methods check m_objService, so calling one after Dispose
' has set it to Nothing throws NullReferenceException. Service and transport errors are not caught
' here and reach the caller as exceptions.
Option Strict On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.Security

Partial Public Class cFileImportSoapRequests
    ''' <summary>
    ''' Every call here is synchronous and blocks until the service answers or the proxy's Timeout
    ''' elapses. Calling Abort on the wrapper from another thread ends a pending call early.
    ''' </summary>
    Public Function ServiceTest(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szWebUser As String, ByVal szWebPass As String) As EposFileImportService.cServiceTestResult
        Return m_objService.ServiceTest(szCompanyCode, szLocation, iTerminalNo, szWebUser, szWebPass)
    End Function

    ''' <summary>
    ''' Identifies the caller by company, location, till and licence number rather than by a token.
    ''' The result type, cLoginResult, is the same one LogOffSession returns, so callers can read
    ''' both outcomes through one class.
    ''' </summary>
    Public Function LogonSession(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal iLicenceNo As Integer, ByVal eJobCode As SoapApis.FileImport.eLoginJobCodes, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cLoginResult
        Return m_objService.LogonSession(szCompanyCode, szLocation, iTillNo, iLicenceNo, eJobCode, eAppType)
    End Function

    ''' <summary>
    ''' szTills is one string forwarded as is. Nothing here splits or checks it, so any list format
    ''' inside it is interpreted only by the service.
    ''' </summary>
    Public Function UnflagRepatch(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal szTills As String) As EposFileImportService.cUnflagRepatch
        Return m_objService.UnflagRepatch(szCompanyCode, szLocation, iTerminalNo, eAppType, szTills)
    End Function

    ''' <summary>
    ''' LogOffSession, DeleteFile and GetFile identify the session only by szToken. The wrapper
    ''' keeps no session state, so the caller must hold the token and pass it on each of these
    ''' calls.
    ''' </summary>
    Public Function LogOffSession(ByVal szToken As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cLoginResult
        Return m_objService.LogOffSession(szToken, eAppType)
    End Function

    ''' <summary>
    ''' DeleteFile, UpdatePosCmdStatus and RemoveUpdateFileV2 share the cRemoveUpdateFileResult
    ''' type, so callers can inspect all three outcomes the same way.
    ''' </summary>
    Public Function DeleteFile(ByVal szToken As String, ByVal szFileName As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cRemoveUpdateFileResult
        Return m_objService.DeleteFile(szToken, szFileName, eAppType)
    End Function

    Public Function UpdatePosCmdStatus(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal szFileName As String, ByVal szPosResponse As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cRemoveUpdateFileResult
        Return m_objService.UpdatePosCmdStatus(szCompanyCode, szLocation, iTillNo, szFileName, szPosResponse, eAppType)
    End Function

    ''' <summary>
    ''' Returns the same cGetUpdateFileResult type as GetUpdateFileV2 and GetPosLinkImageFile. Code
    ''' that handles a downloaded file can therefore serve all three.
    ''' </summary>
    Public Function GetFile(ByVal szToken As String, ByVal szFileName As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cGetUpdateFileResult
        Return m_objService.GetFile(szToken, szFileName, eAppType)
    End Function

    Public Function GetStockNetUserList(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szComputerID As String) As EposFileImportService.cGetStockNetUserListResult
        Return m_objService.GetStockNetUserList(szCompanyCode, szLocation, iTerminalNo, szComputerID)
    End Function

    ''' <summary>
    ''' The whole arrData array travels in this single request; there is no offset or continuation
    ''' argument. The array's size, together with the wrapper's Timeout and SendChunked settings,
    ''' therefore decides whether the upload completes.
    ''' </summary>
    Public Function RecieveClerkMessageFile(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szComputerID As String, ByVal szFileName As String, ByVal szFileExt As String, ByVal arrData() As Byte) As EposFileImportService.cWebServiceCallResult
        Return m_objService.RecieveClerkMessageFile(szCompanyCode, szLocation, iTerminalNo, szComputerID, szFileName, szFileExt, arrData)
    End Function

    Public Function GetCredentials(ByVal sKey As String, ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long) As EposFileImportService.cGetCredentialsResult
        Return m_objService.GetCredentials(sKey, sCompanyCode, szLocation, lTillNo)
    End Function

    ''' <summary>
    ''' The sixteen arguments are forwarded strictly by position. Several neighbouring parameters
    ''' share a type (lDaysToExpire and lRemainingDays are both Long; bLicenceFileValid and
    ''' bExtraCodeEntered are Boolean), so swapping two of them still compiles but sends wrong
    ''' values. Keep this list in the same order as the proxy's signature.
    ''' </summary>
    Public Function CheckPosLinkLicence(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szDescription As String, ByVal szIPAddress As String, ByVal lLicenceNo As Long, ByVal szPCID As String, ByVal bLicenceFileValid As Boolean, ByVal szPaycodeEntered As String, ByVal szPosLinkVersion As String, ByVal lDaysToExpire As Long, ByVal bExtraCodeEntered As Boolean, ByVal iPCSerialNoGenMethod As Integer, ByVal lRemainingDays As Long, ByVal bDotNet4Compatable As Boolean, ByVal iTLSStatus As Integer) As EposFileImportService.cCheckLicenceResult
        Return m_objService.CheckPosLinkLicence(sCompanyCode, szLocation, lTillNo, szDescription, szIPAddress, lLicenceNo, szPCID, bLicenceFileValid, szPaycodeEntered, szPosLinkVersion, lDaysToExpire, bExtraCodeEntered, iPCSerialNoGenMethod, lRemainingDays, bDotNet4Compatable, iTLSStatus)
    End Function

    ''' <summary>
    ''' bBeta and bCompress are only forwarded. Nothing here inspects or expands the returned file,
    ''' so any decompression the bCompress flag calls for must be done by the caller.
    ''' </summary>
    Public Function GetApplicationFile(ByVal szPath As String, ByVal szFileName As String, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal bBeta As Boolean, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal bCompress As Boolean) As EposFileImportService.cGetApplicationFileResult
        Return m_objService.GetApplicationFile(szPath, szFileName, eAppType, bBeta, szCompanyCode, szLocation, iTerminalNo, bCompress)
    End Function


    Public Function GetTemplates(ByVal szCompanyCode As String) As EposFileImportService.cGetTemplatesResult
        Return m_objService.GetTemplates(szCompanyCode)
    End Function

    ''' <summary>
    ''' Returns the service's Boolean directly. The caller must treat a False result and a thrown
    ''' exception as two separate failure paths.
    ''' </summary>
    Public Function AddTemplate(ByVal szCompanyCode As String, ByVal objTemplate As EposFileImportService.cWebTemplate, ByVal bDelete As Boolean) As Boolean
        Return m_objService.AddTemplate(szCompanyCode, objTemplate, bDelete)
    End Function

    ''' <summary>
    ''' GetSupportFile, GetFileFromStockNetData, GetFileFromServer and GetFileListFromServer take
    ''' szKey first instead of a session token or user credentials. Three of them share the
    ''' cGetWebUpdateFileResult return type.
    ''' </summary>
    Public Function GetSupportFile(ByVal szKey As String, ByVal szCompanyCode As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cGetWebUpdateFileResult
        Return m_objService.GetSupportFile(szKey, szCompanyCode, eAppType)
    End Function

    Public Function GetFileFromStockNetData(ByVal szKey As String, ByVal szCompanyCode As String, ByVal szFileName As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cGetWebUpdateFileResult
        Return m_objService.GetFileFromStockNetData(szKey, szCompanyCode, szFileName, eAppType)
    End Function

    Public Function GetFileFromServer(ByVal szKey As String, ByVal szPath As String, ByVal szFileName As String, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal bBeta As Boolean) As EposFileImportService.cGetWebUpdateFileResult
        Return m_objService.GetFileFromServer(szKey, szPath, szFileName, eAppType, bBeta)
    End Function

    Public Function GetFileListFromServer(ByVal szKey As String, ByVal szPath As String, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal bBeta As Boolean) As EposFileImportService.cServerFilesResult
        Return m_objService.GetFileListFromServer(szKey, szPath, eAppType, bBeta)
    End Function

    ''' <summary>
    ''' A file may be sent in several calls. The caller controls this with bIsContinueFile and
    ''' lOffset, and must keep lDataLength consistent with arrBuff, because the wrapper checks none
    ''' of these and holds no state between parts.
    ''' </summary>
    Public Function ImportPosLinkFilev2(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal arrBuff() As Byte, ByVal lDataLength As Long, ByVal bIsContinueFile As Boolean, ByVal lOffset As Long, ByVal szOffsetField As String, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal iLocationsAllowedType As Integer) As EposFileImportService.Import_Result
        Return m_objService.ImportPosLinkFilev2(sCompanyCode, sLocation, lTerminalNo, arrBuff, lDataLength, bIsContinueFile, lOffset, szOffsetField, eAppType, iLocationsAllowedType)
    End Function

    ''' <summary>
    ''' Unlike ImportPosLinkFilev2, this takes a target path and file name and no offset or
    ''' continuation flag, so each image goes up in one request.
    ''' </summary>
    Public Function ImportPosLinkImageFile(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal arrBuff() As Byte, ByVal lDataLength As Long, ByVal szPathFromCompanyPosLink As String, ByVal szFileName As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.Import_Result
        Return m_objService.ImportPosLinkImageFile(sCompanyCode, sLocation, lTerminalNo, arrBuff, lDataLength, szPathFromCompanyPosLink, szFileName, eAppType)
    End Function

    ''' <summary>
    ''' This and RemoteAssistanceLoaded are Subs. No result comes back, so a failure shows only as
    ''' an exception from the proxy.
    ''' </summary>
    Public Sub RemoveBeatRequest(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal eAppType As SoapApis.FileImport.eApplicationType)
        m_objService.RemoveBeatRequest(szCompanyCode, szLocation, lTillNo, eAppType)
    End Sub

    Public Sub RemoteAssistanceLoaded(ByVal szKey As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal eNumAppType As SoapApis.FileImport.eApplicationType, ByVal arrFileBytes() As Byte, ByVal szCode As String, ByVal bError As Boolean, ByVal szError As String)
        m_objService.RemoteAssistanceLoaded(szKey, szCompanyCode, szLocation, iTerminalNo, eNumAppType, arrFileBytes, szCode, bError, szError)
    End Sub

    ''' <summary>
    ''' The user name and password are plain String arguments placed in the request body. Only the
    ''' Basic authorization header set through AuthHeader travels separately, in the HTTP headers.
    ''' </summary>
    Public Function CheckSuspendedStatus(ByVal eNumAppType As SoapApis.FileImport.eApplicationType, ByVal szUserName As String, ByVal szPassword As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As EposFileImportService.cCheckSuspendedStatusResult
        Return m_objService.CheckSuspendedStatus(eNumAppType, szUserName, szPassword, szCompanyCode, szLocation, iTerminalNo)
    End Function

    ''' <summary>
    ''' objBeatRec is serialized at the moment of the call, so changes made to it afterwards do not
    ''' reach the service until the next heartbeat.
    ''' </summary>
    Public Function HeartBeatv4(ByVal objBeatRec As EposFileImportService.cEcrInfo4, ByVal eNumAppType As SoapApis.FileImport.eApplicationType, ByVal szComputerID As String, ByVal szLatestFramework As String, ByVal szOSVersion As String, ByVal eWindowsUpdStatus As EposFileImportService.enumWindowsUpdateStatus, ByVal bDotNet4Compatable As Boolean, ByVal iTLS12Status As Integer) As EposFileImportService.cHeartBeatv4Result
        Return m_objService.HeartBeatv4(objBeatRec, eNumAppType, szComputerID, szLatestFramework, szOSVersion, eWindowsUpdStatus, bDotNet4Compatable, iTLS12Status)
    End Function

    Public Function RequestBioTemplates(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal arrTemplateFiles() As SoapApis.FileImport.BioTemplateFile) As EposFileImportService.RequestBioTemplatesResult
        Return m_objService.RequestBioTemplates(sCompanyCode, szLocation, iTerminalNo, szUserName, szPassword, arrTemplateFiles)
    End Function

    ''' <summary>
    ''' The wrapper computes no hash. szExistingHash must already be in whatever form the service
    ''' compares against, and the caller is responsible for producing it.
    ''' </summary>
    Public Function GetImageFileV2(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szFileName As String, ByVal szPathFromCompanyPosLink As String, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal bCompress As Boolean, ByVal szExistingHash As String) As EposFileImportService.cGetImageFileResult
        Return m_objService.GetImageFileV2(sCompanyCode, szLocation, iTerminalNo, szFileName, szPathFromCompanyPosLink, eAppType, bCompress, szExistingHash)
    End Function

    Public Function GetLicenceFilev2(ByVal lLicenceNo As Long, ByVal szPCID As String, ByVal iTillNo As Integer, ByVal szTillDesc As String, ByVal szIPAddress As String, ByVal szPosLinkVersion As String) As EposFileImportService.cLicenceFileResult
        Return m_objService.GetLicenceFilev2(lLicenceNo, szPCID, iTillNo, szTillDesc, szIPAddress, szPosLinkVersion)
    End Function

    Public Function GetLicenceNumber(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szDescription As String, ByVal szIPAddress As String, ByVal szPCID As String, ByVal szPosVersion As String, ByVal iGenMethod As Integer) As EposFileImportService.cCheckLicenceResult
        Return m_objService.GetLicenceNumber(sCompanyCode, szLocation, lTillNo, szDescription, szIPAddress, szPCID, szPosVersion, iGenMethod)
    End Function

    Public Function LocationUpdateToVersion(ByVal szCompanyCode As String, ByVal szLocation As String) As EposFileImportService.cPosLinkReleaseResult
        Return m_objService.LocationUpdateToVersion(szCompanyCode, szLocation)
    End Function

    ''' <summary>
    ''' Returns the array from the proxy as is. The caller must check it for Nothing or for no
    ''' elements before indexing.
    ''' </summary>
    Public Function GetPosLinkReleases(ByVal bBeta As Boolean) As EposFileImportService.cPosLinkReleaseResult()
        Return m_objService.GetPosLinkReleases(bBeta)
    End Function

    ''' <summary>
    ''' The eNumPosLinkVersionValid enum comes straight from the service. A value added there
    ''' appears here with no change to this code, so Select Case blocks in callers need a default
    ''' branch.
    ''' </summary>
    Public Function PosLinkVersionValidv3(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szCurrentVersion As String, ByVal szVersion As String, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal bBeta As Boolean) As EposFileImportService.eNumPosLinkVersionValid
        Return m_objService.PosLinkVersionValidv3(szCompanyCode, szLocation, iTerminalNo, szCurrentVersion, szVersion, eAppType, bBeta)
    End Function

    Public Function GetUpdateFileV2(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szUpdateFile As String, ByVal szFolder As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cGetUpdateFileResult
        Return m_objService.GetUpdateFileV2(sCompanyCode, szLocation, lTillNo, szUpdateFile, szFolder, eAppType)
    End Function

    Public Function SetPosLinkImageFileUpdated(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTerminalNo As Long, ByVal szUserName As String, ByVal szPassword As String, ByVal objFileInfo As EposFileImportService.cImageFileList, ByVal eAppType As SoapApis.FileImport.eApplicationType) As Boolean
        Return m_objService.SetPosLinkImageFileUpdated(sCompanyCode, szLocation, lTerminalNo, szUserName, szPassword, objFileInfo, eAppType)
    End Function

    Public Function GetPosLinkImageFile(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTerminalNo As Long, ByVal szUserName As String, ByVal szPassword As String, ByVal objFileInfo As EposFileImportService.cImageFileList, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cGetUpdateFileResult
        Return m_objService.GetPosLinkImageFile(sCompanyCode, szLocation, lTerminalNo, szUserName, szPassword, objFileInfo, eAppType)
    End Function

    Public Function RemoveUpdateFileV2(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szUpdateFile As String, ByVal szFolder As String, ByVal eAppType As SoapApis.FileImport.eApplicationType) As EposFileImportService.cRemoveUpdateFileResult
        Return m_objService.RemoveUpdateFileV2(sCompanyCode, szLocation, lTillNo, szUpdateFile, szFolder, eAppType)
    End Function

    Public Function GetCategory(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lCategory As Long) As SoapApis.FileImport.CategoryReturnStruct
        Return m_objService.GetCategory(sCompanyCode, sLocation, lCategory)
    End Function

    ''' <summary>
    ''' Makes exactly one request per call and holds no paging cursor. To page, call again with
    ''' lAfterID advanced and lGetCount as the page size.
    ''' </summary>
    Public Function GetStockItems(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lAfterID As Long, ByVal lGetCount As Long, ByVal bInUseOnly As Boolean, ByVal lCategory As Long, ByVal lLevelNum As Long) As SoapApis.FileImport.ProductReturnStruct
        Return m_objService.GetStockItems(sCompanyCode, sLocation, lAfterID, lGetCount, bInUseOnly, lCategory, lLevelNum)
    End Function

    ''' <summary>
    ''' szTable, szWhere and szEncoding are forwarded as plain strings without validation or
    ''' escaping here. iRecordLimit and iLastID page the result in the same way lGetCount and
    ''' lAfterID do in GetStockItems.
    ''' </summary>
    Public Function GetProgram(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal szTable As String, ByVal szWhere As String, ByVal iRecordLimit As Integer, ByVal iLastID As Long, ByVal eAppType As SoapApis.FileImport.eApplicationType, ByVal szEncoding As String) As SoapApis.FileImport.GetProgramResult
        Return m_objService.GetProgram(szCompanyCode, szLocation, iTerminalNo, szUserName, szPassword, szTable, szWhere, iRecordLimit, iLastID, eAppType, szEncoding)
    End Function

    Public Function CheckForImageUpdates(ByVal sCompanyCode As String, ByVal szUserName As String, ByVal szPassword As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal eAppType As SoapApis.FileImport.eApplicationType) As SoapApis.FileImport.CheckForImagesUpdatesResult
        Return m_objService.CheckForImageUpdates(sCompanyCode, szUserName, szPassword, sLocation, lTerminalNo, eAppType)
    End Function

    ''' <summary>
    ''' The request described by szMethod, szURL, arrHeaders and szDataToPost is not performed by
    ''' this code. Locally there is only the one SOAP call to the file-import service, made with
    ''' this wrapper's own proxy and header settings.
    ''' </summary>
    Public Function ProxyRequest(ByVal szCompanyCode As String, ByVal szMethod As String, ByVal szURL As String, ByVal arrHeaders() As SoapApis.FileImport.HeaderInfo, ByVal szDataToPost As String, ByVal szContextType As String, ByVal szAccept As String) As SoapApis.FileImport.ProxyRequestResult

        Return m_objService.ProxyRequest(szCompanyCode, szMethod, szURL, arrHeaders, szDataToPost, szContextType, szAccept)

    End Function

    ''' <summary>
    ''' Takes the same arguments in the same order as CheckForImageUpdates, so a call meant for one
    ''' can be pointed at the other by mistake without a compile error.
    ''' </summary>
    Public Function CheckForUpdates(ByVal sCompanyCode As String, ByVal szUserName As String, ByVal szPassword As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal eAppType As SoapApis.FileImport.eApplicationType) As SoapApis.FileImport.CheckForUpdatesResult
        Return m_objService.CheckForUpdates(sCompanyCode, szUserName, szPassword, sLocation, lTerminalNo, eAppType)
    End Function

End Class
