''' <summary>
''' Sends till data to a remote bar-stock web service and reads prices back, using HTTP GET requests
''' whose parameters are carried in the query string. SendPlus, SendCategories, SendSales and
''' GetPrices each first check that a URL and API key are configured. They then build parameter
''' lists and hand them to MakeRequest for the service page or MakeImportRequest for the import
''' page. Both of those build the address through MakeURL, log it with the token masked, and pass
''' any TLS failure to FallBackToProxy, which swaps in a result fetched through a proxy. Item and
''' category uploads are cut into blocks, each announced through onSendBlock, and a failed block
''' stops the rest. Outcomes are reported as an error flag plus text on cResult or cGetPricesResult.
''' </summary>
Public Class cDrinksExchange

    Private m_szAppPath As String = ""
    Private m_szUrl As String = ""
    Private m_iTimeOut As Integer
    Private m_szApiKey As String = ""
    Private m_szCompanyCode As String = ""
    Private m_szLocation As String = ""
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szVersionString As String = ""
    Private m_objWebRequest As EposWebComms.cWebRequest
    ''' <summary>
    ''' Every log line this class writes goes under this one log type.
    ''' </summary>
    Private m_eLogId As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.DrinksExchange
    ''' <summary>
    ''' The numeric value is sent as the Mode parameter to the service page: 1 uploads sales and 2
    ''' asks for prices.
    ''' </summary>
    Private Enum eMode
        eNone = 0
        eSendSalesMulti = 1
        eGetPrices = 2
    End Enum
    ''' <summary>
    ''' The numeric value is sent as the Mode parameter to the import page: 1 uploads categories and
    ''' 2 uploads items.
    ''' </summary>
    Public Enum eImportMode
        eNone = 0
        eImportCategories = 1
        eImportPlus = 2
    End Enum
    ''' <summary>
    ''' One name/value pair, appended to the query string as "&amp;name=value" exactly as given. For
    ''' that reason the chunk senders URL-encode their JSON before wrapping it in a cParam.
    ''' </summary>
    Public Class cParam
        Public m_szParam As String = ""
        Public m_szValue As String = ""
        Public Sub New(ByVal szParam As String, ByVal szValue As String)
            m_szParam = szParam
            m_szValue = szValue
        End Sub

    End Class
    ''' <summary>
    ''' Returns the trimmed key, or an empty string when none is set, so callers test Length rather
    ''' than Nothing. Each public send or fetch refuses to run while this is empty.
    ''' </summary>
    Private ReadOnly Property ApiKey As String
        Get
            If m_szApiKey Is Nothing Then Return String.Empty
            Return Trim(m_szApiKey)

        End Get
    End Property
    ''' <summary>
    ''' Masks the key only in the copy of the URL that is logged; the request itself still carries
    ''' the real key. For example, "...?Mode=2&amp;Token=abc&amp;Format=2" is logged as
    ''' "...?Mode=2&amp;Token=****&amp;Format=2". The token always follows Mode, so it is always
    ''' preceded by "&amp;" and the pattern matches.
    ''' </summary>
    Private Function MaskToken(ByVal szUrl As String) As String
        If Me.ApiKey.Length = 0 Then Return szUrl
        Return szUrl.Replace("&Token=" & Me.ApiKey, "&Token=****")
    End Function
    ''' <summary>
    ''' Builds "&lt;service page&gt;?Mode=n&amp;Token=key&amp;p1=v1..." and issues a GET request.
    ''' The result is returned whether or not the call succeeded, and after a proxy fallback it is
    ''' the proxy's result.
    ''' </summary>
    Private Function MakeRequest(ByVal eApiMode As eMode, ByVal arrData As List(Of cParam)) As EposWebComms.cWebRequest.cWebRequestResult

        Dim szUrl As String = Me.MakeURL("barstockposservice") & "?Mode=" & CInt(eApiMode)
        If Me.ApiKey.Length > 0 Then szUrl &= "&Token=" & ApiKey
        If Not (arrData Is Nothing) Then
            For Each thisPair As cParam In arrData
                szUrl &= "&" & thisPair.m_szParam & "=" & thisPair.m_szValue
            Next
        End If
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, MaskToken(szUrl))
        Dim objRet As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequest.DoGETRequest(szUrl, Nothing, "text/html; charset=UTF-8", "")
        ' The result is passed ByRef and may be replaced, so the check below sees the proxy's
        ' outcome rather than the original TLS failure.
        FallBackToProxy(objRet)
        If objRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ERROR: " & objRet.m_szError)

        Else
            ' Successful response bodies are logged in full.
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "OK: " & objRet.m_szData)
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Uses the same URL shape, logging and fallback as MakeRequest, but targets the import page
    ''' and takes eImportMode values.
    ''' </summary>
    Private Function MakeImportRequest(ByVal eApiMode As eImportMode, ByVal arrData As List(Of cParam)) As EposWebComms.cWebRequest.cWebRequestResult

        Dim szUrl As String = Me.MakeURL("barstockposimport") & "?Mode=" & CInt(eApiMode)
        If Me.ApiKey.Length > 0 Then szUrl &= "&Token=" & ApiKey
        If Not (arrData Is Nothing) Then
            For Each thisPair As cParam In arrData
                szUrl &= "&" & thisPair.m_szParam & "=" & thisPair.m_szValue
            Next
        End If
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, MaskToken(szUrl))
        Dim objRet As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequest.DoGETRequest(szUrl, Nothing, "text/html; charset=UTF-8", "")
        FallBackToProxy(objRet)
        If objRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ERROR: " & objRet.m_szError)

        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "OK: " & objRet.m_szData)
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' If the trimmed base already ends in "php" (in any case), it is returned as is and szPage is
    ''' ignored. Otherwise a slash and "&lt;page&gt;.php" are added. For example, base "srv/api"
    ''' gives "srv/api/barstockposimport.php", while "srv/x.php" stays unchanged. An empty base
    ''' gives an empty string, which callers report as "No URL Configured".
    ''' </summary>
    Private Function MakeURL(ByVal szPage As String) As String
        Dim szUrl As String = Trim(m_szUrl)
        If szUrl.Length > 0 Then
            If szUrl.ToLower.EndsWith("php") Then
                Return szUrl
            End If
            If Not szUrl.EndsWith("/") Then szUrl &= "/"
            szUrl &= szPage & ".php"

        End If
        Return szUrl
    End Function
    ''' <summary>
    ''' Only a result flagged as a TLS error triggers the fallback; a Nothing result or any other
    ''' error passes through untouched. The fallback re-sends the same method, URL, headers, body,
    ''' content type and accept header that were recorded on the failed result. It sends them
    ''' through cEPOSFileImportRequests.ProxyRequest using the web service credentials from the
    ''' global options, and writes the proxy's result back through the ByRef parameter.
    ''' </summary>
    Private Sub FallBackToProxy(ByRef objRes As EposWebComms.cWebRequest.cWebRequestResult)
        If objRes Is Nothing Then Exit Sub
        If objRes.m_bTLSError Then

            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Falling Back To Proxy")
            Dim objFile As New cEPOSFileImportRequests(m_szCompanyCode, m_szLocation, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, m_objThisEcr, m_szAppPath, m_szVersionString, gblOptions.objProxyDetails)
            objRes = objFile.ProxyRequest(objRes.m_szMethodUsed, objRes.m_szURLUsed, objRes.m_objHeaders, objRes.m_szDataToPostUsed, objRes.m_szContentTypeUsed, objRes.m_szAccecptUsed)
            ' The proxy helper is disposed straight after its single request.
            objFile.Dispose()
            objFile = Nothing
            If objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Falling Back OK")
            Else
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Falling Back Error " & objRes.m_szError)
            End If
        End If
    End Sub
    ''' <summary>
    ''' m_bError is the only success signal. m_szError holds either a local message such as "No URL
    ''' Configured" or the text from the transport or server.
    ''' </summary>
    Public Class cResult
        Public m_bError As Boolean
        Public m_szError As String = ""
    End Class
    ''' <summary>
    ''' m_arrPrices is filled only from a parsed reply. It can be empty with no error when the
    ''' server returns an empty body.
    ''' </summary>
    Public Class cGetPricesResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_arrPrices As New List(Of PriceRec)
    End Class
    Public Class PriceRec
        Public m_ItemNr As Long = 0
        Public m_dItemPrice As Decimal
    End Class
    Public Function GetPrices() As cGetPricesResult
        Dim ret As New cGetPricesResult
        If MakeURL("barstockposservice").Length > 0 Then

            If Me.ApiKey.Length > 0 Then


                Dim arr As New List(Of cParam)
                arr.Add(New cParam("Format", "2"))
                arr.Add(New cParam("PriceFactor", "1"))
                Dim objReq As EposWebComms.cWebRequest.cWebRequestResult = MakeRequest(eMode.eGetPrices, arr)
                If objReq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    ret.m_bError = True
                    ret.m_szError = objReq.m_szError
                Else
                    ' The reply is parsed as JSON. Each entry of the ItemNrPriceArray field's
                    ' ArrayFields is used as a path prefix, so each element's values are read as
                    ' "<entry>.ItemNr" and "<entry>.ItemPrice".
                    Dim fldResponse As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReq.m_szData)
                    Dim fld As EposDatabase.cSimpleJSONRead.cFieldRec = fldResponse.GetValue("ItemNrPriceArray")
                    If Not (fld Is Nothing) Then
                        If Not (fld.ArrayFields Is Nothing) Then
                            For Each ifld As String In fld.ArrayFields
                                Dim recP As New PriceRec
                                recP.m_ItemNr = fldResponse.GetLong(ifld & ".ItemNr")
                                ' The price is read as a Double and then converted to Decimal for
                                ' the record.
                                recP.m_dItemPrice = CDec(fldResponse.GetDouble(ifld & ".ItemPrice"))

                                ret.m_arrPrices.Add(recP)
                            Next
                        End If
                    Else
                        ' When the array is missing, line feeds are removed and any text left over
                        ' becomes the error message. An empty body yields no error and no prices.
                        objReq.m_szData = objReq.m_szData.Replace(Chr(10), "")
                        If objReq.m_szData.Length > 0 Then
                            ret.m_bError = True
                            ret.m_szError = objReq.m_szData
                        End If
                    End If


                End If
            Else
                ret.m_bError = True
                ret.m_szError = "No API Key Configured"
            End If
        Else
            ret.m_bError = True
            ret.m_szError = "No URL Configured"
        End If
        Return ret
    End Function
    ''' <summary>
    ''' A reply from the import page counts as a failure only if, once line feeds are removed, it
    ''' starts with "invalid" in any case. Any other text, or no text, leaves objRet untouched, so
    ''' an earlier error is never cleared here.
    ''' </summary>
    Private Sub HandleResponse(ByVal szData As String, ByRef objRet As cResult)
        szData = szData.Replace(Chr(10), "")
        If szData.Length > 0 Then
            If szData.ToLower.StartsWith("invalid") Then
                objRet.m_bError = True
                objRet.m_szError = szData
            End If
        End If
    End Sub
    ''' <summary>
    ''' Wraps the comma-joined objects in brackets to form a JSON array, logs it, and sends it
    ''' URL-encoded as POSItemsArray. ClearItemsDB is always 0 and Db_Nr is 1. onSendBlock is raised
    ''' before the request, and ibLockNo is advanced after it whether or not the block failed. Empty
    ''' input records "Nothing To Send" and makes no request.
    ''' </summary>
    Private Sub SendPluChunk(ByRef objRet As cResult, ByVal szJson As String, ByRef ibLockNo As Integer)
        If szJson.Length > 0 Then
            szJson = "[" & szJson & "]"
        End If
        If szJson.Length > 0 Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, szJson)
            Dim arr As New List(Of cParam)
            arr.Add(New cParam("ClearItemsDB", "0"))
            arr.Add(New cParam("Db_Nr", "1"))
            arr.Add(New cParam("POSItemsArray", EposDatabase.cUtilities.UrlEncode3(szJson)))
            RaiseEvent onSendBlock(Me, "Sending Block " & ibLockNo)
            Dim objReq As EposWebComms.cWebRequest.cWebRequestResult = MakeImportRequest(eImportMode.eImportPlus, arr)
            If objReq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                objRet.m_bError = True
                objRet.m_szError = objReq.m_szError
            Else
                Me.HandleResponse(objReq.m_szData, objRet)
            End If
            ibLockNo += 1

        Else
            objRet.m_bError = True
            objRet.m_szError = "Nothing To Send"
        End If
    End Sub
    Private Sub SendCategoriesChunk(ByRef objRet As cResult, ByVal szJson As String, ByRef ibLockNo As Integer)
        If szJson.Length > 0 Then
            szJson = "[" & szJson & "]"
        End If
        If szJson.Length > 0 Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, szJson)
            Dim arr As New List(Of cParam)
            Dim ihere As Integer = 0
            ' ClearCategoriesDB is 1 only for block 1, so the first block of a run asks the server
            ' to clear its categories and later blocks add to them. SendCategories starts its
            ' counter at 1, so each call clears once.
            If ibLockNo = 1 Then ihere = 1
            arr.Add(New cParam("ClearCategoriesDB", CStr(ihere)))

            arr.Add(New cParam("POSCategoriesArray", EposDatabase.cUtilities.UrlEncode3(szJson)))
            RaiseEvent onSendBlock(Me, "Sending Block " & ibLockNo)
            Dim objReq As EposWebComms.cWebRequest.cWebRequestResult = MakeImportRequest(eImportMode.eImportCategories, arr)
            If objReq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                objRet.m_bError = True
                objRet.m_szError = objReq.m_szError
            Else
                Me.HandleResponse(objReq.m_szData, objRet)
            End If
            ibLockNo += 1

        Else
            objRet.m_bError = True
            objRet.m_szError = "Nothing To Send"
        End If
    End Sub

    ''' <summary>
    ''' Raised once per block with the text "Sending Block n", synchronously on the caller's thread
    ''' and before that block's request.
    ''' </summary>
    Public Event onSendBlock(sender As Object, szMessage As String)
    ''' <summary>
    ''' Walks enabled PLUs in PluNo order and skips any that have no price at iPriceLevel. It builds
    ''' one JSON object per item and uploads the objects in blocks of 11, numbering the blocks from
    ''' 1.
    ''' </summary>
    Public Function SendPlus(ByVal iPriceLevel As Integer) As cResult
        Dim objRet As New cResult
        If MakeURL("barstockposimport").Length > 0 Then

            If Me.ApiKey.Length > 0 Then
                Dim szJSON As String = ""
                Dim objPlus As New EposDatabase.cPlu
                Dim objPrice As New EposDatabase.cPluPrices
                Dim iBatchItemCount As Integer = 0
                Dim ibLockNo As Integer = 1
                If objPlus.Open("Select * From Plus where PluDisabled=0 Order By PluNo", False) Then

                    Do While Not objPlus.EOF
                        ' FindCache returns Nothing when this PLU has no price at the requested
                        ' level. Such items are left out and do not count toward the block size.
                        Dim objPPrice As EposDatabase.cPluPricesRec = objPrice.FindCache(objPlus.LongValue("PluNo"), iPriceLevel, False)
                        If Not (objPPrice Is Nothing) Then
                            Dim szTmp As String = ""
                            szTmp &= "{"
                            szTmp &= EposDatabase.cUtilities.AddJSONField("itemNr", objPlus.LongValue("PluNo").ToString, False, True)
                            szTmp &= EposDatabase.cUtilities.AddJSONField("itemNrAlpha", objPlus.StringValue("PluNo"), True, True)
                            szTmp &= EposDatabase.cUtilities.AddJSONField("itemName", objPlus.StringValue("Description"), True, True)
                            szTmp &= EposDatabase.cUtilities.AddJSONField("itemPrice", objPPrice.Price(1), False, True)
                            ' The category is the SalesGroupNo, the same number that
                            ' SendCategories sends as categoryNr.
                            szTmp &= EposDatabase.cUtilities.AddJSONField("itemCategory", CStr(objPlus.LongValue("SalesGroupNo")), False, False)
                            szTmp &= "}"
                            If szJSON.Length > 0 Then szJSON &= ","
                            szJSON &= szTmp
                            iBatchItemCount += 1
                            ' The count is incremented before this test, so the 11th item makes it
                            ' 11 > 10 and a block of 11 objects is sent. The buffer and count are
                            ' then reset.
                            If iBatchItemCount > 10 Then
                                Me.SendPluChunk(objRet, szJSON, ibLockNo)
                                szJSON = ""
                                iBatchItemCount = 0
                                ' A failed block ends the walk. Later items are not sent, and the
                                ' final partial block below is skipped.
                                If objRet.m_bError Then
                                    Exit Do

                                End If
                            End If
                        End If
                        objPlus.MoveNext()
                    Loop

                End If
                ' Close runs even when Open returned False.
                objPlus.Close()
                ' Whatever is left (fewer than 11 items) goes out as the last block. With exactly
                ' 22 priced items the buffer is already empty here, so no extra request is made.
                If Not objRet.m_bError Then
                    If szJSON.Length > 0 Then
                        Me.SendPluChunk(objRet, szJSON, ibLockNo)

                    End If
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key Configured"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Works the same way as SendPlus but over every sales group in SalesGroupNo order, with no
    ''' filtering. Blocks hold 11 groups, and the first block clears the server's categories.
    ''' </summary>
    Public Function SendCategories() As cResult
        Dim objRet As New cResult
        Dim ibLockNo As Integer = 1
        If MakeURL("barstockposimport").Length > 0 Then

            If Me.ApiKey.Length > 0 Then
                Dim szJSON As String = ""
                Dim objg As New EposDatabase.cSalesGroups

                Dim iBatchItemCount As Integer = 0


                If objg.Open("Select * From SalesGroups Order By SalesGroupNo", False) Then

                    Do While Not objg.EOF
                        Dim szTmp As String = ""
                        szTmp &= "{"
                        szTmp &= EposDatabase.cUtilities.AddJSONField("categoryNr", objg.LongValue("SalesGroupNo").ToString, False, True)
                        szTmp &= EposDatabase.cUtilities.AddJSONField("categoryNrAlpha", objg.StringValue("SalesGroupNo"), True, True)
                        szTmp &= EposDatabase.cUtilities.AddJSONField("categoryName", objg.StringValue("Description"), True, False)
                        szTmp &= "}"
                        If szJSON.Length > 0 Then szJSON &= ","
                        szJSON &= szTmp
                        iBatchItemCount += 1
                        If iBatchItemCount > 10 Then
                            Me.SendCategoriesChunk(objRet, szJSON, ibLockNo)
                            szJSON = ""
                            iBatchItemCount = 0
                            If objRet.m_bError Then
                                Exit Do

                            End If
                        End If
                        objg.MoveNext()
                    Loop

                End If
                objg.Close()
                If Not objRet.m_bError Then
                    If szJSON.Length > 0 Then
                        Me.SendCategoriesChunk(objRet, szJSON, ibLockNo)

                    End If
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key Configured"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Collects quantities per PLU before SendSales. The SortedList keeps a single entry per PLU
    ''' number and yields them in ascending PLU order.
    ''' </summary>
    Public Class Sales
        Public m_arrSales As New SortedList
        Public Class SalesRec
            Public m_lPLuNo As Long
            Public m_dQty As Double
            ''' <summary>
            ''' Rounds to the nearest whole number using Math.Round's default to-even rule for
            ''' midpoints: 2.5 gives 2, 3.5 gives 4 and 2.6 gives 3. A conversion failure yields 0.
            ''' </summary>
            Public ReadOnly Property Qty As Long
                Get
                    Try
                        Return CLng(Math.Round(m_dQty, 0))
                    Catch ex As Exception
                    End Try
                    Return 0
                End Get
            End Property
        End Class
        ''' <summary>
        ''' A correction is subtracted only when the running total covers it; otherwise it is
        ''' ignored completely, so corrections never drive a total negative. For example, selling 3
        ''' and then correcting 5 leaves 3. A correction for an unseen PLU still creates an entry
        ''' with quantity 0.
        ''' </summary>
        Public Sub AddSales(ByVal lPluNo As Long, ByVal dQty As Double, ByVal bCorrected As Boolean)
            Dim objr As SalesRec
            If m_arrSales.ContainsKey(lPluNo) Then
                objr = m_arrSales(lPluNo)
            Else
                objr = New SalesRec
                objr.m_lPLuNo = lPluNo
                m_arrSales.Add(lPluNo, objr)
            End If
            If bCorrected Then
                If objr.m_dQty >= dQty Then objr.m_dQty -= dQty
            Else
                objr.m_dQty += dQty
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Sends PLU numbers and rounded quantities as two pipe-joined lists in matching order, in mode
    ''' 1, with 40 records per request. For example, PLU 5 with quantity 2 and PLU 9 with quantity 1
    ''' give "5|9" and "2|1". Only transport errors count as failure, because the reply body is not
    ''' examined. A missing or empty Sales object both give "No Sales".
    ''' </summary>
    Public Function SendSales(ByVal objSales As Sales) As cResult
        Dim objRet As New cResult
        If Not (objSales Is Nothing) Then
            If objSales.m_arrSales.Count > 0 Then
                If MakeURL("barstockposservice").Length > 0 Then
                    If Me.ApiKey.Length > 0 Then
                        Dim szArrayPLU As New Text.StringBuilder("")
                        Dim szArrayQTY As New Text.StringBuilder("")
                        Dim iCount As Integer = 0
                        For Each thisRecAsObj As Object In objSales.m_arrSales.Values
                            Dim thisRec As Sales.SalesRec = thisRecAsObj
                            If szArrayPLU.Length > 0 Then szArrayPLU.Append("|")
                            szArrayPLU.Append(thisRec.m_lPLuNo.ToString)
                            If szArrayQTY.Length > 0 Then szArrayQTY.Append("|")
                            szArrayQTY.Append(thisRec.Qty.ToString)
                            iCount += 1
                            ' The 40th record triggers a request. Once an error has been recorded,
                            ' no later batch is sent.
                            If iCount >= 40 Then
                                If Not objRet.m_bError Then
                                    Dim arr As New List(Of cParam)
                                    arr.Add(New cParam("ItemNrArray", szArrayPLU.ToString))
                                    arr.Add(New cParam("ItemQtyArray", szArrayQTY.ToString))
                                    Dim objReq As EposWebComms.cWebRequest.cWebRequestResult = MakeRequest(eMode.eSendSalesMulti, arr)
                                    If objReq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                        objRet.m_bError = True
                                        objRet.m_szError = objReq.m_szError
                                    End If
                                    szArrayQTY.Remove(0, szArrayQTY.Length)
                                    szArrayPLU.Remove(0, szArrayPLU.Length)

                                    iCount = 0
                                End If
                            End If
                        Next
                        ' Sends the remainder of fewer than 40 records, unless an earlier batch
                        ' has already failed.
                        If szArrayQTY.Length > 0 Then
                            If Not objRet.m_bError Then
                                Dim arr As New List(Of cParam)
                                arr.Add(New cParam("ItemNrArray", szArrayPLU.ToString))
                                arr.Add(New cParam("ItemQtyArray", szArrayQTY.ToString))
                                Dim objReq As EposWebComms.cWebRequest.cWebRequestResult = MakeRequest(eMode.eSendSalesMulti, arr)
                                If objReq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                    objRet.m_bError = True
                                    objRet.m_szError = objReq.m_szError
                                End If
                                szArrayQTY.Remove(0, szArrayQTY.Length)
                                szArrayPLU.Remove(0, szArrayPLU.Length)

                                iCount = 0
                            End If
                        End If
                    Else
                        objRet.m_bError = True
                        objRet.m_szError = "No API Key Configured"
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No URL Configured"
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No Sales"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Sales"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Only stores settings and creates the web request with the timeout applied; no network call
    ''' is made here. The ECR record, company code and version are used only when building the proxy
    ''' fallback.
    ''' </summary>
    Public Sub New(ByVal szAppPath As String, ByVal szUrl As String, ByVal iTimeOut As Integer, ByVal szApiKey As String, ByVal szcompanyCode As String, ByVal szLocation As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal szVersion As String)
        m_objWebRequest = New EposWebComms.cWebRequest(szAppPath, "")
        m_objWebRequest.TimeOutSeconds = iTimeOut
        m_szAppPath = szAppPath
        m_szUrl = szUrl
        m_iTimeOut = iTimeOut
        m_szApiKey = szApiKey
        m_szCompanyCode = szcompanyCode
        m_szLocation = szLocation
        m_objThisEcr = objThisEcr
        m_szVersionString = szVersion
    End Sub

End Class
