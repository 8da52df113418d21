' Each operation of the file-import SOAP service is a blocking method that packs its arguments, in
' parameter order, into an object array and passes it with its own name to the inherited Invoke,
' then narrows the first element of the returned array to its declared type. Invoke reads the
' method's SoapDocumentMethod attribute to choose the SOAPAction header and element names. The
' class keeps no state beyond the inherited Url, Timeout and credentials, so calls need no set
' order here. Service faults and failed connections reach the caller as exceptions from Invoke.
' The two enums travel by member name.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.FileImport

Namespace EposFileImportService

    ''' <summary>
    ''' SOAP client of the file-import web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FileImportServiceSoap", [Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class FileImportService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Adds nothing to the base constructor, so Url, Timeout and credentials start at the
        ''' protocol's defaults; nothing in this class names the server, so the caller sets Url
        ''' before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The first argument is the SOAPAction header value; Wrapped style makes the body one
        ''' element named after the method in RequestNamespace, with one child per parameter named
        ''' exactly as the parameter, so renaming the method or any parameter changes the XML the
        ''' service receives, and the reply is read from a ServiceTestResponse element in
        ''' ResponseNamespace.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/ServiceTest", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szWebUser As String, ByVal szWebPass As String) As cServiceTestResult
            ' Invoke looks up the call's metadata by this name string, not by the calling method,
            ' and pairs array elements with parameters by position, so the string must match the
            ' method name and the elements must stay in parameter order.
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szCompanyCode, szLocation, iTerminalNo, szWebUser, szWebPass})
            ' results(0) is the deserialized return value; CType only narrows the Object, so
            ' whatever the serializer built, Nothing included, goes straight to the caller, while
            ' a SOAP fault never gets here because Invoke throws it as a SoapException.
            Return CType(results(0), cServiceTestResult)
        End Function

        ''' <summary>
        ''' eJobCode and eAppType are enums, which the serializer writes as text names rather than
        ''' numbers, so their member names, not their numeric values, have to agree with the
        ''' service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/LogonSession", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LogonSession(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal iLicenceNo As Integer, ByVal eJobCode As eLoginJobCodes, ByVal eAppType As eApplicationType) As cLoginResult
            ' iTillNo and iLicenceNo are Integer and go out as decimal text; cLoginResult is also
            ' what LogOffSession returns, so one piece of code can read both outcomes.
            Dim results() As Object = Me.Invoke("LogonSession", New Object() {szCompanyCode, szLocation, iTillNo, iLicenceNo, eJobCode, eAppType})
            Return CType(results(0), cLoginResult)
        End Function

        ''' <summary>
        ''' szTills goes out as one string element; this method neither splits nor checks its
        ''' contents.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/UnflagRepatch", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UnflagRepatch(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal eAppType As eApplicationType, ByVal szTills As String) As cUnflagRepatch
            ' The array here ends with eAppType and then szTills, following this method's own
            ' parameter list rather than the order other calls use.
            Dim results() As Object = Me.Invoke("UnflagRepatch", New Object() {szCompanyCode, szLocation, iTerminalNo, eAppType, szTills})
            Return CType(results(0), cUnflagRepatch)
        End Function

        ''' <summary>
        ''' Sends only the token and the application type; the token goes out as the caller holds
        ''' it, with no check here that it came from LogonSession.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/LogOffSession", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LogOffSession(ByVal szToken As String, ByVal eAppType As eApplicationType) As cLoginResult
            Dim results() As Object = Me.Invoke("LogOffSession", New Object() {szToken, eAppType})
            Return CType(results(0), cLoginResult)
        End Function

        ''' <summary>
        ''' DeleteFile, UpdatePosCmdStatus and RemoveUpdateFileV2 all return
        ''' cRemoveUpdateFileResult, so code that reads one of these results reads all three.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/DeleteFile", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeleteFile(ByVal szToken As String, ByVal szFileName As String, ByVal eAppType As eApplicationType) As cRemoveUpdateFileResult
            ' Token-based like GetFile and LogOffSession: no company, location or till arguments
            ' are sent with it.
            Dim results() As Object = Me.Invoke("DeleteFile", New Object() {szToken, szFileName, eAppType})
            Return CType(results(0), cRemoveUpdateFileResult)
        End Function

        ''' <summary>
        ''' szPosResponse is plain text in the body; the serializer escapes markup characters such
        ''' as &lt; and &amp;, so the caller passes it unencoded.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/UpdatePosCmdStatus", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdatePosCmdStatus(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal szFileName As String, ByVal szPosResponse As String, ByVal eAppType As eApplicationType) As cRemoveUpdateFileResult
            ' Identifies the till by company, location and Integer till number rather than by a
            ' token.
            Dim results() As Object = Me.Invoke("UpdatePosCmdStatus", New Object() {szCompanyCode, szLocation, iTillNo, szFileName, szPosResponse, eAppType})
            Return CType(results(0), cRemoveUpdateFileResult)
        End Function

        ''' <summary>
        ''' Takes the same three arguments as DeleteFile but returns cGetUpdateFileResult, the type
        ''' GetUpdateFileV2 and GetPosLinkImageFile also return.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetFile", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFile(ByVal szToken As String, ByVal szFileName As String, ByVal eAppType As eApplicationType) As cGetUpdateFileResult
            Dim results() As Object = Me.Invoke("GetFile", New Object() {szToken, szFileName, eAppType})
            Return CType(results(0), cGetUpdateFileResult)
        End Function

        ''' <summary>
        ''' Takes no credentials or token; the terminal is identified by company, location, terminal
        ''' number and szComputerID.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetStockNetUserList", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStockNetUserList(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szComputerID As String) As cGetStockNetUserListResult
            Dim results() As Object = Me.Invoke("GetStockNetUserList", New Object() {szCompanyCode, szLocation, iTerminalNo, szComputerID})
            Return CType(results(0), cGetStockNetUserListResult)
        End Function

        ''' <summary>
        ''' The action, the Invoke name and the method name all read RecieveClerkMessageFile and
        ''' have to keep that exact spelling to match the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/RecieveClerkMessageFile", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecieveClerkMessageFile(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szComputerID As String, ByVal szFileName As String, ByVal szFileExt As String, ByVal arrData As Byte()) As cWebServiceCallResult
            ' arrData is written as base64 text, so the body grows by about a third: 3,000 bytes
            ' of file become 4,000 characters, and the whole file is held in memory and sent in
            ' this one request.
            Dim results() As Object = Me.Invoke("RecieveClerkMessageFile", New Object() {szCompanyCode, szLocation, iTerminalNo, szComputerID, szFileName, szFileExt, arrData})
            Return CType(results(0), cWebServiceCallResult)
        End Function

        ''' <summary>
        ''' sKey leads the argument list; lTillNo is Long here where several calls use Integer for
        ''' the till, which changes the declared schema type but not the digits sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetCredentials", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCredentials(ByVal sKey As String, ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long) As cGetCredentialsResult
            Dim results() As Object = Me.Invoke("GetCredentials", New Object() {sKey, sCompanyCode, szLocation, lTillNo})
            Return CType(results(0), cGetCredentialsResult)
        End Function

        ''' <summary>
        ''' The longest signature in the class, sixteen arguments mixing strings, Longs, Booleans
        ''' and Integers; Booleans go out as true or false, and every value lands in its slot only
        ''' through the array order below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/CheckPosLinkLicence", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckPosLinkLicence(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szDescription As String, ByVal szIPAddress As String, ByVal lLicenceNo As Long, ByVal szPCID As String, ByVal bLicenceFileValid As Boolean, ByVal szPaycodeEntered As String, ByVal szPosLinkVersion As String, ByVal lDaysToExpire As Long, ByVal bExtraCodeEntered As Boolean, ByVal iPCSerialNoGenMethod As Integer, ByVal lRemainingDays As Long, ByVal bDotNet4Compatable As Boolean, ByVal iTLSStatus As Integer) As cCheckLicenceResult
            ' Adding, removing or reordering a parameter needs the same change in this array and
            ' on the service, since values are paired with parameters by position.
            Dim results() As Object = Me.Invoke("CheckPosLinkLicence", New Object() {sCompanyCode, szLocation, lTillNo, szDescription, szIPAddress, lLicenceNo, szPCID, bLicenceFileValid, szPaycodeEntered, szPosLinkVersion, lDaysToExpire, bExtraCodeEntered, iPCSerialNoGenMethod, lRemainingDays, bDotNet4Compatable, iTLSStatus})
            Return CType(results(0), cCheckLicenceResult)
        End Function

        ''' <summary>
        ''' bCompress and bBeta are only passed on; nothing in this client compresses or
        ''' decompresses file contents, so any such handling of the returned data is left to the
        ''' caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetApplicationFile", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetApplicationFile(ByVal szPath As String, ByVal szFileName As String, ByVal eAppType As eApplicationType, ByVal bBeta As Boolean, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal bCompress As Boolean) As cGetApplicationFileResult
            Dim results() As Object = Me.Invoke("GetApplicationFile", New Object() {szPath, szFileName, eAppType, bBeta, szCompanyCode, szLocation, iTerminalNo, bCompress})
            Return CType(results(0), cGetApplicationFileResult)
        End Function

        ''' <summary>
        ''' The only call with a single argument, giving the smallest wrapped body: one GetTemplates
        ''' element holding one szCompanyCode child.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetTemplates", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTemplates(ByVal szCompanyCode As String) As cGetTemplatesResult
            Dim results() As Object = Me.Invoke("GetTemplates", New Object() {szCompanyCode})
            Return CType(results(0), cGetTemplatesResult)
        End Function

        ''' <summary>
        ''' objTemplate is written as a nested element whose children come from cWebTemplate's
        ''' serializable members.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/AddTemplate", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddTemplate(ByVal szCompanyCode As String, ByVal objTemplate As cWebTemplate, ByVal bDelete As Boolean) As Boolean
            Dim results() As Object = Me.Invoke("AddTemplate", New Object() {szCompanyCode, objTemplate, bDelete})
            ' Unboxes the reply to Boolean; if results(0) were Nothing, VB's CType would give
            ' False, indistinguishable from a returned False.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' GetSupportFile, GetFileFromStockNetData and GetFileFromServer share
        ''' cGetWebUpdateFileResult and each begin with szKey.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetSupportFile", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSupportFile(ByVal szKey As String, ByVal szCompanyCode As String, ByVal eAppType As eApplicationType) As cGetWebUpdateFileResult
            Dim results() As Object = Me.Invoke("GetSupportFile", New Object() {szKey, szCompanyCode, eAppType})
            Return CType(results(0), cGetWebUpdateFileResult)
        End Function

        ''' <summary>
        ''' Adds szFileName to GetSupportFile's arguments, placed before eAppType as the array below
        ''' shows.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetFileFromStockNetData", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFileFromStockNetData(ByVal szKey As String, ByVal szCompanyCode As String, ByVal szFileName As String, ByVal eAppType As eApplicationType) As cGetWebUpdateFileResult
            Dim results() As Object = Me.Invoke("GetFileFromStockNetData", New Object() {szKey, szCompanyCode, szFileName, eAppType})
            Return CType(results(0), cGetWebUpdateFileResult)
        End Function

        ''' <summary>
        ''' Uses szPath and bBeta like GetApplicationFile and GetFileListFromServer, but is keyed by
        ''' szKey instead of company and terminal.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetFileFromServer", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFileFromServer(ByVal szKey As String, ByVal szPath As String, ByVal szFileName As String, ByVal eAppType As eApplicationType, ByVal bBeta As Boolean) As cGetWebUpdateFileResult
            Dim results() As Object = Me.Invoke("GetFileFromServer", New Object() {szKey, szPath, szFileName, eAppType, bBeta})
            Return CType(results(0), cGetWebUpdateFileResult)
        End Function

        ''' <summary>
        ''' Same leading arguments as GetFileFromServer without szFileName, returning
        ''' cServerFilesResult.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetFileListFromServer", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFileListFromServer(ByVal szKey As String, ByVal szPath As String, ByVal eAppType As eApplicationType, ByVal bBeta As Boolean) As cServerFilesResult
            Dim results() As Object = Me.Invoke("GetFileListFromServer", New Object() {szKey, szPath, eAppType, bBeta})
            Return CType(results(0), cServerFilesResult)
        End Function

        ''' <summary>
        ''' Sends exactly the buffer given, with lDataLength, bIsContinueFile, lOffset and
        ''' szOffsetField passed through as separate elements; this class keeps no offset between
        ''' calls and does not compare lDataLength with arrBuff.Length.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/ImportPosLinkFilev2", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ImportPosLinkFilev2(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal arrBuff As Byte(), ByVal lDataLength As Long, ByVal bIsContinueFile As Boolean, ByVal lOffset As Long, ByVal szOffsetField As String, ByVal eAppType As eApplicationType, ByVal iLocationsAllowedType As Integer) As Import_Result
            ' arrBuff is serialized as base64, so a 30,000-byte buffer adds 40,000 characters to
            ' the body, and the whole buffer is sent in one request.
            Dim results() As Object = Me.Invoke("ImportPosLinkFilev2", New Object() {sCompanyCode, sLocation, lTerminalNo, arrBuff, lDataLength, bIsContinueFile, lOffset, szOffsetField, eAppType, iLocationsAllowedType})
            Return CType(results(0), Import_Result)
        End Function

        ''' <summary>
        ''' Returns the same Import_Result as ImportPosLinkFilev2, but the file is placed by
        ''' szPathFromCompanyPosLink and szFileName rather than by offset fields.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/ImportPosLinkImageFile", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ImportPosLinkImageFile(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal arrBuff As Byte(), ByVal lDataLength As Long, ByVal szPathFromCompanyPosLink As String, ByVal szFileName As String, ByVal eAppType As eApplicationType) As Import_Result
            Dim results() As Object = Me.Invoke("ImportPosLinkImageFile", New Object() {sCompanyCode, sLocation, lTerminalNo, arrBuff, lDataLength, szPathFromCompanyPosLink, szFileName, eAppType})
            Return CType(results(0), Import_Result)
        End Function

        ''' <summary>
        ''' A Sub: the wrapped reply still has to arrive and deserialize, but it carries nothing the
        ''' caller sees.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/RemoveBeatRequest", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RemoveBeatRequest(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal eAppType As eApplicationType)
            ' The array Invoke returns is discarded, so the only failure signal is an exception,
            ' such as a SoapException for a fault or a WebException for a failed connection.
            Me.Invoke("RemoveBeatRequest", New Object() {szCompanyCode, szLocation, lTillNo, eAppType})
        End Sub

        ''' <summary>
        ''' Sends file bytes, a code and its own bError and szError values; nothing is returned, so
        ''' a caller learns only of failures thrown by Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/RemoteAssistanceLoaded", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RemoteAssistanceLoaded(ByVal szKey As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal eNumAppType As eApplicationType, ByVal arrFileBytes As Byte(), ByVal szCode As String, ByVal bError As Boolean, ByVal szError As String)
            ' arrFileBytes goes out as base64 like the other byte arrays; bError and szError are
            ' sent as data and do not change how this call behaves.
            Me.Invoke("RemoteAssistanceLoaded", New Object() {szKey, szCompanyCode, szLocation, iTerminalNo, eNumAppType, arrFileBytes, szCode, bError, szError})
        End Sub

        ''' <summary>
        ''' eNumAppType comes first here, unlike most calls where the application type is last, and
        ''' the array below keeps that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/CheckSuspendedStatus", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckSuspendedStatus(ByVal eNumAppType As eApplicationType, ByVal szUserName As String, ByVal szPassword As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As cCheckSuspendedStatusResult
            Dim results() As Object = Me.Invoke("CheckSuspendedStatus", New Object() {eNumAppType, szUserName, szPassword, szCompanyCode, szLocation, iTerminalNo})
            Return CType(results(0), cCheckSuspendedStatusResult)
        End Function

        ''' <summary>
        ''' objBeatRec is serialized as a nested cEcrInfo4 element, and eWindowsUpdStatus uses the
        ''' enumWindowsUpdateStatus type declared at the end of this file.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/HeartBeatv4", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HeartBeatv4(ByVal objBeatRec As cEcrInfo4, ByVal eNumAppType As eApplicationType, ByVal szComputerID As String, ByVal szLatestFramework As String, ByVal szOSVersion As String, ByVal eWindowsUpdStatus As enumWindowsUpdateStatus, ByVal bDotNet4Compatable As Boolean, ByVal iTLS12Status As Integer) As cHeartBeatv4Result
            ' bDotNet4Compatable and iTLS12Status go out as a Boolean and an Integer, the same
            ' pairing CheckPosLinkLicence sends with iTLSStatus.
            Dim results() As Object = Me.Invoke("HeartBeatv4", New Object() {objBeatRec, eNumAppType, szComputerID, szLatestFramework, szOSVersion, eWindowsUpdStatus, bDotNet4Compatable, iTLS12Status})
            Return CType(results(0), cHeartBeatv4Result)
        End Function

        ''' <summary>
        ''' arrTemplateFiles is written as a wrapper element with one child per BioTemplateFile, in
        ''' array order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/RequestBioTemplates", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequestBioTemplates(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal arrTemplateFiles As BioTemplateFile()) As RequestBioTemplatesResult
            Dim results() As Object = Me.Invoke("RequestBioTemplates", New Object() {sCompanyCode, szLocation, iTerminalNo, szUserName, szPassword, arrTemplateFiles})
            Return CType(results(0), RequestBioTemplatesResult)
        End Function

        ''' <summary>
        ''' szExistingHash is passed as given; this client computes no hash, so what the value means
        ''' is settled between the caller and the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetImageFileV2", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetImageFileV2(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szFileName As String, ByVal szPathFromCompanyPosLink As String, ByVal eAppType As eApplicationType, ByVal bCompress As Boolean, ByVal szExistingHash As String) As cGetImageFileResult
            Dim results() As Object = Me.Invoke("GetImageFileV2", New Object() {sCompanyCode, szLocation, iTerminalNo, szFileName, szPathFromCompanyPosLink, eAppType, bCompress, szExistingHash})
            Return CType(results(0), cGetImageFileResult)
        End Function

        ''' <summary>
        ''' Unlike most calls, no company code or location is sent; the request is keyed by
        ''' lLicenceNo, szPCID and the till details.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetLicenceFilev2", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLicenceFilev2(ByVal lLicenceNo As Long, ByVal szPCID As String, ByVal iTillNo As Integer, ByVal szTillDesc As String, ByVal szIPAddress As String, ByVal szPosLinkVersion As String) As cLicenceFileResult
            Dim results() As Object = Me.Invoke("GetLicenceFilev2", New Object() {lLicenceNo, szPCID, iTillNo, szTillDesc, szIPAddress, szPosLinkVersion})
            Return CType(results(0), cLicenceFileResult)
        End Function

        ''' <summary>
        ''' Returns cCheckLicenceResult, the same type CheckPosLinkLicence returns, from a shorter
        ''' list that ends with the Integer iGenMethod.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetLicenceNumber", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLicenceNumber(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szDescription As String, ByVal szIPAddress As String, ByVal szPCID As String, ByVal szPosVersion As String, ByVal iGenMethod As Integer) As cCheckLicenceResult
            Dim results() As Object = Me.Invoke("GetLicenceNumber", New Object() {sCompanyCode, szLocation, lTillNo, szDescription, szIPAddress, szPCID, szPosVersion, iGenMethod})
            Return CType(results(0), cCheckLicenceResult)
        End Function

        ''' <summary>
        ''' Returns one cPosLinkReleaseResult, where GetPosLinkReleases returns an array of them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/LocationUpdateToVersion", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LocationUpdateToVersion(ByVal szCompanyCode As String, ByVal szLocation As String) As cPosLinkReleaseResult
            Dim results() As Object = Me.Invoke("LocationUpdateToVersion", New Object() {szCompanyCode, szLocation})
            Return CType(results(0), cPosLinkReleaseResult)
        End Function

        ''' <summary>
        ''' The array return type means the reply's result element holds a sequence of
        ''' cPosLinkReleaseResult items.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetPosLinkReleases", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPosLinkReleases(ByVal bBeta As Boolean) As cPosLinkReleaseResult()
            Dim results() As Object = Me.Invoke("GetPosLinkReleases", New Object() {bBeta})
            ' CType narrows to the array type; a result the serializer leaves as Nothing reaches
            ' the caller as Nothing, not as an empty array.
            Return CType(results(0), cPosLinkReleaseResult())
        End Function

        ''' <summary>
        ''' Returns an enum declared in this file, so the reply text is parsed into
        ''' eNumPosLinkVersionValid by member name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/PosLinkVersionValidv3", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkVersionValidv3(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szCurrentVersion As String, ByVal szVersion As String, ByVal eAppType As eApplicationType, ByVal bBeta As Boolean) As eNumPosLinkVersionValid
            Dim results() As Object = Me.Invoke("PosLinkVersionValidv3", New Object() {szCompanyCode, szLocation, iTerminalNo, szCurrentVersion, szVersion, eAppType, bBeta})
            ' szCurrentVersion goes out before szVersion; the service chooses between eValid and
            ' eInvalid, and this method only unboxes the answer.
            Return CType(results(0), eNumPosLinkVersionValid)
        End Function

        ''' <summary>
        ''' Same six parameters, in the same order, as RemoveUpdateFileV2; only the action and the
        ''' result type differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetUpdateFileV2", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateFileV2(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szUpdateFile As String, ByVal szFolder As String, ByVal eAppType As eApplicationType) As cGetUpdateFileResult
            Dim results() As Object = Me.Invoke("GetUpdateFileV2", New Object() {sCompanyCode, szLocation, lTillNo, szUpdateFile, szFolder, eAppType})
            Return CType(results(0), cGetUpdateFileResult)
        End Function

        ''' <summary>
        ''' Shares its seven parameters with GetPosLinkImageFile; objFileInfo is serialized as a
        ''' nested cImageFileList element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/SetPosLinkImageFileUpdated", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetPosLinkImageFileUpdated(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTerminalNo As Long, ByVal szUserName As String, ByVal szPassword As String, ByVal objFileInfo As cImageFileList, ByVal eAppType As eApplicationType) As Boolean
            Dim results() As Object = Me.Invoke("SetPosLinkImageFileUpdated", New Object() {sCompanyCode, szLocation, lTerminalNo, szUserName, szPassword, objFileInfo, eAppType})
            ' As with AddTemplate, CType of Nothing to Boolean would give False, so a missing
            ' answer and a returned False look the same.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Returns cGetUpdateFileResult for the same arguments SetPosLinkImageFileUpdated sends.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetPosLinkImageFile", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPosLinkImageFile(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTerminalNo As Long, ByVal szUserName As String, ByVal szPassword As String, ByVal objFileInfo As cImageFileList, ByVal eAppType As eApplicationType) As cGetUpdateFileResult
            Dim results() As Object = Me.Invoke("GetPosLinkImageFile", New Object() {sCompanyCode, szLocation, lTerminalNo, szUserName, szPassword, objFileInfo, eAppType})
            Return CType(results(0), cGetUpdateFileResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/RemoveUpdateFileV2", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveUpdateFileV2(ByVal sCompanyCode As String, ByVal szLocation As String, ByVal lTillNo As Long, ByVal szUpdateFile As String, ByVal szFolder As String, ByVal eAppType As eApplicationType) As cRemoveUpdateFileResult
            Dim results() As Object = Me.Invoke("RemoveUpdateFileV2", New Object() {sCompanyCode, szLocation, lTillNo, szUpdateFile, szFolder, eAppType})
            Return CType(results(0), cRemoveUpdateFileResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetCategory", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCategory(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lCategory As Long) As CategoryReturnStruct
            Dim results() As Object = Me.Invoke("GetCategory", New Object() {sCompanyCode, sLocation, lCategory})
            Return CType(results(0), CategoryReturnStruct)
        End Function

        ''' <summary>
        ''' lAfterID, lGetCount, bInUseOnly, lCategory and lLevelNum are passed through unchanged;
        ''' this method applies no limits or defaults to them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetStockItems", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStockItems(ByVal sCompanyCode As String, ByVal sLocation As String, ByVal lAfterID As Long, ByVal lGetCount As Long, ByVal bInUseOnly As Boolean, ByVal lCategory As Long, ByVal lLevelNum As Long) As ProductReturnStruct
            Dim results() As Object = Me.Invoke("GetStockItems", New Object() {sCompanyCode, sLocation, lAfterID, lGetCount, bInUseOnly, lCategory, lLevelNum})
            Return CType(results(0), ProductReturnStruct)
        End Function

        ''' <summary>
        ''' szTable, szWhere and iRecordLimit are sent as the text and numbers given; this method
        ''' builds no query and checks none of them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/GetProgram", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProgram(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal szTable As String, ByVal szWhere As String, ByVal iRecordLimit As Integer, ByVal iLastID As Long, ByVal eAppType As eApplicationType, ByVal szEncoding As String) As GetProgramResult
            ' iLastID is declared Long and goes out as a long value; szEncoding is sent as a
            ' string and nothing here decodes with it.
            Dim results() As Object = Me.Invoke("GetProgram", New Object() {szCompanyCode, szLocation, iTerminalNo, szUserName, szPassword, szTable, szWhere, iRecordLimit, iLastID, eAppType, szEncoding})
            Return CType(results(0), GetProgramResult)
        End Function

        ''' <summary>
        ''' The argument order puts szUserName and szPassword between sCompanyCode and sLocation,
        ''' unlike the image calls above, and the array follows that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/CheckForImageUpdates", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckForImageUpdates(ByVal sCompanyCode As String, ByVal szUserName As String, ByVal szPassword As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal eAppType As eApplicationType) As CheckForImagesUpdatesResult
            Dim results() As Object = Me.Invoke("CheckForImageUpdates", New Object() {sCompanyCode, szUserName, szPassword, sLocation, lTerminalNo, eAppType})
            Return CType(results(0), CheckForImagesUpdatesResult)
        End Function

        ''' <summary>
        ''' Carries an HTTP request as data (method, URL, headers, body, content type and accept);
        ''' this client itself makes only the SOAP call to the file-import service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/ProxyRequest", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProxyRequest(ByVal szCompanyCode As String, ByVal szMethod As String, ByVal szURL As String, ByVal arrHeaders As HeaderInfo(), ByVal szDataToPost As String, ByVal szContextType As String, ByVal szAccept As String) As ProxyRequestResult
            ' arrHeaders is written as one child element per HeaderInfo, in array order.
            Dim results() As Object = Me.Invoke("ProxyRequest", New Object() {szCompanyCode, szMethod, szURL, arrHeaders, szDataToPost, szContextType, szAccept})
            Return CType(results(0), ProxyRequestResult)
        End Function

        ''' <summary>
        ''' Same parameter list and order as CheckForImageUpdates; only the action, request element
        ''' and result type differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jalnodex.co.uk/FileImportService/CheckForUpdates", RequestNamespace:="http://www.jalnodex.co.uk/FileImportService", ResponseNamespace:="http://www.jalnodex.co.uk/FileImportService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckForUpdates(ByVal sCompanyCode As String, ByVal szUserName As String, ByVal szPassword As String, ByVal sLocation As String, ByVal lTerminalNo As Long, ByVal eAppType As eApplicationType) As CheckForUpdatesResult
            Dim results() As Object = Me.Invoke("CheckForUpdates", New Object() {sCompanyCode, szUserName, szPassword, sLocation, lTerminalNo, eAppType})
            Return CType(results(0), CheckForUpdatesResult)
        End Function

    End Class

    ''' <summary>
    ''' Written by the serializer as member-name text in the service namespace, so eValid travels as
    ''' "eValid"; renaming a member changes the value exchanged, while reordering members changes
    ''' only the numbers code sees.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Public Enum eNumPosLinkVersionValid
        ''' <summary>
        ''' First member and so 0: an unassigned eNumPosLinkVersionValid, or CType(Nothing,
        ''' eNumPosLinkVersionValid), reads as eValid.
        ''' </summary>
        eValid
        eInvalid
    End Enum

    ''' <summary>
    ''' Used by HeartBeatv4's eWindowsUpdStatus parameter and, like the enum above, sent by member
    ''' name.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Public Enum enumWindowsUpdateStatus
        ''' <summary>
        ''' eUnknown is 0, the value any unassigned variable of this type holds.
        ''' </summary>
        eUnknown
        eEnabled
        eDisabled
    End Enum

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cServiceTestResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cLoginResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cUnflagRepatch
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cRemoveUpdateFileResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cGetUpdateFileResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cGetStockNetUserListResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cWebServiceCallResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cGetCredentialsResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cCheckLicenceResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cGetApplicationFileResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cGetTemplatesResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cWebTemplate
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cGetWebUpdateFileResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cServerFilesResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class Import_Result
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cCheckSuspendedStatusResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cEcrInfo4
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cHeartBeatv4Result
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class RequestBioTemplatesResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cGetImageFileResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cLicenceFileResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cPosLinkReleaseResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cImageFileList
    End Class

End Namespace
