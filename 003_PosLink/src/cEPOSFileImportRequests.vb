' Fetches stock categories, products, program table data, image and software update lists from a
' back-office web service for this terminal, and also posts PLU stock figures and relays proxied
' HTTP requests. Each query method first calls SetupService and then takes one of two routes
' chosen by m_bNewAPI: a REST route that gets a token, builds a URL from the base URL plus
' company, location and terminal, and deserializes the JSON reply; or a SOAP route that calls
' m_objService and copies its structures field by field into the same result classes. Both routes
' hand back the same result types, so callers need not know which route ran. A Nothing result
' means setup, the request or the parse failed, and on the REST route LastException then holds the
' message. The constructor must run first, since it sets the credentials, the route flag, the log
' type and the HTTP connection options that every call relies on.
Imports SoapApis.SoapApis.cProxy

Imports PosLink.mainModule
Imports SoapApis
Imports SoapApis.SoapApis
Imports EposDatabase
Imports EposWebComms

Partial Public Class cEPOSFileImportRequests
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' SOAP client used by the legacy branches of the Get and Check methods and by ProxyRequest;
    ''' CloseService disposes it and sets it back to Nothing.
    ''' </summary>
    Private m_objService As cFileImportSoapRequests = Nothing
    ''' <summary>
    ''' Terminal record passed to the constructor; its EcrNo is the terminal number sent with the
    ''' GetProgram, image update and software update requests.
    ''' </summary>
    Private m_objThisEcr As cECRRec = Nothing

    ''' <summary>
    ''' Set once in the constructor from gblOptions.bUseNetCoreApi and tested by GetSubCats,
    ''' GetProducts, GetProgram, CheckForImageUpdates and CheckForUpdates; SendAdvancedPluStock
    ''' always takes the REST route and ProxyRequest always takes the SOAP route, whatever this flag
    ''' holds.
    ''' </summary>
    Private m_bNewAPI As Boolean = False
    ''' <summary>
    ''' Set to True by Dispose(Boolean), so the service is closed at most once however many times
    ''' Dispose is called.
    ''' </summary>
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Returns one category and its subcategories, or Nothing if setup fails, the request or parse
    ''' fails, or the SOAP reply is empty.
    ''' </summary>
    Public Function GetSubCats(lCategory As Long) As CategoryResult
        Dim objReturnData As CategoryResult = Nothing

        ' If setup reports failure the method returns Nothing straight away, and LastException is
        ' not set here.
        Dim objServiceSetup As cSetupServiceResult = SetupService()

        If objServiceSetup.m_bResult = True Then
            If m_bNewAPI = True Then
                ' GetToken runs before the request is built, and m_objToken is then passed to
                ' MakeGetRequest as the request's token.
                GetToken(objServiceSetup)

                ' The base URL is joined on with no separator, so it must end with a slash; for
                ' example CompanyCode "ABC" and category 5 give base +
                ' "stocklink/category/ABC?category=5".
                Dim szCatURL As String = $"stocklink/category/{CompanyCode}?category={lCategory}"
                szCatURL = objServiceSetup.m_szBaseURL & szCatURL

                Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = MakeGetRequest(szCatURL, m_objToken, objServiceSetup)

                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    Try
                        ' The JSON reply is expected to match CategoryResult directly; if it does
                        ' not, the parse error is logged, its text goes to LastException, and
                        ' Nothing is returned.
                        objReturnData = cSimpleJSONRead.DeserializeJsonObject(Of CategoryResult)(objResult.m_szData)
                    Catch ex As Exception
                        Me.HandleException(ex, 15)
                        LastException = ex.Message
                    End Try
                Else
                    ' A transport or HTTP failure leaves the result as Nothing and keeps only the
                    ' error text.
                    LastException = objResult.m_szError
                End If
            Else
                Dim objData As FileImport.CategoryReturnStruct = Nothing

                ' CheckVars must accept the company and location codes before any SOAP call is
                ' made; otherwise the method falls through and returns Nothing.
                If CheckVars(CompanyCode, LocationCode) = True Then
                    If objServiceSetup.m_bResult = True Then
                        Try
                            objData = m_objService.GetCategory(CompanyCode, LocationCode, lCategory)

                            ' This runs only when the SOAP call returned without throwing, so a
                            ' call that throws never reports the connection as restored.
                            InternetBackOnLine()

                            If objData Is Nothing = False Then
                                ' The result object is created before its fields are filled, so an
                                ' exception part way through mapping still returns this partly
                                ' filled object.
                                objReturnData = New CategoryResult()

                                With objReturnData
                                    .ErrorMessage = objData.szError
                                    .IsError = objData.bError

                                    Dim objNewCategory As New CategoryItem
                                    objNewCategory.Category = CInt(objData.lCategory)
                                    objNewCategory.Description = objData.szDescription

                                    ' The SOAP reply holds a single category, so it is wrapped as
                                    ' the only entry of the Category list to match the REST shape.
                                    .Category = New List(Of CategoryItem) From {objNewCategory}

                                    ' SubCats is created only when the reply has a subcategory
                                    ' array; with no array it is left unset rather than set to an
                                    ' empty list.
                                    If objData.arrSubCategories Is Nothing = False Then
                                        objNewCategory.SubCats = New List(Of SubCatItem)

                                        For Each objCat In objData.arrSubCategories
                                            Dim objNewSubCat As New SubCatItem

                                            objNewSubCat.Category = objCat.lCategory
                                            objNewSubCat.SubCat = objCat.lSubCatNo
                                            objNewSubCat.Description = objCat.szDescription

                                            objNewCategory.SubCats.Add(objNewSubCat)
                                        Next
                                    End If

                                End With
                            End If

                        Catch ex As Exception
                            ' The exception is logged, and the method returns whatever
                            ' objReturnData held at that moment.
                            Me.HandleException(ex, 3547)
                        End Try
                    End If
                End If
            End If
        End If

        Return objReturnData
    End Function

    ''' <summary>
    ''' Returns the stock items for one category and level, mapped into StockItemResult, or Nothing
    ''' on failure.
    ''' </summary>
    Public Function GetProducts(lAfterID As Long, lCategory As Long, lLevelNum As Long, lSubCat As Long) As StockItemResult
        Dim objReturnData As StockItemResult = Nothing

        Dim objServiceSetup As cSetupServiceResult = SetupService()

        If objServiceSetup.m_bResult = True Then
            If m_bNewAPI = True Then
                GetToken(objServiceSetup)

                ' The REST URL carries lSubCat but not lAfterID, while the SOAP call below passes
                ' lAfterID but not lSubCat, so the two routes filter on different arguments; for
                ' example location "L1", category 3, level 1 and subcat 0 give
                ' "...stockitems/ABC?location=L1&category=3&levelno=1&subcat=0".
                Dim szProductURL As String = $"stocklink/stockitems/{CompanyCode}?location={LocationCode}&category={lCategory}&levelno={lLevelNum}&subcat={lSubCat}"
                szProductURL = objServiceSetup.m_szBaseURL & szProductURL

                Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = MakeGetRequest(szProductURL, m_objToken, objServiceSetup)

                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    Try
                        objReturnData = cSimpleJSONRead.DeserializeJsonObject(Of StockItemResult)(objResult.m_szData)
                    Catch ex As Exception
                        Me.HandleException(ex, 16)
                        LastException = ex.Message
                    End Try
                Else
                    LastException = objResult.m_szError
                End If
            Else
                Dim objData As FileImport.ProductReturnStruct = Nothing

                If CheckVars(CompanyCode, LocationCode) = True Then
                    If objServiceSetup.m_bResult = True Then
                        Try
                            ' The SOAP call takes lAfterID plus the fixed arguments 200 and True
                            ' ahead of the category and level.
                            objData = m_objService.GetStockItems(CompanyCode, LocationCode, lAfterID, 200, True, lCategory, lLevelNum)

                            InternetBackOnLine()

                            If objData Is Nothing = False Then
                                objReturnData = New StockItemResult()

                                With objReturnData
                                    .IsError = objData.bError
                                    .ErrorMessage = objData.szError

                                    ' GetUpperBound(0) is -1 for an empty array, so Records is
                                    ' created only when at least one product came back; with no
                                    ' products it stays unset.
                                    If objData.arrProducts Is Nothing = False AndAlso objData.arrProducts.GetUpperBound(0) >= 0 Then
                                        .Records = New List(Of StockItemResultRec)

                                        ' Each SOAP product is copied field by field into a
                                        ' StockItemResultRec, so a field added to one side must
                                        ' also be mapped here.
                                        For Each objRec In objData.arrProducts
                                            Dim objProduct As New StockItemResultRec

                                            objProduct.Category = objRec.lCategory
                                            objProduct.Description = objRec.szDescription
                                            objProduct.ID = objRec.lID
                                            objProduct.ProductNo = objRec.lProductNo
                                            objProduct.RSize = objRec.dRSize
                                            objProduct.RUnit = objRec.szRUnit
                                            objProduct.SKCost = objRec.dSKCost
                                            objProduct.SKSize = objRec.dSKSize
                                            objProduct.SKUnit = objRec.szSKUnit
                                            objProduct.StockDescription = objRec.szStockDescription
                                            objProduct.SubCat = objRec.lSubCat

                                            .Records.Add(objProduct)
                                        Next
                                    End If

                                End With
                            End If

                        Catch ex As Exception
                            Me.HandleException(ex, 3606)
                        End Try
                    End If
                End If
            End If
        End If

        Return objReturnData
    End Function


    ''' <summary>
    ''' Fetches rows of a named table for this terminal, together with field definitions, raw data
    ''' lines and the last ID reached.
    ''' </summary>
    Public Function GetProgram(szTable As String, szWhere As String, iRecordLimit As Integer, lLastID As Long, szEncoding As String) As GetProgramResult
        Dim objReturnData As GetProgramResult = Nothing

        Dim objServiceSetup As cSetupServiceResult = SetupService()

        If objServiceSetup.m_bResult = True Then
            If m_bNewAPI = True Then
                GetToken(objServiceSetup)

                ' The parts are joined with & and no URL encoding, and & turns the SalesPOS enum
                ' into its numeric value in the apptype parameter.
                Dim szGetProgURL As String = objServiceSetup.m_szBaseURL & "stocklink/getprogram/" & CompanyCode & "/" & LocationCode & "/" & m_objThisEcr.EcrNo & "?table=" & szTable & "&where=" & szWhere & "&recordlimit=" & iRecordLimit & "&lastid=" & lLastID & "&apptype=" & FileImport.eApplicationType.SalesPOS & "&encoding=" & szEncoding

                Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = MakeGetRequest(szGetProgURL, m_objToken, objServiceSetup)

                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    Try
                        objReturnData = cSimpleJSONRead.DeserializeJsonObject(Of GetProgramResult)(objResult.m_szData)
                    Catch ex As Exception
                        Me.HandleException(ex, 17)
                        LastException = ex.Message
                    End Try
                Else
                    LastException = objResult.m_szError
                End If
            Else
                Dim objData As FileImport.GetProgramResult = Nothing

                If CheckVars(CompanyCode, LocationCode) = True Then
                    If objServiceSetup.m_bResult = True Then
                        Try
                            ' This legacy call also sends UserName and Password, which the
                            ' GetSubCats and GetProducts SOAP calls do not.
                            objData = m_objService.GetProgram(CompanyCode, LocationCode, m_objThisEcr.EcrNo, UserName, Password, szTable, szWhere, iRecordLimit, lLastID, FileImport.eApplicationType.SalesPOS, szEncoding)

                            If objData Is Nothing = False Then
                                objReturnData = New GetProgramResult()

                                With objReturnData
                                    .IsError = objData.m_bError
                                    .ErrorMessage = objData.m_szError
                                    ' LastID is copied from the reply so the caller can pass it
                                    ' back as lLastID on the next call.
                                    .LastID = objData.m_lLastID

                                    ' Fields and DataLines are each created only when the reply
                                    ' has that array, so either one can be left unset on its own.
                                    If objData.m_arrFields Is Nothing = False Then
                                        .Fields = New List(Of FieldInfo)

                                        For Each objRec In objData.m_arrFields
                                            Dim objFieldInfo As New FieldInfo

                                            objFieldInfo.Field = objRec.m_szField
                                            objFieldInfo.FieldType = objRec.m_szType
                                            .Fields.Add(objFieldInfo)
                                        Next
                                    End If

                                    If objData.m_arrDataLines Is Nothing = False Then
                                        .DataLines = New List(Of DataLine)

                                        For Each objRec In objData.m_arrDataLines
                                            Dim objLine As New DataLine

                                            ' Each data line keeps the byte array exactly as the
                                            ' service returned it; it is not decoded here.
                                            objLine.Bytes = objRec.m_arrBytes
                                            .DataLines.Add(objLine)
                                        Next
                                    End If
                                End With
                            End If

                            ' Unlike the other SOAP branches, the connection is reported as
                            ' restored only after the reply has been mapped, so a mapping
                            ' exception skips this.
                            InternetBackOnLine()

                        Catch ex As Exception
                            Me.HandleException(ex, 3606)
                        End Try
                    End If
                End If
            End If
        End If

        Return objReturnData
    End Function


    ''' <summary>
    ''' Asks which image files this terminal should update, returning file names, checksums, sizes,
    ''' image types and update types.
    ''' </summary>
    Public Function CheckForImageUpdates() As ImageResult
        Dim objReturnData As ImageResult = Nothing


        Dim objServiceSetup As cSetupServiceResult = SetupService()

        If objServiceSetup.m_bResult = True Then
            If m_bNewAPI = True Then
                GetToken(objServiceSetup)

                Dim szImageURL As String = objServiceSetup.m_szBaseURL & "images/getupdates/" & CompanyCode & "/" & LocationCode & "/" & m_objThisEcr.EcrNo & "?apptype=" & FileImport.eApplicationType.SalesPOS

                Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = MakeGetRequest(szImageURL, m_objToken, objServiceSetup)

                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    Try
                        objReturnData = cSimpleJSONRead.DeserializeJsonObject(Of ImageResult)(objResult.m_szData)
                    Catch ex As Exception
                        Me.HandleException(ex, 18)
                        LastException = ex.Message
                    End Try
                Else
                    ' Unlike the other REST branches, a failed request here returns a result with
                    ' IsError True and the error text, not Nothing, and LastException is not set.
                    objReturnData = New ImageResult()
                    objReturnData.IsError = True
                    objReturnData.ErrorMessage = objResult.m_szError
                End If
            Else
                Dim objFiles As FileImport.CheckForImagesUpdatesResult = Nothing

                If CheckVars(CompanyCode, LocationCode) = True Then
                    If objServiceSetup.m_bResult = True Then
                        Try
                            ' Only the SOAP call is inside the Try; the mapping below runs outside
                            ' it, so an exception while mapping is not caught in this method.
                            objFiles = m_objService.CheckForImageUpdates(CompanyCode, UserName, Password, LocationCode, m_objThisEcr.EcrNo, FileImport.eApplicationType.SalesPOS)

                            InternetBackOnLine()
                        Catch ex As Exception
                            Me.HandleException(ex, 3654)
                        End Try

                        If objFiles Is Nothing = False Then
                            objReturnData = New ImageResult

                            With objReturnData
                                .IsError = objFiles.m_bError
                                .ErrorMessage = objFiles.m_szError

                                ' Files is created lazily inside the loop, so an empty or missing
                                ' file array leaves Files unset instead of an empty list.
                                If objFiles.m_arrFiles Is Nothing = False Then
                                    For Each objFile In objFiles.m_arrFiles
                                        Dim objNewFile As New ImageUpdateFileRec

                                        objNewFile.CheckSum = objFile.m_szCheckSum
                                        objNewFile.FileName = objFile.m_szFileName
                                        objNewFile.Imagetype = objFile.m_eImageType
                                        objNewFile.Updatetype = objFile.m_eUpdateType
                                        objNewFile.Size = objFile.m_lFileSize

                                        If .Files Is Nothing Then
                                            .Files = New List(Of ImageUpdateFileRec)
                                        End If

                                        .Files.Add(objNewFile)
                                    Next
                                End If
                            End With
                        End If
                    End If
                End If
            End If
        End If

        Return objReturnData
    End Function


    ''' <summary>
    ''' Posts a PLU stock record as JSON and always returns a result object whose status and detail
    ''' describe the outcome.
    ''' </summary>
    Public Function SendAdvancedPluStock(objData As PluStockRec) As SendAdvancedPluStockResult
        Dim objReturnData As SendAdvancedPluStockResult = Nothing

        objReturnData = New SendAdvancedPluStockResult()

        Dim objServiceSetup As cSetupServiceResult = SetupService()

        If objServiceSetup.m_bResult = True Then
            ' This method does not test m_bNewAPI, so the REST endpoint is used even when the SOAP
            ' route is configured.
            GetToken(objServiceSetup)

            Dim szURL As String = objServiceSetup.m_szBaseURL & $"api/PluStockEOD/{CompanyCode}/{LocationCode}"

            Dim szData As String = String.Empty

            Try
                ' If serialization throws, the exception is dropped and szData stays String.Empty,
                ' and that empty body is still posted.
                szData = cSimpleJSONRead.SerializeJsonObject(objData)
            Catch ex As Exception

            End Try


            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = MakePOSTRequest(szURL, szData, m_objToken, objServiceSetup)

            If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                ' On success only the HTTP status code is stored, and detail is left as the result
                ' object's initial value.
                objReturnData.status = objResult.m_iStatusCode
            Else
                objReturnData.status = objResult.m_iStatusCode
                objReturnData.detail = objResult.m_szError
            End If
        Else
            ' A setup failure is reported as status 400 with the setup error text, even though no
            ' request was sent.
            objReturnData.status = 400
            objReturnData.detail = objServiceSetup.m_szError
        End If

        Return objReturnData
    End Function

    ''' <summary>
    ''' Sends an arbitrary HTTP request through the SOAP service and returns the outcome as a
    ''' cWebRequestResult, so callers get the same shape as a direct web request.
    ''' </summary>
    Public Function ProxyRequest(szMethod As String, szURL As String, objHeaders As cWebRequest.cHeaderInfo, szDataToPost As String, szContextType As String, szAccept As String) As cWebRequest.cWebRequestResult
        Dim objSetupService As cSetupServiceResult = SetupService()
        Dim objReturnData As New cWebRequest.cWebRequestResult

        ' CheckVars is tested before the setup result; if CheckVars passes but setup fails, the
        ' result comes back with none of its fields set here.
        If CheckVars(CompanyCode, LocationCode) = True Then
            If objSetupService.m_bResult = True Then
                Try
                    Dim arrHeaders() As FileImport.HeaderInfo = Nothing
                    Dim iHeaderCnt As Integer

                    ' AndAlso stops m_arrHeaders from being read when objHeaders is Nothing; with
                    ' no headers arrHeaders stays Nothing and Nothing is sent.
                    If objHeaders Is Nothing = False AndAlso objHeaders.m_arrHeaders.Count > 0 Then
                        For Each objHeader As cWebRequest.cHeaderInfo.cHeaderInfoRec In objHeaders.m_arrHeaders
                            If arrHeaders Is Nothing Then
                                iHeaderCnt = 0
                            Else
                                iHeaderCnt = arrHeaders.Length
                            End If

                            ' The array grows by one slot for each header, and Preserve keeps the
                            ' entries already copied; two headers give lengths 1 and then 2,
                            ' filling index 0 and then 1.
                            ReDim Preserve arrHeaders(iHeaderCnt)

                            arrHeaders(iHeaderCnt) = New FileImport.HeaderInfo
                            arrHeaders(iHeaderCnt).m_szName = objHeader.HeaderName
                            arrHeaders(iHeaderCnt).m_szVal = objHeader.HeaderValue
                        Next
                    End If

                    ' Only CompanyCode is sent with the request; LocationCode and the terminal
                    ' number are not part of this call.
                    Dim objData As FileImport.ProxyRequestResult = m_objService.ProxyRequest(CompanyCode, szMethod, szURL, arrHeaders, szDataToPost, szContextType, szAccept)

                    InternetBackOnLine()

                    If objData Is Nothing = False Then
                        objReturnData.m_arrBytes = objData.m_arrBytes
                        objReturnData.m_bConnectError = objData.m_bConnectError
                        objReturnData.m_bSSLError = objData.m_bSSLError
                        objReturnData.m_bTimeOut = objData.m_bTimeOut
                        objReturnData.m_bTLSError = objData.m_bTLSError
                        objReturnData.m_bUnsupportedContentType = objData.m_bUnsupportedContentType
                        objReturnData.m_bWebException = objData.m_bWebException
                        objReturnData.m_dSeconds = objData.m_dSeconds

                        ' The service's Boolean error flag becomes the two-value error code that
                        ' MakeGetRequest callers check against eNoError.
                        If objData.m_bError = True Then
                            objReturnData.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                        Else
                            objReturnData.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError
                        End If

                        objReturnData.m_iStatusCode = objData.m_iStatusCode
                        objReturnData.m_szData = objData.m_szData
                        objReturnData.m_szError = objData.m_szError
                    Else
                        objReturnData.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                        ' An empty reply is turned into an error result with the text "No
                        ' Response", so callers need not test for Nothing.
                        objReturnData.m_szError = "No Response"
                    End If

                Catch ex As Exception
                    Me.HandleException(ex, 8330)
                    objReturnData.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                    ' The exception text becomes the error message, so a thrown call still returns
                    ' a result marked as an error.
                    objReturnData.m_szError = ex.Message
                End Try

            End If
        Else
            objReturnData.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            ' The error text is whatever LastException holds when CheckVars rejects the codes.
            objReturnData.m_szError = LastException
        End If

        Return objReturnData
    End Function

    ''' <summary>
    ''' Asks which software update files are pending for this terminal, returning their names,
    ''' folders, sizes and update IDs together with a count.
    ''' </summary>
    Public Function CheckForUpdates() As PendingUpdatesResult
        Dim objReturnData As PendingUpdatesResult = Nothing

        Dim objServiceSetup As cSetupServiceResult = SetupService()

        If objServiceSetup.m_bResult = True Then
            If m_bNewAPI = True Then
                GetToken(objServiceSetup)

                Dim szUpdatesURL As String = objServiceSetup.m_szBaseURL & "posupdates/getupdates/" & CompanyCode & "/" & LocationCode & "/" & m_objThisEcr.EcrNo & "?apptype=" & FileImport.eApplicationType.SalesPOS

                Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = MakeGetRequest(szUpdatesURL, m_objToken, objServiceSetup)

                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    Try
                        objReturnData = cSimpleJSONRead.DeserializeJsonObject(Of PendingUpdatesResult)(objResult.m_szData)
                    Catch ex As Exception
                        Me.HandleException(ex, 19)
                        LastException = ex.Message
                    End Try
                Else
                    LastException = objResult.m_szError
                End If
            Else
                Dim objData As FileImport.CheckForUpdatesResult = Nothing

                If CheckVars(CompanyCode, LocationCode) = True Then
                    If objServiceSetup.m_bResult = True Then
                        Try
                            objData = m_objService.CheckForUpdates(CompanyCode, UserName, Password, LocationCode, m_objThisEcr.EcrNo, FileImport.eApplicationType.SalesPOS)

                            InternetBackOnLine()
                            If objData Is Nothing = False Then
                                objReturnData = New PendingUpdatesResult()

                                With objReturnData
                                    .ErrorMessage = objData.m_szError
                                    ' UpdatesFound is copied from the service as a separate value
                                    ' and is not counted from the Files list.
                                    .UpdatesFound = objData.m_lUpdatesFound
                                    .IsError = objData.m_bError

                                    If objData.m_arrFiles Is Nothing = False Then
                                        For Each objFile In objData.m_arrFiles
                                            Dim objNewFile As New UpdateFileRec

                                            ' The SOAP route gives no checksum, so CheckSum is
                                            ' always set to an empty string on this path.
                                            objNewFile.CheckSum = ""
                                            objNewFile.FileName = objFile.m_szFileName
                                            objNewFile.Folder = objFile.m_szUpdateFolder
                                            objNewFile.Size = objFile.m_lFileSize
                                            objNewFile.UpdateID = objFile.m_lUpdateID

                                            ' Files is created only when the first file is added,
                                            ' so a reply with no files leaves it unset.
                                            If .Files Is Nothing = True Then
                                                .Files = New List(Of UpdateFileRec)
                                            End If

                                            .Files.Add(objNewFile)
                                        Next
                                    End If

                                End With
                            End If
                        Catch ex As Exception
                            ' As in GetSubCats, a failure after objReturnData was created still
                            ' returns that partly filled object.
                            Me.HandleException(ex, 3704)
                        End Try
                    End If
                End If
            End If
        End If

        Return objReturnData
    End Function

    ''' <summary>
    ''' Setting the field to Nothing after Dispose makes a second call do nothing.
    ''' </summary>
    Private Sub CloseService()
        If m_objService Is Nothing = False Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The disposing argument is not tested; the service is closed on the first call only, and the
    ''' flag is set after it.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposedValue = False Then
            CloseService()
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this object, since the service
        ' has already been released.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Plain data class holding a terminal's company, location, terminal number and web login.
    ''' </summary>
    Class PosData
        Public Property Companycode As String
        Public Property Location As String
        Public Property TerminalNo As Integer
        Public Property WebUser As String
        Public Property WebPassword As String
    End Class

    ''' <summary>
    ''' Reports the outcome of a service check; the string properties start as empty strings and
    ''' NetCoreApi starts as False, so they are never Nothing unless set that way.
    ''' </summary>
    Class ServiceTestResult
        Public Property ErrorMessage As String = String.Empty
        Public Property Webservicecredentialsvalid As Boolean
        Public Property NetCoreApi As Boolean = False

        Public Property IsError As Boolean
        Public Property Servicedomain As String = String.Empty
        Public Property Version As String = String.Empty
    End Class

    ''' <summary>
    ''' Result shape for a file list: an error flag and message plus the files found.
    ''' </summary>
    Class FilesResult
        Public Property IsError As Boolean
        Public Property ErrorMessage As String
        Public Property Files As List(Of FileRec)
    End Class

    Class FileRec
        Public Property FileName As String
        Public Property CheckSum As String
        Public Property Size As Long
    End Class

    ''' <summary>
    ''' Like FilesResult, but each file also carries the clerk and user it belongs to.
    ''' </summary>
    Class ClerkMessageResult
        Public Property IsError As Boolean
        Public Property ErrorMessage As String
        Public Property Files As List(Of ClerkMsgFileRec)
    End Class

    Class ClerkMsgFileRec
        Public Property FileName As String
        Public Property CheckSum As String
        Public Property Size As Long
        Public Property ClerkID As Long
        Public Property UserID As String
    End Class

    Partial Class PluStockQty
        Public Property Id As Long
        Public Property ProductionDateTime As DateTime
        Public Property Plus As List(Of PluStockQtyItem)


        Partial Class PluStockQtyItem
            Public Property HeadId As Long
            Public Property PluNo As Long
            Public Property QuantityMade As Double
            Public Property QuantitySold As Double
        End Class

    End Class

    ''' <summary>
    ''' Saves the credentials and terminal record, then sets the route flag, the log type and the
    ''' HTTP connection options, all before any request method can run.
    ''' </summary>
    Public Sub New(szCompanyCode As String, szLocation As String, szUserName As String, szPassword As String, objThisEcr As cECRRec, szAppPath As String, szVersionString As String, objProxy As cProxy.cGetProxyResult)
        m_objThisEcr = objThisEcr

        ' Read only here, so changing the global option later has no effect on an instance that
        ' already exists.
        m_bNewAPI = gblOptions.bUseNetCoreApi

        ' Log entries go under a different log type for each route, so REST and SOAP traffic are
        ' logged apart.
        If m_bNewAPI = True Then
            m_eLogId = cLog.eLogType.NetStockLinkAPI
        Else
            m_eLogId = cLog.eLogType.FileImport
        End If

        CompanyCode = szCompanyCode
        m_szVersionString = szVersionString
        UserName = szUserName
        Password = szPassword
        LocationCode = szLocation
        AppPath = szAppPath
        m_objProxy = objProxy


        ' When proxy settings are given, their keep-alive and chunking choices override the global
        ' flags; without them the global flags decide.
        If objProxy Is Nothing = False Then
            KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableKeepAliveOnWebServices)
            SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendDataInChunksOnWebServices)
        End If

        ' ServicePointManager.Expect100Continue is process-wide, so this setting also affects
        ' every other HTTP connection the process opens afterwards; when True, a POST waits for
        ' the server's 100-Continue reply before sending its body.
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FileImportDisableExpect100Continue) = True Then
            Net.ServicePointManager.Expect100Continue = False
        Else
            Net.ServicePointManager.Expect100Continue = True
        End If
    End Sub
End Class
