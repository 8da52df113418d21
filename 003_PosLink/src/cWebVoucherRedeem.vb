' Redeems web vouchers with one of several external voucher services and keeps a retry path for
' redemptions that could not reach the service. DoRedeem picks the service from the voucher-system
' value, sends one redemption and reports the outcome in a cDoRedeemResult. That result keeps
' communication failures apart from refusals by the service. CreateFailedVoucherFile appends a
' Chr(31)-separated record to the failed-vouchers file. ProcessFileLine later parses such a record
' and calls DoRedeem again, returning False only when the communication failure happens again.
' FlyPayQueryString builds the FlyPAY request parameters, and cLineItems with CreateLineItems take
' a snapshot of a transaction's subtotal lines.
Imports System.Xml
Imports EposDatabase
Imports EposWebComms
Imports SoapApis
Imports EposDatabase.cTransItem
Imports EposDatabase.cTransaction
Imports EposDatabase.cSalesFileWriter
Imports EposDatabase.FunctionFlags
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher

''' <summary>
''' Keeps no state between calls apart from the fields set by the transaction constructor; DoRedeem
''' and ProcessFileLine work only from their arguments and the global options.
''' </summary>
Public Class cWebVoucherRedeem
    '********************************************************************************************
    '* Name: ProcessFileLine
    '*
    '* Purpose: To process failed vouchers file line
    '*
    '* Params: szFailedFileLine - The failed file line as a string
    '*         iEcrNo - Ecr No that was processing the voucher
    '*
    '* Returns: If the action was sucessfull.
    '*
    '***********************************************************************************************
    Public Function ProcessFileLine(szCompanyCode As String, szLocation As String, szFailedFileLine As String, iEcrNo As Integer) As Boolean
        ' bRet starts False, but every path except an internet error from DoRedeem sets it True. A
        ' Nothing or empty line, or one with fewer than five fields, is therefore reported as
        ' handled without any redemption attempt.
        Dim bRet As Boolean = False
        If Not szFailedFileLine Is Nothing Then
            If szFailedFileLine.Length > 0 Then
                ' Fields are split on Chr(31), the separator CreateFailedVoucherFile writes; its
                ' trailing separator gives one extra empty element that no Case below handles.
                Dim szFields() As String = szFailedFileLine.Split(Chr(31))
                ' Five fields is the minimum accepted; with exactly five, the year, time,
                ' customer, value, card number and voucher system all keep their default values.
                If szFields.Length >= 5 Then
                    Dim szVoucherCode As String = String.Empty
                    Dim lClerkID As Long
                    Dim szClerkName As String = String.Empty
                    Dim lDay As Integer
                    Dim lMonth As Integer
                    Dim lYear As Integer
                    Dim lHour As Integer
                    Dim lMinutes As Integer
                    Dim lCustomerNo As Long
                    Dim lTillNo As Long
                    Dim dVal As Double
                    Dim lAdjustmentNo As Long
                    Dim szLoyCardNo As String = String.Empty
                    ' arrItems stays Nothing here, so a retried redemption never passes line items
                    ' to DoRedeem.
                    Dim arrItems() As cWebVoucherRedeem.cLineItems = Nothing
                    Dim eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem

                    Dim lItemCount As Integer = 0

                    For lLoop As Integer = 0 To szFields.Length - 1
                        ' A conversion failure, such as a non-numeric clerk ID, is caught for that
                        ' field alone. The variable keeps its default of zero and the remaining
                        ' fields are still read; lItemCount counts these failures.
                        Try
                            Select Case lLoop
                                Case 0
                                    szVoucherCode = szFields(lLoop)

                                Case 1
                                    lClerkID = CLng(szFields(lLoop))

                                Case 2
                                    szClerkName = szFields(lLoop)

                                Case 3
                                    lDay = CInt(szFields(lLoop))

                                Case 4
                                    lMonth = CInt(szFields(lLoop))

                                Case 5
                                    lYear = CInt(szFields(lLoop))

                                Case 6
                                    lHour = CInt(szFields(lLoop))

                                Case 7
                                    lMinutes = CInt(szFields(lLoop))

                                Case 8
                                    lCustomerNo = CLng(szFields(lLoop))

                                Case 9
                                    lTillNo = cUtilities.StringToLong(szFields(lLoop))

                                Case 10
                                    dVal = CDbl(szFields(lLoop))

                                Case 11
                                    szLoyCardNo = cUtilities.StringtoString(szFields(lLoop))

                                Case 12
                                    ' The integer is converted to the voucher-system enum; a
                                    ' record without a field 12 leaves the enum at its default
                                    ' value, which DoRedeem's Select matches like any other value.
                                    eVoucherSystem = cUtilities.StringToInt(szFields(lLoop))

                            End Select
                        Catch ex As Exception
                            lItemCount += 1
                        End Try
                    Next

                    ' The current date is the fallback business date.
                    Dim dtBusDate As Date = Date.Now

                    Try
                        ' If day, month and year do not form a valid date, the constructor throws
                        ' and the fallback above stays. For example, a five-field record leaves
                        ' the year at 0.
                        dtBusDate = New Date(lYear, lMonth, lDay)
                    Catch
                    End Try

                    ' The retry is always sent as unattended (True), with the stored value as
                    ' redemption value and the caller's ECR number as terminal number.
                    Dim cRetResult As PosLink.cWebVoucherRedeem.cDoRedeemResult = DoRedeem(szCompanyCode, szVoucherCode, szLocation, dVal, iEcrNo, lClerkID, lCustomerNo, dtBusDate, lHour, lMinutes, True, szLoyCardNo, szClerkName, arrItems, eVoucherSystem)

                    ' Only a communication failure leaves bRet False; a refusal by the voucher
                    ' service (m_bError) or an unknown voucher system still counts as processed.
                    If Not cRetResult.m_bInternetError Then
                        bRet = True
                    End If


                Else
                    bRet = True
                End If
            Else
                bRet = True
            End If
        Else
            bRet = True
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Set by the transaction constructor; the parameterless constructor leaves them at these
    ''' defaults.
    ''' </summary>
    Private m_arrItems As ArrayList = Nothing
    Private m_szLocation As String = String.Empty
    Private m_lCustomerNo As Long = 0
    Private m_dtBusDate As Date

    Public Sub New()
    End Sub

    Public Sub New(ByVal objTrans As cTransaction, szLocation As String, dtBusDate As Date, lCustomerNo As Long)
        m_szLocation = szLocation
        m_dtBusDate = dtBusDate
        m_lCustomerNo = lCustomerNo

        ' Collects only voucher lines that have not been error-corrected and are flagged
        ' RedeemVoucherAtEnd; with no transaction, m_arrItems stays Nothing.
        Dim arrItems As New ArrayList
        If Not objTrans Is Nothing Then
            For Each objItem As cTransItem In objTrans.Transaction.Items.Items
                If objItem.LineType = eLineTypes.Voucher Then
                    If Not objItem.ErrorCorrected Then
                        If objItem.RedeemVoucherAtEnd Then
                            arrItems.Add(objItem)
                        End If
                    End If
                End If
            Next

            ' ArrayList.Clone is a shallow copy: the list object is new but the cTransItem objects
            ' are the transaction's own.
            m_arrItems = arrItems.Clone
        End If

    End Sub

    ''' <summary>
    ''' szCompanyCode, szLocation and szAction have their Length read without a Nothing check, so
    ''' they must not be Nothing; szClerkDesc and szLoyCardNo may be Nothing.
    ''' </summary>
    Public Shared Function FlyPayQueryString(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, dtBusDate As Date, szVoucherCode As String, bUnattended As Boolean, lClerkID As Long, szClerkDesc As String, szLoyCardNo As String, szAction As String, dAdjustVal As Double) As String
        ' Each parameter is prefixed with "?" while szRet is still empty and with "&" after that.
        ' Because Day is always added, only CompanyCode can come before it and the result is never
        ' empty.
        Dim szRet As String = String.Empty

        If szCompanyCode.Length > 0 Then
            If szRet.Length = 0 Then
                szRet &= "?"
            Else
                szRet &= "&"
            End If
            ' The company code is appended without URL encoding, as Action is; Location,
            ' VoucherCode, ClerkName and CardNo go through UrlEncode.
            szRet &= "CompanyCode=" & szCompanyCode
        End If

        If szRet.Length = 0 Then
            szRet &= "?"
        Else
            szRet &= "&"
        End If
        ' Example: an empty company code with day 5 and month 6 gives a string starting
        ' "?Day=5&Month=6&Year=".
        szRet &= "Day=" & dtBusDate.Day

        If szRet.Length = 0 Then
            szRet &= "?"
        Else
            szRet &= "&"
        End If
        szRet &= "Month=" & dtBusDate.Month

        If szRet.Length = 0 Then
            szRet &= "?"
        Else
            szRet &= "&"
        End If
        szRet &= "Year=" & dtBusDate.Year

        If szLocation.Length > 0 Then
            If szRet.Length = 0 Then
                szRet &= "?"
            Else
                szRet &= "&"
            End If
            szRet &= "Location=" & cUtilities.UrlEncode(szLocation)
        End If

        If szRet.Length = 0 Then
            szRet &= "?"
        Else
            szRet &= "&"
        End If
        szRet &= "TerminalNo=" & iTerminalNo

        If szRet.Length = 0 Then
            szRet &= "?"
        Else
            szRet &= "&"
        End If
        szRet &= "VoucherCode=" & cUtilities.UrlEncode(szVoucherCode)

        If szRet.Length = 0 Then
            szRet &= "?"
        Else
            szRet &= "&"
        End If
        szRet &= "Unattended=" & cUtilities.BoolToNumber(bUnattended)

        ' ClerkID is sent only when positive; zero or a negative ID leaves the parameter out.
        If lClerkID > 0 Then
            If szRet.Length = 0 Then
                szRet &= "?"
            Else
                szRet &= "&"
            End If
            szRet &= "ClerkID=" & lClerkID
        End If

        If Not szClerkDesc Is Nothing Then
            If szClerkDesc.Length > 0 Then
                If szRet.Length = 0 Then
                    szRet &= "?"
                Else
                    szRet &= "&"
                End If
                szRet &= "ClerkName=" & cUtilities.UrlEncode(szClerkDesc)

            End If
        End If

        If Not szLoyCardNo Is Nothing Then
            If szLoyCardNo.Length > 0 Then
                If szRet.Length = 0 Then
                    szRet &= "?"
                Else
                    szRet &= "&"
                End If
                szRet &= "CardNo=" & cUtilities.UrlEncode(szLoyCardNo)

            End If
        End If

        ' A zero adjustment is left out entirely; 2.5 is sent as "Adjustment=2.50" through
        ' FormatVal.
        If dAdjustVal <> 0.0 Then
            If szRet.Length = 0 Then
                szRet &= "?"
            Else
                szRet &= "&"
            End If
            szRet &= "Adjustment=" & FormatVal(dAdjustVal)

        End If

        ' Action comes last; DoRedeem passes "REDEEM".
        If szAction.Length > 0 Then
            If szRet.Length = 0 Then
                szRet &= "?"
            Else
                szRet &= "&"
            End If
            szRet &= "Action=" & szAction
        End If

        Return szRet
    End Function

    ''' <summary>
    ''' "#0.00" keeps at least one integer digit and exactly two decimals, so 3 becomes "3.00" and
    ''' 0.5 becomes "0.50".
    ''' </summary>
    Private Shared Function FormatVal(dValue As Double) As String
        Return Format(dValue, "#0.00")
    End Function

    ''' <summary>
    ''' Copies the listed values of one transaction line when constructed, so later edits to the
    ''' cTransItem do not show here.
    ''' </summary>
    Public Class cLineItems
        Public m_eItemType As cTransItem.eLineTypes
        Public m_lOffset As Long
        Public m_szName As String
        Public m_dTotalVal As Decimal
        Public m_iQty As Integer
        Public m_dItemPrice As Decimal
        Public m_lLineKey As Long
        Public m_lLinkedLineKey As Long

        Public Sub New(objTransLine As cTransItem)
            m_eItemType = objTransLine.LineType
            m_lOffset = objTransLine.Offset
            m_szName = objTransLine.Description
            m_dTotalVal = objTransLine.TotalValue
            m_iQty = objTransLine.Quantity
            m_dItemPrice = objTransLine.ItemPrice
            m_lLineKey = objTransLine.LineKey
            m_lLinkedLineKey = objTransLine.LinkedLineKey
        End Sub
    End Class

    Public Shared Function CreateLineItems(objTrans As cTransaction) As cLineItems()
        Dim arrItems() As cLineItems = Nothing

        Dim lItems As Integer = 0

        ' Only consolidated lines with AddToSubTotal set are kept. The result is Nothing, not an
        ' empty array, when no line qualifies.
        For Each objNewLine As cTransItem In objTrans.ConsolidatedItems(False, #12:00:00 AM#, False, False).Values
            If objNewLine.AddToSubTotal Then
                ' Before the first kept line the array is Nothing and has no Length, so index 0 is
                ' used; each later line grows the array by one through ReDim Preserve.
                If arrItems Is Nothing Then
                    lItems = 0
                Else
                    lItems = arrItems.Length
                End If
                ReDim Preserve arrItems(0 To lItems)

                arrItems(lItems) = New cLineItems(objNewLine)
            End If
        Next


        Return arrItems
    End Function

    ''' <summary>
    ''' m_bInternetError marks a failed request or missing reply, the case ProcessFileLine leaves
    ''' False. m_bError marks a refusal or unknown system, and m_szID carries the redemption
    ''' reference where one is produced.
    ''' </summary>
    Public Class cDoRedeemResult
        Public m_bError As Boolean
        Public m_bInternetError As Boolean
        Public m_szError As String = String.Empty
        Public m_szID As String = String.Empty
    End Class

    ''' <summary>
    ''' Looks up the configured interface for the chosen system, sends one redemption and maps the
    ''' reply onto cDoRedeemResult. dRedValue and lClerkID are used by PassBooks and FlyPAY,
    ''' szClerkDesc and szLoyaltyCardNo only by FlyPAY, and lCustomerNo only by PosLink.
    ''' </summary>
    Public Function DoRedeem(szCompanyCode As String, ByVal szVoucherCode As String, ByVal szLocation As String, ByVal dRedValue As Double, ByVal iTerminalNo As Integer, ByVal lClerkID As Long, lCustomerNo As Long, dtBusDate As Date, iHour As Integer, iMin As Integer, ByVal bUnattended As Boolean, ByVal szLoyaltyCardNo As String, szClerkDesc As String, arrItems() As cLineItems, eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem) As cDoRedeemResult
        Dim cRet As New cDoRedeemResult
        cRet.m_bError = False
        cRet.m_szError = String.Empty

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Comms, "In DoRedeem System  = " & eVoucherSystem & " Voucher = " & szVoucherCode)
        Dim objInterfaces As New EposDatabase.cInterfaces
        Dim dtDateOfSale As DateTime = cUtilities.MakeDate(dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, iHour, iMin, 0)
        Select Case eVoucherSystem
            Case cRedeemWebVoucher.enumVoucherSystem.Huuggg
                ' The interface record supplies the URL, timeout and credentials used to build the
                ' request object.
                Dim cInf As cInterfaces.cHugggInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.HuuuggSolutions)
                Dim cHuuggg As New cHugggRequests(gblOptions.cThisECR, gblOptions.szAppPath, cInf.URL, cInf.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, cInf.ClientID, cInf.ClientSecret, cInf.LocationID, cInf.UserName, cInf.Password, gblOptions.szVersionString)
                Dim cRedeemVoucherMsg As cHugggRequests.cUseVoucherResult = cHuuggg.UseVoucher(szVoucherCode)
                ' For Huuggg, as for Atreemo below, any error flag from UseVoucher is classed as
                ' an internet error, never as m_bError.
                If cRedeemVoucherMsg.m_bError Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Comms, "ERROR: " & cRedeemVoucherMsg.m_szError)
                    cRet.m_bInternetError = True
                    cRet.m_szError = cRedeemVoucherMsg.m_szError
                Else
                    cRet.m_szID = cRedeemVoucherMsg.m_szID
                End If
            Case cRedeemWebVoucher.enumVoucherSystem.Atreemo
                Dim cInf As cInterfaces.cAtreeMoInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.Atreemo)
                Dim cAtreemo As New cAtreemoRequests(gblOptions.cThisECR, gblOptions.szAppPath, cInf.URL, cInf.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, cInf.UserName, cInf.Password, gblOptions.szVersionString, cInf.LocationID)
                ' An Atreemo success sets no reference, so m_szID stays empty.
                Dim cRedeemVoucherMsg As cAtreemoRequests.cUseVoucherResult = cAtreemo.UseVoucher(szVoucherCode)

                If cRedeemVoucherMsg.m_bError Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Comms, "ERROR: " & cRedeemVoucherMsg.m_szError)
                    cRet.m_bInternetError = True
                    cRet.m_szError = cRedeemVoucherMsg.m_szError
                End If
            Case cRedeemWebVoucher.enumVoucherSystem.PosLink
                Dim cOutMsg As PosLinkVouchersReference.cOnUseVoucherResult
                Dim cNewPosLinkVouchersRequests As New PosLink.cPosLinkVoucherRequests(gblOptions.cThisECR, gblOptions.szAppPath, szCompanyCode, szLocation, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                cOutMsg = cNewPosLinkVouchersRequests.UseVoucherCode(szVoucherCode, dtBusDate, lCustomerNo, iHour, iMin, True, bUnattended)
                ' A Nothing reply means the call itself failed, so the request object's
                ' LastException becomes the error text; a reply with m_bError is a refusal
                ' instead.
                If cOutMsg Is Nothing Then
                    cRet.m_bInternetError = True
                    cRet.m_szError = cNewPosLinkVouchersRequests.LastException
                Else
                    If cOutMsg.m_bError Then
                        cRet.m_bError = True
                        cRet.m_szError = cOutMsg.m_szError
                    Else
                        cRet.m_szID = cOutMsg.m_szRef
                        ' Without a reference from the service, an ID is built from voucher
                        ' number, code, customer, business day, month, year, hour and minute
                        ' joined by colons. For example, voucher 12, code ABC, customer 7, day 5,
                        ' month 6 at 14:30 gives "12:ABC:7:5:6:", then the year, then ":14:30".
                        If cRet.m_szID Is Nothing Then
                            cRet.m_szID = cOutMsg.m_lVoucherNo.ToString & ":" & szVoucherCode & ":" & lCustomerNo & ":" & dtBusDate.Day & ":" & dtBusDate.Month & ":" & dtBusDate.Year & ":" & iHour & ":" & iMin
                        End If
                    End If
                End If
                ' Disposed only after LastException and the reply have been read, on both success
                ' and error paths.
                cNewPosLinkVouchersRequests.Dispose()
                cNewPosLinkVouchersRequests = Nothing
            Case cRedeemWebVoucher.enumVoucherSystem.PassBooks
                Dim cPassBookRetDetails As cInterfaces.cPassBookInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.PassBook)
                Dim objReferencePassBooks As New cPassBookVouchers(gblOptions.cThisECR, gblOptions.szAppPath, cPassBookRetDetails.URL, cPassBookRetDetails.TimeOut, gblOptions.objProxyDetails)
                Dim cVoucherResult As PassBookReference.cVoucherResult = Nothing
                cVoucherResult = objReferencePassBooks.RedeemVoucher(szVoucherCode, True, dRedValue, szLocation, iTerminalNo, lClerkID)
                ' Same split as PosLink: no reply is an internet error taken from LastException,
                ' and a reply flagged m_bError is a refusal carrying m_szErrorText.
                If cVoucherResult Is Nothing Then
                    cRet.m_bInternetError = True
                    cRet.m_szError = objReferencePassBooks.LastException
                Else
                    If cVoucherResult.m_bError Then
                        cRet.m_bError = True
                        cRet.m_szError = cVoucherResult.m_szErrorText
                    End If
                End If
                objReferencePassBooks.Dispose()
                objReferencePassBooks = Nothing
            Case cRedeemWebVoucher.enumVoucherSystem.RippleEffect
                Dim cRippleRetDetails As cInterfaces.cRippleEffectInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.RippleEffect)
                Dim cWebRequestResult As cWebRequest.cWebRequestResult
                Dim cWebRequests As New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
                cWebRequests.TimeOutSeconds = cRippleRetDetails.TimeOut
                Dim szSendXML As String = String.Empty
                Dim szPassword As String = "YOUR_API_KEY"

                szSendXML = "<?xml version=""1.0"" encoding=""UTF-8""?>"
                ' The envelope is built as text. Voucher code and location are XML-escaped with
                ' SecurityElement.Escape so characters such as & or < cannot break the markup, and
                ' the configured URL also serves as the ns1 namespace.
                szSendXML = szSendXML & "<SOAP-ENV:Envelope xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:ns1=""" & cRippleRetDetails.URL & """ xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:SOAP-ENC=""http://schemas.xmlsoap.org/soap/encoding/"" SOAP-ENV:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/""><SOAP-ENV:Body><ns1:redeemOffer><apiKey xsi:type=""xsd:string"">" & szPassword & "</apiKey><offerCode xsi:type=""xsd:string"">" & System.Security.SecurityElement.Escape(szVoucherCode) & "</offerCode><costCentre xsi:type=""xsd:string"">" & System.Security.SecurityElement.Escape(szLocation) & "</costCentre></ns1:redeemOffer></SOAP-ENV:Body></SOAP-ENV:Envelope>"

                cWebRequestResult = cWebRequests.SendSOAPAction(cRippleRetDetails.URL, szSendXML)
                ' A request error is an internet error. A reply must carry an OK redeemOffer
                ' response, as the check's must; any other text is the service's refusal.
                If cWebRequestResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    cRet.m_bInternetError = True
                    cRet.m_szError = cWebRequestResult.m_szError
                Else
                    Dim szResponse As String = cUtilities.GetXMLValue(cWebRequestResult.m_objXML, "ns1:redeemOfferResponse")
                    ' ToUpper makes the check case-insensitive, so "ok" also succeeds; any other
                    ' text is kept as the error message.
                    If szResponse.ToUpper() <> "OK" Then
                        cRet.m_bError = True
                        cRet.m_szError = szResponse
                    End If
                End If

                cWebRequests = Nothing

            Case cRedeemWebVoucher.enumVoucherSystem.FlyPAY
                Dim cFlyPayDetails As cInterfaces.cFLYPayInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.FLYPay)
                Dim cWebRequestResult As cWebRequest.cWebRequestResult
                Dim cWebRequests As New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
                Dim cHeaderInfo As New cWebRequest.cHeaderInfo
                Dim szKey As String = String.Empty

                ' The API key header is added only when a key is configured.
                If cFlyPayDetails.APIKey.Length > 0 Then
                    cHeaderInfo.AddHeader("X-Flypay-API-Key", cFlyPayDetails.APIKey)
                End If
                cWebRequests.TimeOutSeconds = cFlyPayDetails.TimeOut

                ' dRedValue is passed as the adjustment, so a zero redemption value sends no
                ' Adjustment parameter.
                Dim cQuery As String = FlyPayQueryString(szCompanyCode, szLocation, iTerminalNo, dtBusDate, szVoucherCode, bUnattended, lClerkID, szClerkDesc, szLoyaltyCardNo, "REDEEM", dRedValue)

                ' The log shows only "****" in place of the API key, and nothing when no key is
                ' set.
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Comms, "QUERY: " & cQuery & " URL: " & cFlyPayDetails.URL & " KEY: " & If(cFlyPayDetails.APIKey.Length > 0, "****", String.Empty) & " TIMEOUT: " & cFlyPayDetails.TimeOut)
                ' The query string is appended directly to the configured URL and the other three
                ' arguments are empty strings, so all redemption data travels in the query string.
                cWebRequestResult = cWebRequests.DoPostRequest(cFlyPayDetails.URL & cQuery, cHeaderInfo, String.Empty, String.Empty, String.Empty)
                If cWebRequestResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Comms, "ERROR: " & cWebRequestResult.m_szError)
                    cRet.m_bInternetError = True
                    cRet.m_szError = cWebRequestResult.m_szError
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Comms, "GOT: " & cWebRequestResult.m_szData)
                    Dim objJSONObject As New cJSONDecoderEx(cWebRequestResult.m_szData)
                    objJSONObject.Decode()

                    ' Unlike the RippleEffect check, this comparison is exact and case-sensitive;
                    ' on failure the "errormessage" value becomes the error text.
                    If Not objJSONObject.GetString("status") = "OK" Then
                        cRet.m_szError = objJSONObject.GetString("errormessage")
                        cRet.m_bError = True
                    End If

                End If

            Case Else
                ' An unrecognised voucher system is a plain error, not an internet error, so
                ' ProcessFileLine treats such a record as processed.
                cRet.m_bError = True
                cRet.m_szError = cUsrTxt.Txt("Unknown Interface")
        End Select

        ' Logs the final flags and error text for every system, including the unknown case.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Comms, "Out DoRedeem System  = " & eVoucherSystem & " InternetError = " & cRet.m_bInternetError & " Err: " & cRet.m_szError & " bErr: " & cRet.m_bError)
        Return cRet
    End Function

    ''' <summary>
    ''' Writes one failed-voucher record in the Chr(31) layout ProcessFileLine splits. The file is
    ''' chosen by the failed-vouchers type, application path, business date and this ECR's number.
    ''' </summary>
    Public Shared Sub CreateFailedVoucherFile(szVoucherCode As String, lClerkID As Long, szClerkName As String, dtBusDate As Date, lCustomerNo As Long, lAdjustmentNo As Long, dVal As Double, szLoyCardNo As String, eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem)

        Dim objFails As New cSalesFileWriter(cSalesFileWriter.eNumType.FailedVouchers, gblOptions.szAppPath, dtBusDate, gblOptions.cThisECR.EcrNo, 0, "Txt")

        If objFails.OpenFile Then
            ' Hour and minute come from the clock at write time, not from dtBusDate, and every
            ' field, including the last, is followed by Chr(31).
            objFails.WriteLine(szVoucherCode & Chr(31) & lClerkID & Chr(31) & szClerkName & Chr(31) & dtBusDate.Day & Chr(31) & dtBusDate.Month & Chr(31) & dtBusDate.Year & Chr(31) & Date.Now.Hour & Chr(31) & Date.Now.Minute & Chr(31) & lCustomerNo & Chr(31) & lAdjustmentNo & Chr(31) & dVal & Chr(31) & szLoyCardNo & Chr(31) & eVoucherSystem & Chr(31))
        End If

        ' CloseFile is called whether or not OpenFile succeeded.
        objFails.CloseFile()
    End Sub
End Class
