Option Explicit On

Imports PosLink
Imports System.Windows.Forms
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cTransItem
Imports EposDatabase.cUtilities
Imports EposDatabase.cUsrTxt
Imports EposDatabase
Imports EposCommsHost.clsEfenroZa
Imports SoapApis.EposWebService
Imports CustomControl
Imports EposComms
Imports EposDatabase.cGlobalFlags
Imports EposDatabase.cLog
Imports EposWebComms
Imports EposDatabase.cCCTVDevice
Imports EposDatabase.cTransaction
Imports EposDatabase.cAggressorDevice
Imports EposDatabase.cReceipt
Imports EposDatabase.cClerkRec
Imports EposDatabase.cDiaryRecordRec.eFromTo
Imports EposDatabase.cDelivery.enumDeliveryRunStates
Imports EposDatabase.cTransaction.enumTransOriginatedFrom
Imports SoapApis
Imports SoapApis.EposDataImport
Imports SoapApis.Stocktake
Imports SoapApis.Tips
Imports SoapApis.Valuable
Imports SoapApis.EposVat
Imports EposDatabase.cPhoneNumber.enumPhoneNumberType
Imports EposDatabase.cTailLiftRequest.enumTailLiftState
Imports EposDatabase.cSupplier.ePurchaseType
Imports System.Security.Cryptography
Imports EposDatabase.cFileManagerServiceRecord.eFileServiceType
Imports BioMetricsV2
Imports SoapApis.BioMetrics
Imports EposDatabase.cEmarsysCustomerEmail

Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Cancels a voucher held on the data import service, identified by the line's TransactionRef
    ''' read as a number. On success it clears TransactionRef, so a later call for the same line
    ''' stops at the first check and does not send the reversal again. Failures are written into
    ''' objRetValue, which is passed ByRef so the caller sees them.
    ''' </summary>
    Private Sub ReverseVoucher(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean)

        ' An empty TransactionRef means no server voucher is recorded for this line, so the method
        ' returns and leaves objRetValue as the caller set it.
        If objTransItem.TransactionRef.Length <= 0 Then
            Return
        End If

        ' Starting at eButton1 means unattended runs, and corrections other than
        ' eCorrectWithRefunds, go ahead without a prompt.
        Dim eRes As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1

        If bUnattended = False Then
            If eCorrectMethod = cTransItem.eCorrectionType.eCorrectWithRefunds Then
                ' Only an attended correction with refunds asks the user. Any answer other than
                ' eButton1 falls to the final Else, which flags an error.
                eRes = SafeShowMsgBox("Cancel Voucher", _
                                      "Cancel This Voucher ?", _
                                      10, _
                                      cUsrTxt.Txt("OK"), _
                                      cUsrTxt.Txt("Cancel"))
            Else
                eRes = frmPopupBase.eButtonSelected.eButton1
            End If
        End If

        If eRes = frmPopupBase.eButtonSelected.eButton1 Then
            ' For example, "1042" gives 1042 and the reversal is sent. A reference that does not
            ' give a positive number skips the web call entirely: no error is set and
            ' TransactionRef is kept.
            Dim lTransactionID As Long = EposDatabase.cUtilities.StringToLong(objTransItem.TransactionRef)
            If lTransactionID > 0 Then
                ' The client is built from the cGlobalOptions codes and credentials together with
                ' this terminal's gblOptions settings. It is disposed once the result has been
                ' read.
                Dim objWebCommsModule As cEPOSDataImportRequests = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                                                               gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, _
                                                                                               gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                Dim objReturnedItems As cAddMediaVoucherResult = objWebCommsModule.ReverseVoucher(cGlobalOptions.GetOption.CompanyCode, _
                                                                                                  cGlobalOptions.GetOption.LocationCode, _
                                                                                                  gblOptions.cThisECR.EcrNo, _
                                                                                                  cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                                  cGlobalOptions.GetOption.WebServicePassword, _
                                                                                                  lTransactionID)

                ' A Nothing result means the call itself did not return, so the client's
                ' LastException text is added to the message. A result with m_bError set carries
                ' the service's own error text instead.
                If objReturnedItems IsNot Nothing Then
                    If Not objReturnedItems.m_bError Then
                        ' An emptied TransactionRef is the line's record that its voucher has been
                        ' cancelled.
                        objTransItem.TransactionRef = String.Empty
                    Else
                        objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetValue.szText = objReturnedItems.m_szError
                        objRetValue.bResetFunctionBarPage = False
                    End If
                Else
                    objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetValue.szText = cUsrTxt.Txt("Failed To Reverse Voucher") & " " & objWebCommsModule.LastException
                    objRetValue.bResetFunctionBarPage = False
                End If

                objWebCommsModule.Dispose()
                objWebCommsModule = Nothing
            End If
        Else
            ' Declining the prompt sets ResultError with no text, which tells the caller the
            ' correction did not go through.
            objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
            Return
        End If
    End Sub

    ''' <summary>
    ''' Reverses a payment taken through frmWebServiceComms.ReverseYOYOPayment. On success it lowers
    ''' ValueSentToYOYO on the sale items the payment covered, then voids every uncorrected loyalty
    ''' payment line that shares this line's LoyaltyTransID. Most of the ByRef arguments are only
    ''' handed on to objTrans.ErrorCorrect.
    ''' </summary>
    Private Sub ReverseYOYO(ByVal objThisEcr As cECRRec, _
                            ByVal objJournal As CustomJournal, _
                            ByRef objTransItem As cTransItem, _
                            ByVal eCorrectMethod As cTransItem.eCorrectionType, _
                            ByRef objRetValue As KEYRETURN_STRUCT, _
                            ByRef objTrans As cTransaction, _
                            ByRef objCurrentClerk As cClerkRec, _
                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                            ByRef objRearForm As CustomControl.frmRearScreen, _
                            ByVal bUnattended As Boolean, _
                            ByRef objRearDisplay As cRearDisplay, _
                            ByRef objCCTVDevice As cCCTVDevice, _
                            ByRef objSalesBroadcast As cSalesBroadcast)

        ' With no TransactionRef there is no payment to reverse, so the method returns and leaves
        ' objRetValue untouched.
        If objTransItem.TransactionRef.Length <= 0 Then
            Return
        End If

        Dim eRes As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1

        If bUnattended = False Then
            ' Only an attended correction with refunds is confirmed. Unlike ReverseVoucher,
            ' declining here also sets an explanatory text.
            If eCorrectMethod = cTransItem.eCorrectionType.eCorrectWithRefunds Then
                eRes = SafeShowMsgBox("Cancel Yoyo Transaction", _
                                      "Cancel This Item With Yoyo ?", _
                                      10, _
                                      cUsrTxt.Txt("OK"), _
                                      cUsrTxt.Txt("Cancel"))
            Else
                eRes = frmPopupBase.eButtonSelected.eButton1
            End If
        End If

        If eRes = frmPopupBase.eButtonSelected.eButton1 Then
            Dim objYoyo As frmWebServiceComms = New frmWebServiceComms()

            Dim objYOYOItems() As cYOYORequests.cPaymentResult.cYOYOTransItem = Nothing
            Dim objYOYOPayItems() As cYOYORequests.cPaymentResult.cYOYOPayItem = Nothing
            ' MakeYOYOTransArray fills objYOYOItems and objYOYOPayItems, both passed in as
            ' Nothing, from the sale for this line's TotalValue. Only objYOYOItems is sent with
            ' the reversal and used afterwards.
            cYOYORequests.MakeYOYOTransArray(objThisEcr, objTrans, objYOYOItems, objTransItem.TotalValue, False, objYOYOPayItems)
            ' The reversal is matched on the line's LoyaltyTransID, TransactionRef and CardNoUsed,
            ' and sends TotalValue with the item breakdown.
            Dim objResult As cYOYORequests.cPaymentResult = objYoyo.ReverseYOYOPayment(objTransItem.TotalValue, objTransItem.LoyaltyTransID, objTransItem.TransactionRef, objTransItem.CardNoUsed, objTrans, objYOYOItems, objCurrentClerk)
            ' The form is disposed before objResult is read, and the result is used afterwards.
            objYoyo.Dispose()
            If objResult.m_bError = False Then
                cLog.Log(gblOptions.szAppPath, eLogType.Information, "YOYO Reverse Got Response OK Val: " & objResult.m_dAuthValue)

                'now we need to adjust any values on any items that this refund refunded
                If objYOYOItems IsNot Nothing Then
                    If objYOYOItems.Length > 0 Then
                        For Each objYOYOItem As cYOYORequests.cPaymentResult.cYOYOTransItem In objYOYOItems
                            ' Only entries the reversal answered for (m_objPayResult set) that
                            ' point to a sale line are adjusted. For example, a ValueSentToYOYO of
                            ' 10.00 with m_dTotalToPay of 4.00 leaves 6.00.
                            If objYOYOItem.m_objPayResult IsNot Nothing Then
                                If objYOYOItem.m_objItem IsNot Nothing Then
                                    objYOYOItem.m_objItem.ValueSentToYOYO -= objYOYOItem.m_dTotalToPay
                                End If
                            End If
                        Next
                    End If
                End If

                'now void all payments that belong to this loyalty transaction
                Dim objVoids As ArrayList = New ArrayList()
                ' Matching lines are gathered first and corrected in a second loop, so this For
                ' Each over Items has finished before any line is corrected.
                For Each objItem As cTransItem In objTrans.Transaction.Items.Items
                    If objItem.LineType = eLineTypes.eLoyaltyPayment Then
                        If objItem.ErrorCorrected = False Then
                            ' A line is chosen only if it is an uncorrected eLoyaltyPayment line
                            ' with this line's LoyaltyTransID. Lines that are already corrected
                            ' are skipped, so running this again does not void them twice.
                            If objItem.LoyaltyTransID = objTransItem.LoyaltyTransID Then
                                objVoids.Add(objItem)
                            End If
                        End If
                    End If
                Next

                For Each objVoidItem As cTransItem In objVoids
                    ' Each gathered line is voided with eVoid whatever eCorrectMethod was, and the
                    ' key event's SecurityClerkOverride is passed on.
                    objTrans.ErrorCorrect(gblOptions.szAppPath, _
                                          cLog.eLogType.SaleInformation, _
                                          objJournal, _
                                          CurrencySymbolFormatted, _
                                          objVoidItem, _
                                          objCurrentClerk, _
                                          objThisEcr, _
                                          objSalesBroadcast, _
                                          cTransItem.eCorrectionType.eVoid, _
                                          objRearForm, _
                                          objRearDisplay, _
                                          objCCTVDevice, False, 0, False, False, objKeyEventArgs.SecurityClerkOverride, True, False)
                Next

            Else
                ' A refused reversal changes nothing in the sale. The service's m_szError is
                ' appended to the message.
                objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.szText = cUsrTxt.Txt("Failed To Reverse Yoyo") & " " & objResult.m_szError
                objRetValue.bResetFunctionBarPage = False
                Return
            End If
        Else
            ' The user declined the prompt, so the line is reported as not correctable.
            objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.szText = cUsrTxt.Txt("This Item Cannot Be Corrected")
            objRetValue.bResetFunctionBarPage = False
            Return
        End If

    End Sub

    ''' <summary>
    ''' Undoes a cash amount moved between cards. It posts an eBetweenCards cash transaction for the
    ''' negative of the line's total against the card in szCardNo, which is not the line's
    ''' CardNoUsed, under the line's SchemeNoUsed and the current clerk. For example, a TotalValue
    ''' of 12.50 is posted as -12.50.
    ''' </summary>
    Private Sub ReverseEmployeeCash(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal szCardNo As String)
        ' The client takes the same global codes, credentials, licence and proxy details as the
        ' other cPosLinkLoyaltyRequests uses in this file.
        Dim objLoyalty As cPosLinkLoyaltyRequests = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                                                cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objResult As Loyalty.AddEmployeeTransactionResult = objLoyalty.AddEmployeeTransaction(String.Empty, _
                                                                         szCardNo, _
                                                                         objCurrentClerk.ClerkID, _
                                                                         objTransItem.SchemeNoUsed, _
                                                                         Now, _
                                                                         SoapApis.PosLinkLoyaltyWebService.eNumTransType.eBetweenCards, _
                                                                         SoapApis.PosLinkLoyaltyWebService.eNumValueType.eCash, _
                                                                         objTransItem.TotalValue * -1, _
                                                                         1, _
                                                                         String.Empty)

        ' On success objRetValue is left as passed. A result with m_bError set gives the service's
        ' text, and a Nothing result gives the client's LastException.
        If objResult IsNot Nothing Then
            If objResult.m_bError Then
                objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.szText = objResult.m_szError
            End If
        Else
            objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.szText = objLoyalty.LastException
        End If

        objLoyalty.Dispose()
        objLoyalty = Nothing

    End Sub

    ''' <summary>
    ''' Voids the coupon code in VoucherCodeUsed through UpdateCoupon with eVoid. Errors come back
    ''' in the returned KEYRETURN_STRUCT, which starts new on every call, rather than in a ByRef
    ''' argument.
    ''' </summary>
    Private Function ReverseiCouponVoucher(ByRef objTransItem As cTransItem, ByVal bUnattended As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim objRetValue As KEYRETURN_STRUCT = New KEYRETURN_STRUCT()
        ' The URL, timeout, client ID, API key and the location, provider and outlet references
        ' all come from the iCouponScheme interface record for this app path.
        Dim objInterFace As cInterfaces.ciCouponInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iCouponScheme, gblOptions.szAppPath)
        Dim objWebRequest As cICouponRequests = New cICouponRequests(objThisEcr, gblOptions.szAppPath, objInterFace.URL, objInterFace.TimeOut, cGlobalOptions.GetOption.LocationCode, _
                                                                     cGlobalOptions.GetOption.CompanyCode, objInterFace.ClientID, objInterFace.APIKey, objInterFace.LocationRef, _
                                                                     objInterFace.ServiceProviderRef, objInterFace.TradingOutletRef, Me.LocationDescription, gblOptions.szVersionString)

        Dim objResult As cICouponRequests.cUpdateCouponResult = objWebRequest.UpdateCoupon(objTransItem.VoucherCodeUsed, cICouponRequests.enumAction.eVoid)
        If objResult IsNot Nothing Then
            If objResult.m_bError Then
                objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.szText = objResult.m_szError
            End If
        Else
            ' A Nothing result sets ResultError but leaves szText empty.
            objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

        objWebRequest.Dispose()
        Return objRetValue
    End Function

    ''' <summary>
    ''' Gives back the points a line spent by posting an eError points transaction for
    ''' CardPointsUsed on the line's CardNoUsed and SchemeNoUsed. It is the same call
    ''' RemoveRedemptions makes, and the amount is sent as stored, not negated as
    ''' ReverseEmployeeCash does.
    ''' </summary>
    Private Sub ReverseEmployeePoints(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByRef objCurrentClerk As cClerkRec)
        Dim objLoyalty As cPosLinkLoyaltyRequests = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                                                cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objResult As Loyalty.AddEmployeeTransactionResult = objLoyalty.AddEmployeeTransaction(String.Empty, _
                                                                         objTransItem.CardNoUsed, _
                                                                         objCurrentClerk.ClerkID, _
                                                                         objTransItem.SchemeNoUsed, _
                                                                         Now, _
                                                                         SoapApis.PosLinkLoyaltyWebService.eNumTransType.eError, _
                                                                         SoapApis.PosLinkLoyaltyWebService.eNumValueType.ePoints, _
                                                                         objTransItem.CardPointsUsed, _
                                                                         1, _
                                                                         String.Empty)

        ' As in ReverseEmployeeCash, success leaves objRetValue unchanged, and the two failure
        ' shapes give the service text or LastException.
        If objResult IsNot Nothing Then
            If objResult.m_bError Then
                objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.szText = objResult.m_szError
            End If
        Else
            objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.szText = objLoyalty.LastException
        End If

        objLoyalty.Dispose()
        objLoyalty = Nothing
    End Sub

    ''' <summary>
    ''' Unlocks gift value through CheckGift with eUNLOCK, sending the line's TransactionRef,
    ''' TotalValue and CardNoHash in the engine's BaseCurrency. Without a CardNoUsed, or without a
    ''' URL and user name in the interface record, it does nothing. Errors are only shown when
    ''' attended and never reach a return value.
    ''' </summary>
    Private Sub ReverseEagleEyeGift(ByRef objTransItem As cTransItem, ByVal bUnattended As Boolean, ByRef objCurrentClerk As cClerkRec)
        If objTransItem.CardNoUsed.Length > 0 Then
            Dim objInterface As cInterfaces.cEagleEyeInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iEagleEye, gblOptions.szAppPath)
            If objInterface.URL.Length > 0 AndAlso objInterface.UserName.Length > 0 Then
                Dim objWebRequest As cEagleEyeRequests = New cEagleEyeRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, _
                                                                               cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, _
                                                                               objInterface.UserName, objInterface.Password, objInterface.MerchantID, _
                                                                               gblOptions.szVersionString, objInterface.POSConnect_URL, objInterface.POSConnect_ClientID, _
                                                                               objInterface.POSConnect_Secret)
                Dim objResult As cEagleEyeRequests.cCheckGiftResult = objWebRequest.CheckGift(objTransItem.CardNoUsed, objCurrentClerk, objTransItem.ReaderType, cEagleEyeRequests.eNumMessageType.eUNLOCK, objTransItem.TransactionRef, objTransItem.TotalValue, objTransItem.CardNoHash, Me.BaseCurrency)
                ' On an unattended run a failed unlock leaves no trace here.
                If objResult.m_bError AndAlso bUnattended = False Then
                    SafeShowMsgBox(cUsrTxt.Txt("EagleEye Error"), objResult.m_szError, 30, cUsrTxt.Txt("OK"))
                End If
                objWebRequest.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends MakePayment again for the line's CardNoUsed and TotalValue with True and the line's
    ''' Reference. It acts only when Reference is set and the interface has a URL and a user name.
    ''' Nothing is reported back: objRetValue is left as passed and no message is shown.
    ''' </summary>
    Private Sub Reverse5Loyalty(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean)
        If objTransItem.Reference.Length > 0 Then
            Dim objInterface As cInterfaces.c5LoyaltyInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.i5Loyalty, gblOptions.szAppPath)
            If objInterface.URL.Length > 0 AndAlso objInterface.UserName.Length > 0 Then
                Dim objWebRequest As c5LoyaltyRequests = New c5LoyaltyRequests(gblOptions.cThisECR.EcrNo, gblOptions.szAppPath, objInterface.URL, objInterface.UserName, objInterface.Password, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                objWebRequest.MakePayment(objTransItem.CardNoUsed, objTransItem.TotalValue, True, objTransItem.Reference)
                objWebRequest.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancels a payment by the reply data stored on the line in GivexReplyData. It needs that data
    ''' and an interface URL and API key.
    ''' </summary>
    Private Sub ReverseComo(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean)
        If objTransItem.GivexReplyData.Length > 0 Then
            Dim objInterface As cInterfaces.cComoInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iComoVoucher, gblOptions.szAppPath)
            If objInterface.URL.Length > 0 AndAlso objInterface.APIKey.Length > 0 Then
                Dim objWebRequest As cComoRequests = New cComoRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, _
                                                             cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, objInterface.URL, _
                                                             objInterface.APIKey, objInterface.TimeOut, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                ' Only ePayment lines are cancelled. For any other line type the client is built
                ' but no call is made.
                Select Case objTransItem.LineType
                    Case eLineTypes.ePayment
                        Dim objResult As cComoRequests.cCancelPaymentResult = objWebRequest.CancelPayment(objTransItem.GivexReplyData)
                        If objResult.m_bError AndAlso bUnattended = False Then
                            SafeShowMsgBox(cUsrTxt.Txt("Como Error"), objResult.m_szError, 30, cUsrTxt.Txt("OK"))
                        End If
                End Select

            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverses a voucher by CardNoUsed and TransactionRef. Both must be set, and the interface
    ''' must have a user name and a password, before any request is built.
    ''' </summary>
    Private Sub ReverseSoda(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec)
        If objTransItem.CardNoUsed.Length > 0 AndAlso objTransItem.TransactionRef.Length > 0 Then
            Dim objInterface As cInterfaces.cSodaVouchersInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iSoda, gblOptions.szAppPath)
            If objInterface.Password.Length > 0 AndAlso objInterface.UserName.Length > 0 Then
                Dim objWebRequest As cSodaRequests = New cSodaRequests(objThisEcr, gblOptions.szAppPath, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, _
                                                             cGlobalOptions.GetOption.CompanyCode, _
                                                             objInterface.UserName, objInterface.Password, objInterface.Enviroment, gblOptions.szVersionString)

                Select Case objTransItem.LineType
                    Case eLineTypes.ePayment
                        ' Only payment lines are reversed. A refusal is shown when attended and is
                        ' otherwise dropped.
                        Dim objResult As cSodaRequests.cReverseVoucherResult = objWebRequest.ReverseVoucher(objTransItem.CardNoUsed, objTransItem.TransactionRef)
                        If objResult.m_bError AndAlso bUnattended = False Then
                            SafeShowMsgBox(cUsrTxt.Txt("Soda Voucher Error"), objResult.m_szError, 30, cUsrTxt.Txt("OK"))
                        End If
                End Select

                objWebRequest.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Voids a transaction by the line's Reference on the service reached through
    ''' cPlaytechNeonRequests. The error logging options come from cGlobalFlags.
    ''' </summary>
    Private Sub ReverseNeonLoyalty(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec)
        If objTransItem.Reference.Length > 0 Then
            Dim objInterface As cInterfaces.cPlaytechNeonInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iPlaytechNeon, gblOptions.szAppPath)
            If objInterface.Password.Length > 0 AndAlso objInterface.UserName.Length > 0 Then
                Dim objWebRequest As cPlaytechNeonRequests = New cPlaytechNeonRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, _
                                                                                 cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLogErrors), _
                                                                                 cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLogFullSchemeXMLs), _
                                                                                 objInterface.UserName, objInterface.Password, cGlobalOptions.GetOption.LocationCode, objInterface.CasinoID)

                Select Case objTransItem.LineType
                    Case eLineTypes.ePayment
                        Dim objResult As cPlaytechNeonRequests.cVoidTransactionResult = objWebRequest.VoidTransaction(objTransItem.Reference)
                        ' This result reports success through m_bSuccess, so a failure is
                        ' m_bSuccess False, unlike the m_bError results elsewhere in this file.
                        If objResult.m_bSuccess = False AndAlso bUnattended = False Then
                            SafeShowMsgBox(cUsrTxt.Txt("PlaytechNeon Voucher Error"), objResult.m_szError, 30, cUsrTxt.Txt("OK"))
                        End If
                End Select

                objWebRequest.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Voids a monetary redemption by the line's TransactionRef, sending TotalValue and StringData1
    ''' with it. It needs an interface URL and API key.
    ''' </summary>
    Private Sub ReverseGuestVoucher(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec)
        If objTransItem.TransactionRef.Length > 0 Then

            Dim objInterface As cInterfaces.cGuestVoucherInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iGuestVoucher, gblOptions.szAppPath)
            If objInterface.URL.Length > 0 AndAlso objInterface.ApiKey.Length > 0 Then
                Dim objWebRequest As cGuestVoucherRequests = New cGuestVoucherRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, objInterface.ApiKey, objInterface.SiteID, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                Select Case objTransItem.LineType
                    Case eLineTypes.ePayment
                        Dim objResult As cGuestVoucherRequests.RedeemMonetaryResult = objWebRequest.VoidTransaction(objTransItem.TotalValue, objTransItem.TransactionRef, objTransItem.StringData1)
                        If objResult.m_bError AndAlso bUnattended = False Then
                            SafeShowMsgBox(cUsrTxt.Txt("GuestVoucher Error"), objResult.m_szError, 30, cUsrTxt.Txt("OK"))
                        End If
                End Select
                objWebRequest.Dispose()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reverses a redemption through cAtreemoRequests by earning points for TotalValue back to the
    ''' line's CustomerNo, also passing the line's Refunded flag and PepperLocationID. It needs both
    ''' CardNoUsed and TransactionRef to be set.
    ''' </summary>
    Private Sub ReverseAtreemoLoyalty(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec)

        If objTransItem.CardNoUsed.Length > 0 AndAlso objTransItem.TransactionRef.Length > 0 Then
            Dim objInterface As cInterfaces.cAtreeMoInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iAtreemo, gblOptions.szAppPath)
            Dim objWebRequest As cAtreemoRequests = New cAtreemoRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, _
                                                                         cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, _
                                                                         objInterface.UserName, objInterface.Password, gblOptions.szVersionString, objInterface.LocationID)

            Select Case objTransItem.LineType
                Case eLineTypes.ePayment
                    Dim bOK As Boolean = False
                    ' The loop ends when the call succeeds, when the user picks Abort, or at once
                    ' after an unattended failure. For example, attended with fail, Retry, fail,
                    ' Abort makes two calls and then gives up.
                    While bOK = False
                        Dim objResult As cAtreemoRequests.cUsePointsResult = objWebRequest.BurnEarnPointsByAmount(cAtreemoRequests.eMethod.eEarn, objTransItem.TotalValue, objTransItem.CustomerNo, objTransItem.Refunded, True, objTransItem.PepperLocationID)
                        If objResult.m_bError Then
                            If bUnattended = False Then
                                Dim eRes As frmPopupBase.eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Atreemo Error"), objResult.m_szError, 30, _
                                                                                          cUsrTxt.Txt("Retry"), cUsrTxt.Txt("Abort"))
                                ' Retry leaves bOK False, so the While sends the same request
                                ' again.
                                If eRes = frmPopupBase.eButtonSelected.eButton1 Then

                                Else
                                    bOK = True
                                End If
                            Else
                                bOK = True
                            End If
                        Else
                            bOK = True
                        End If
                    End While

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Undoes the redemptions tied to szRedemptionGUID. It takes the matching entries off
    ''' uncorrected employee redemption lines and adds up their points. It remembers the payment
    ''' line whose TransactionRef is that GUID. Then it posts one eError transaction to reinstate
    ''' the points and corrects that payment line with eCorrectMethod.
    ''' </summary>
    Private Sub RemoveRedemptions(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByVal szRedemptionGUID As String, _
                                  ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, _
                                  ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objTransItem As cTransItem, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast)

        Dim lTotalPointsToReinstate As Long = 0
        Dim szEmpID As String = String.Empty
        Dim lSchemeID As Long = 0
        Dim sLastPointsItem As cTransItem = Nothing

        For Each objItem As cTransItem In objTrans.TransItems.Items
            If objItem.ErrorCorrected = False Then
                Select Case objItem.LineType
                    Case eLineTypes.eEmployeeRedemption
                        ' A line that holds no entry for this GUID returns Nothing and adds no
                        ' points.
                        Dim objEmp As cTransItem.cEmployeeRedemption = objItem.RemoveRedemptionItem(szRedemptionGUID)
                        If objEmp Is Nothing Then
                            'do nothing
                        Else
                            szEmpID = objEmp.m_szEmployeeID
                            lSchemeID = objEmp.m_lSchemeID
                            ' For example, entries of 50 points × quantity 2 and 25 × 1 total 125.
                            ' szEmpID and lSchemeID keep the values of the last match, so one
                            ' transaction carries the whole total under those values.
                            lTotalPointsToReinstate += (objEmp.m_iSinglePointsVal * objEmp.m_iPLUQtyUsed)
                        End If

                    Case eLineTypes.ePayment
                        ' When the line being corrected is itself a payment, payment lines are not
                        ' gathered, so that payment is not corrected a second time here.
                        If objTransItem.LineType <> eLineTypes.ePayment Then
                            If objItem.TransactionRef = szRedemptionGUID Then
                                szEmpID = objItem.CardNoUsed
                                lSchemeID = objItem.SchemeNoUsed
                                ' A later match overwrites an earlier one, so at most one payment
                                ' line is corrected below.
                                sLastPointsItem = objItem
                            End If
                        End If
                End Select
            End If
        Next

        ' A zero total skips the web call. A payment line found above is still corrected.
        If lTotalPointsToReinstate <> 0 Then
            Dim objLoyalty As cPosLinkLoyaltyRequests = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                                                    cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                    cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            Dim objResult As Loyalty.AddEmployeeTransactionResult = objLoyalty.AddEmployeeTransaction(String.Empty, _
                                                                             szEmpID, _
                                                                             objCurrentClerk.ClerkID, _
                                                                             lSchemeID, _
                                                                             Now, _
                                                                             SoapApis.PosLinkLoyaltyWebService.eNumTransType.eError, _
                                                                             SoapApis.PosLinkLoyaltyWebService.eNumValueType.ePoints, _
                                                                             lTotalPointsToReinstate, _
                                                                             1, _
                                                                             String.Empty)
            objLoyalty.Dispose()
        End If

        If sLastPointsItem IsNot Nothing Then
            ' Nothing is passed for the rear form, and the key event's SecurityClerkOverride goes
            ' through.
            objTrans.ErrorCorrect(gblOptions.szAppPath, cLog.eLogType.SaleInformation, objJournal, _
                                  CurrencySymbolFormatted, sLastPointsItem, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, eCorrectMethod, Nothing, objRearDisplay, objCCTVDevice, False, 0, False, False, objKeyEventArgs.SecurityClerkOverride, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Asks the loyalty service to undo a card renewal. It sends the line's renewal details: card
    ''' number, TotalValue, issue and expiry dates, the enabled flag and the scheme. Both failure
    ''' shapes also set szMsgBoxTitleText to "Loyalty Error" for the caller's message.
    ''' </summary>
    Private Sub ReverseRenewLoyaltyCard(ByRef objTransItem As cTransItem, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByVal objCurrentClerk As cClerkRec)

        Dim objLoyalty As cPosLinkLoyaltyRequests = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                                                cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objResult As Loyalty.ReverseRenewLoyaltyCardResult = objLoyalty.ReverseRenewLoyaltyCard(objCurrentClerk.ClerkID, objTransItem.CardNoUsed, _
                                                                                                    objTransItem.TotalValue, objTransItem.CardIssuedDate, _
                                                                                                    objTransItem.CardExpireDate, objTransItem.CardEnabled, objTransItem.SchemeNoUsed)

        If objResult IsNot Nothing Then
            If objResult.m_bError Then
                objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.szText = objResult.m_szError
                objRetValue.szMsgBoxTitleText = "Loyalty Error"
            End If
        Else
            objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.szText = objLoyalty.LastException
            objRetValue.szMsgBoxTitleText = "Loyalty Error"
        End If

        objLoyalty.Dispose()
        objLoyalty = Nothing
    End Sub



    ''' <summary>
    ''' Gives back a web voucher whose line is taken off the sale, to the system that redeemed it:
    ''' Atreemo by the voucher code, as a failed Atreemo redemption is reversed, and Huggg by the
    ''' code and the redemption ID kept in the line's StringData2. Other voucher systems keep no
    ''' redemption to give back. A refusal is logged and shown when attended; the line is
    ''' corrected either way.
    ''' </summary>
    Private Sub ReverseWebVoucher(ByRef objTrans As cTransaction, ByRef objTransItem As cTransItem, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec)
        ' A missing line or an empty voucher code returns before any interface record is loaded.
        If objTransItem Is Nothing OrElse objTransItem.VoucherCodeUsed.Length = 0 Then Exit Sub
        Dim szError As String = String.Empty
        Select Case objTransItem.VoucherSystem
            Case EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo
                Dim objInterface As EposDatabase.cInterfaces.cAtreeMoInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.Atreemo, gblOptions.szAppPath)
                ' Without an interface record or URL the method leaves quietly, with no log and no
                ' message.
                If objInterface Is Nothing OrElse objInterface.URL.Length = 0 Then Exit Sub
                Dim objAtreemo As New cAtreemoRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode,
                                                       cGlobalOptions.GetOption.CompanyCode, objInterface.UserName, objInterface.Password, gblOptions.szVersionString, objInterface.LocationID)
                Dim objResult As cAtreemoRequests.cReverseVoucherResult = objAtreemo.ReverseVoucher(objTransItem.VoucherCodeUsed)
                If objResult Is Nothing Then
                    szError = cUsrTxt.Txt("Failed To Reverse Voucher")
                ElseIf objResult.m_bError Then
                    szError = objResult.m_szError
                End If
                objAtreemo.Dispose()
            Case EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Huggg
                Dim objInterface As EposDatabase.cInterfaces.cHugggInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.Huggg, gblOptions.szAppPath)
                If objInterface Is Nothing OrElse objInterface.URL.Length = 0 Then Exit Sub
                Dim objHuggg As New cHugggRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode,
                                                   cGlobalOptions.GetOption.CompanyCode, objInterface.ClientID, objInterface.ClientSecret, objInterface.LocationID, objInterface.UserName, objInterface.Password, gblOptions.szVersionString)
                Dim objResult As cHugggRequests.cReverseVoucherResult = objHuggg.ReverseVoucher(objTransItem.VoucherCodeUsed, objTransItem.StringData2)
                If objResult Is Nothing Then
                    szError = cUsrTxt.Txt("Failed To Reverse Voucher")
                ElseIf objResult.m_bError Then
                    szError = objResult.m_szError
                End If
                objHuggg.Dispose()
            Case Else
                Exit Sub
        End Select
        ' Guards against an error text that came back as Nothing, so the Length check below cannot
        ' fail.
        If szError Is Nothing Then szError = String.Empty
        If szError.Length > 0 Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGeneral, "ReverseWebVoucher " & objTransItem.VoucherCodeUsed & ": " & szError)
            If bUnattended = False Then
                SafeShowMsgBox(cUsrTxt.Txt("Voucher Error"), szError, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The media adjustment lines of a sale that stand for the given offset (the adjustment or
    ''' return they came with), not error corrected. Never Nothing.
    ''' </summary>
    Private Function MediaAdjustments(ByVal objTrans As cTransaction, ByVal lOffset As Long) As List(Of cTransItem)
        Dim arrResult As New List(Of cTransItem)
        If objTrans Is Nothing Then Return arrResult
        ' Only lines not yet error corrected are returned, so media that was already corrected is
        ' never picked again.
        Dim arrLines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eMediaAdjustment)
        If arrLines Is Nothing Then Return arrResult
        For Each objLine As cTransItem In arrLines
            ' For example, an adjustment line with Offset 7 collects every uncorrected media
            ' adjustment line whose Offset is also 7.
            If objLine IsNot Nothing AndAlso objLine.Offset = lOffset Then arrResult.Add(objLine)
        Next
        Return arrResult
    End Function

    ''' <summary>
    ''' When an adjustment line is corrected, the media adjustments that came with it go too, as
    ''' correcting a media adjustment line takes them off: the loyalty swipe payments on the same
    ''' card are removed. Attended and corrected with refunds, the user is asked first.
    ''' </summary>
    Private Sub ReverseMediaAdjustments(ByRef objTrans As cTransaction, ByRef objTransItem As cTransItem, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean,
                                        ByVal objThisEcr As cECRRec, ByRef objJournal As CustomJournal, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen,
                                        ByRef objSalesBroadcast As cSalesBroadcast, ByVal eCorrectMethod As cTransItem.eCorrectionType, ByRef objRearDisplay As cRearDisplay,
                                        ByRef objCCTVDevice As cCCTVDevice)
        If objTrans Is Nothing OrElse objTransItem Is Nothing Then Exit Sub
        Dim arrMediaAdjustments As List(Of cTransItem) = MediaAdjustments(objTrans, objTransItem.Offset)
        ' With no matching media adjustment lines there is nothing to remove and no prompt is
        ' shown.
        If arrMediaAdjustments.Count = 0 Then Exit Sub
        If bUnattended = False AndAlso eCorrectMethod = cTransItem.eCorrectionType.eCorrectWithRefunds Then
            ' Picking eButton2 (Cancel) leaves the media in place. This method has no return
            ' structure, so the caller's correction is not stopped from here.
            If SafeShowMsgBox("Warning", "Continuing with this transaction will remove the media", 30, "OK", "Cancel", String.Empty, String.Empty,
                              frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then Exit Sub
        End If
        Dim lSecurityClerkOverride As Long = 0
        ' Without key event arguments the removal runs with a SecurityClerkOverride of 0.
        If objKeyEventArgs IsNot Nothing Then lSecurityClerkOverride = objKeyEventArgs.SecurityClerkOverride
        For Each objLine As cTransItem In arrMediaAdjustments
            ' Each matched line removes the eLoyaltySwipe media on its own CardNoUsed, with
            ' logging set to eNone. Two lines on the same card give two calls.
            objTrans.RemoveMediaItems(gblOptions.szAppPath, cLog.eLogType.eNone, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay,
                                      lSecurityClerkOverride, cMediaRec.eNumMediaTypes.eLoyaltySwipe, objLine.CardNoUsed)
        Next
    End Sub

    ''' <summary>
    ''' Gives back a StockNet (PosLink) voucher by its code, as RedeemWebVoucherStockLink used it.
    ''' A refusal is logged, and shown when attended.
    ''' </summary>
    Private Sub ReverseStockNetVoucher(ByRef objTransItem As cTransItem, ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean)
        If objTransItem Is Nothing OrElse objTransItem.VoucherCodeUsed.Length = 0 Then Exit Sub
        Dim objVouchers As New cPosLinkVoucherRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName,
                                                       cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objResult As SoapApis.PosLinkVouchersReference.cOnUseVoucherResult = objVouchers.ReverseVoucherCode(objTransItem.VoucherCodeUsed)
        Dim szError As String = String.Empty
        If objResult Is Nothing Then
            ' A Nothing result means the call did not return, so the client's LastException is
            ' appended to the message.
            szError = cUsrTxt.Txt("Failed To Reverse Voucher") & " " & objVouchers.LastException
        ElseIf objResult.m_bError Then
            szError = EposDatabase.cUtilities.StringtoString(objResult.m_szError)
        End If
        ' The client is disposed before the error is logged or shown. Only szError is used after
        ' this point.
        objVouchers.Dispose()
        If szError.Length > 0 Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGeneral, "ReverseStockNetVoucher " & objTransItem.VoucherCodeUsed & ": " & szError)
            If bUnattended = False Then SafeShowMsgBox(cUsrTxt.Txt("Voucher Error"), szError, 30, cUsrTxt.Txt("OK"))
        End If
    End Sub

    ''' <summary>
    ''' Unlocks an EagleEye reward taken off the sale, as a redeemed EagleEye voucher is unlocked:
    ''' an UNLOCK for the code with the line's transaction reference. Errors are shown when
    ''' attended.
    ''' </summary>
    Private Sub ReverseEagleEyeReward(ByRef objTrans As cTransaction, ByRef objTransItem As cTransItem, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec)
        If objTransItem Is Nothing Then Exit Sub
        Dim szCode As String = objTransItem.VoucherCodeUsed
        ' The code falls back to CardNoUsed when no voucher code was stored. With neither set
        ' there is nothing to unlock.
        If szCode.Length = 0 Then szCode = objTransItem.CardNoUsed
        If szCode.Length = 0 Then Exit Sub
        Dim objInterface As cInterfaces.cEagleEyeInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iEagleEye, gblOptions.szAppPath)
        If objInterface Is Nothing OrElse objInterface.URL.Length = 0 OrElse objInterface.UserName.Length = 0 Then Exit Sub
        Dim objWebRequest As New cEagleEyeRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut,
                                                   cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode,
                                                   objInterface.UserName, objInterface.Password, objInterface.MerchantID,
                                                   gblOptions.szVersionString, objInterface.POSConnect_URL, objInterface.POSConnect_ClientID,
                                                   objInterface.POSConnect_Secret)
        ' The unlock is flagged as a refund when the sale's RefundFlags mark it as one. A Nothing
        ' transaction counts as not a refund.
        Dim bRefund As Boolean = objTrans IsNot Nothing AndAlso objTrans.RefundFlags.IsRefund
        Dim objResult As cEagleEyeRequests.cCheckVoucherResult = objWebRequest.CheckVoucher(szCode, objCurrentClerk, objTransItem.ReaderType, cEagleEyeRequests.eNumMessageType.eUNLOCK, objTransItem.TransactionRef, bRefund, Me.BaseCurrency)
        ' A Nothing result, or any error on an unattended run, passes without a message.
        If objResult IsNot Nothing AndAlso objResult.m_bError AndAlso bUnattended = False Then
            SafeShowMsgBox(cUsrTxt.Txt("EagleEye Error"), objResult.m_szError, 30, cUsrTxt.Txt("OK"))
        End If
        objWebRequest.Dispose()
    End Sub
End Class
End Namespace
