' Runs the external reversals a transaction line needs before it is error-corrected, picking the
' work from the line's type and, for media corrections, from the media sales group and then the
' card type used. Paid-in and paid-out records, pagers, kitchen video status, rewards, vouchers,
' ledger deposits and partner gift or loyalty cards are each undone through their own request
' classes or Reverse helpers. A single KEYRETURN_STRUCT starts as ResultOK and is handed to those
' helpers; any branch that fails sets ResultError with message text and sometimes a dialog title.
' The function returns that struct to the caller. For media corrections the steps run in a fixed
' order: ledger reversal, sales-group reversal, employee media, then card-type reversal. Only the
' employee-media step checks whether an earlier step failed.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports EposDatabase
Imports CustomControl
Imports EposComms
Imports EposComms.cSimpleComms
Imports EposComms.cDeviceComms
Imports CashRegister
Imports CashRegister.cLog
Imports EposDatabase.cTransItem
Imports EposWebComms
Imports System.Collections.Generic
Imports System.Linq
Imports Newtonsoft.Json.Linq
Imports BioMetricsV2
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Runtime.InteropServices
Imports HoneywellBarcodeConfig.Parameters
Imports EposWebComms.cLoyaltyEarnedRequests

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Only one outer LineType branch runs per call. bUnattended suppresses prompts where the code
    ''' checks it. bFromAPI skips the Loyajoy, loyalty voucher and Air Miles reversals and nothing
    ''' else.
    ''' </summary>
    Public Function OnBeforeErrorCorrectItem(objThisEcr As cECRRec, objJournal As CustomJournal, ByRef objTransItem As cTransItem, eCorrectMethod As cTransItem.eCorrectionType, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objTrans As cTransaction, ByRef objRearForm As frmRearScreen, bUnattended As Boolean, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, bFromAPI As Boolean) As KEYRETURN_STRUCT
        ' Every branch that does no work, including Case Else and unmatched inner cases, returns
        ' this untouched as ResultOK with empty text.
        Dim objRet As New KEYRETURN_STRUCT
        objRet.iRetCode = eNumRetCode.ResultOK
        objRet.szText = String.Empty
        '-----------------------------------------------------------------------------------------------------------------
        Select Case objTransItem.LineType
            Case cTransItem.eLineTypes.eGiftCard
                ' A gift card line is only reversed here when it was a Toggle card; any other card
                ' type leaves the result OK.
                Select Case objTransItem.CardTypeUsed
                    Case cTransItem.eCardType.eToggleGiftCard
                        ReverseToggleGiftCard(objTransItem, eCorrectMethod, objRet, bUnattended, objThisEcr)
                End Select
            Case cTransItem.eLineTypes.ePaidOut
                ' An Offset of zero or below means there is no server-side record to recall, so no
                ' web request is made. The RemovePaidInPaidOut return value is not inspected, so
                ' this branch never changes objRet.
                If objTransItem.Offset > 0 Then
                    Dim objEPOSDataImportRequests As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                    ' Paid-out lines send ePaidOutRecalled, while the matching paid-in branch
                    ' below sends ePaidInRecalled. The two branches differ in nothing else.
                    objEPOSDataImportRequests.RemovePaidInPaidOut(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objTransItem.Offset, SoapApis.EposDataImport.eNumPosLinkCommands.ePaidOutRecalled)
                    objEPOSDataImportRequests.Dispose()
                End If
            Case cTransItem.eLineTypes.ePaidIn
                If objTransItem.Offset > 0 Then
                    Dim objEPOSDataImportRequests As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                    objEPOSDataImportRequests.RemovePaidInPaidOut(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objTransItem.Offset, SoapApis.EposDataImport.eNumPosLinkCommands.ePaidInRecalled)
                    objEPOSDataImportRequests.Dispose()
                End If
            Case cTransItem.eLineTypes.eNewspaperReturn
                ' Only an attended till asks. Unattended corrections of a newspaper return go
                ' ahead even when media adjustments hang off the line.
                If bUnattended = False Then
                    ' Adjustments are looked up from the whole transaction using this line's
                    ' Offset. An empty list means there is nothing to warn about.
                    Dim oMediaAdjustments As List(Of cTransItem) = MediaAdjustments(objTrans, objTransItem.Offset)
                    If oMediaAdjustments.Count > 0 Then
                        If SafeShowMsgBox("Warning", "Continuing with this transaction will remove the media",
                                   30,
                                   "OK", "Cancel", String.Empty, String.Empty,
                                   frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                            ' Only an explicit choice of the second button (Cancel) blocks the
                            ' correction. OK, or the eButton1 default, leaves the result OK.
                            objRet.iRetCode = eNumRetCode.ResultError
                        End If
                    End If
                End If
            Case cTransItem.eLineTypes.ePagerNumber
                ' Pager work needs a positive Offset, which is also the key used to find the pager
                ' record in the cache.
                If objTransItem.Offset > 0 Then
                    Dim objNow As cPagers.cPagersRec = Nothing
                    Dim objThisPagers As cPagers = Nothing
                    Dim objThisPagerTypes As cPagerTypes = Nothing

                    objThisPagers = New cPagers
                    objThisPagerTypes = New cPagerTypes

                    ' First Get Pager Details
                    objNow = objThisPagers.FindCache(objTransItem.Offset)
                    If objNow IsNot Nothing Then
                        ' The pager's device type selects its pager type record. If either cache
                        ' lookup returns Nothing, the device step is skipped silently.
                        Dim objPagerType As cPagerTypes.cPagerTypesRec = objThisPagerTypes.FindCache(objNow.PagerDeviceType)
                        If objPagerType IsNot Nothing Then
                            Dim objPagerDeviceComms As New cPagerDeviceComms(gblOptions.szAppPath, gblOptions.szVersionString)
                            ' Only SpeedLink pagers are told to clear the order. For other device
                            ' types the comms object is created but not used.
                            If objPagerType.m_eDeviceType = cPagerTypes.ePagerDeviceType.eSpeedLinkPager Then
                                Dim objClearResult As cPagerDeviceComms.cClearOrderResult = objPagerDeviceComms.ClearOrder(objNow, objThisEcr)
                                If objClearResult.m_bError Then
                                    objRet.iRetCode = eNumRetCode.ResultError
                                    ' The device's own error text is passed back so the caller can
                                    ' show why clearing failed.
                                    objRet.szText = objClearResult.m_szError
                                End If
                            End If
                        End If
                    End If
                    ' 2021-02-12 Add Reset in Kitchen Video display
                    cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetPagerNo, objThisEcr, objCurrentClerk, Nothing, True)
                End If

            Case cTransItem.eLineTypes.eMobileNumber
                ' A mobile number line has no external record to reverse, so only the kitchen
                ' video status is refreshed; nothing here can set an error.
                cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetMobileNumber, objThisEcr, objCurrentClerk, Nothing, True)

            Case cTransItem.eLineTypes.eMediaReward
                ' Each redemption stored on the reward line is removed by its transaction GUID.
                ' All of them share the same objRet, so a failure in one can be overwritten or
                ' added to by later ones. A Nothing list skips the loop.
                Dim oRewards As ArrayList = objTransItem.GetRedemptions()
                If oRewards IsNot Nothing Then
                    For Each objRedeems As cTransItem.cEmployeeRedemption In oRewards
                        RemoveRedemptions(objJournal, objTrans, objCurrentClerk, objRedeems.m_szTransGUID, eCorrectMethod, objRet, bUnattended, objKeyEventArgs, objTransItem, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    Next
                End If
            Case cTransItem.eLineTypes.eGiftVoucher
                ' Correcting a gift voucher line strips every Como item from the transaction, not
                ' only this line's.
                objTrans.RemoveAllComoItems(gblOptions.szAppPath, cLog.eLogType.eVoucherComms, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride)

            Case cTransItem.eLineTypes.eLoyajoy
                If Not bFromAPI Then
                    ' objThisEcr is passed twice here, and the reward notification count is
                    ' cleared to 0 once the reversal has run.
                    ReversePepper(objTrans, objTransItem, objCurrentClerk, bUnattended, objThisEcr, objJournal, objSalesBroadcast, objRearDisplay, objCCTVDevice, objRearForm, objKeyEventArgs, objThisEcr)
                    SetNotificationQty("REWARD", 0)
                End If
            Case cTransItem.eLineTypes.eLoyaltyVoucher
                If Not bFromAPI Then
                    ' The loyalty voucher and Air Miles branches are identical apart from the
                    ' voucher system. Both key the removal on the line's UserID and then reset the
                    ' reward notification count.
                    objTrans.RemoveVoucherItems(gblOptions.szAppPath, cLog.eLogType.eNone, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Loyalty, objTransItem.UserID)
                    SetNotificationQty("REWARD", 0)
                End If
            Case cTransItem.eLineTypes.eAirMiles
                If Not bFromAPI Then
                    objTrans.RemoveVoucherItems(gblOptions.szAppPath, cLog.eLogType.eNone, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.AirMiles, objTransItem.UserID)
                    SetNotificationQty("REWARD", 0)
                End If
            Case cTransItem.eLineTypes.eCustFavourite
                ' Customer favourites are not gated on bFromAPI and do not reset the reward
                ' notification. Their items are keyed by CustomerNo converted to a string rather
                ' than by UserID.
                objTrans.RemoveVoucherItems(gblOptions.szAppPath, cLog.eLogType.eNone, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.CustomerFavouritesApp, CStr(objTransItem.CustomerNo))
            Case cTransItem.eLineTypes.eMediaAdjustment
                ' Adjustment items tied to this loyalty card number go first. Then the loyalty
                ' swipe media items for the same card number are removed.
                objTrans.RemoveAdjustmentItems(gblOptions.szAppPath, 0, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, cTransItem.eCardType.eLoyaltyCard, objTransItem.CardNoUsed)
                objTrans.RemoveMediaItems(gblOptions.szAppPath, cLog.eLogType.eNone, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, cMediaRec.eNumMediaTypes.eLoyaltySwipe, objTransItem.CardNoUsed)
            Case cTransItem.eLineTypes.eMediaCorrection
                ' If reading SalesGroup throws, the value falls back to 0. The Select below then
                ' takes whichever case has that value, or Case Else.
                Dim eSalesGroup As cMediaRec.eNumMediaTypes = Nothing
                Try
                    eSalesGroup = objTransItem.SalesGroup
                Catch ex As Exception
                    eSalesGroup = 0
                End Try

                ' Before Error Correct Work
                'reverse ledger deposit in cases before items are removed from the transaction
                'the cash & ledger min/max conditions & actions would have been factored in from the original transaction
                Dim objMedia As cMediaRec = (New cMedia).FindCache(objTransItem.Offset)

                ' 2021-03-10 Get Correct Currency Code
                Dim currencyCode As String = GetCurrencyCode(objMedia)

                ' A ledger deposit is reversed only when the line has a non-zero value and
                ' LongData1 holds a positive ledger reference. That reference is what
                ' RemoveLedgerDeposit receives.
                If objTransItem.CreditType = cTransItem.eCreditType.eLedgerDeposit Then
                    If objTransItem.TotalValue <> 0 AndAlso objTransItem.LongData1 > 0 Then
                        ' The value date comes from the till's business date, not today's date,
                        ' while the hour and minute come from the clock. For example, business
                        ' date 14/03 corrected at 00:20 on 15/03 is sent as 14/03 at 00:20.
                        Dim dtLedgerValueDate As Date = EposDatabase.cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
                        Dim objLedgerDeposits As New cPosLinkLedgerDepositRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                        Dim objLedgerDepositResult As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerDeposits.RemoveLedgerDeposit(objTransItem.LongData1, dtLedgerValueDate.Day, dtLedgerValueDate.Month, dtLedgerValueDate.Year, Date.Now.Hour, Date.Now.Minute, currencyCode)
                        ' A Nothing result means the request itself failed, so LastException
                        ' supplies the text. A returned result only counts as failure when its
                        ' error code is Error.
                        If objLedgerDepositResult IsNot Nothing Then
                            If objLedgerDepositResult.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.Error Then
                                objRet.iRetCode = eNumRetCode.ResultError
                                objRet.szText = objLedgerDepositResult.m_szMessage
                                objRet.szMsgBoxTitleText = cUsrTxt.Txt("Deposit Reversal Error")
                            End If
                        Else
                            objRet.iRetCode = eNumRetCode.ResultError
                            objRet.szText = objLedgerDeposits.LastException
                            objRet.szMsgBoxTitleText = cUsrTxt.Txt("Deposit Reversal Error")
                        End If
                        ' The request object is disposed on both the success and error paths
                        ' before the next step runs.
                        objLedgerDeposits.Dispose()
                        objLedgerDeposits = Nothing
                    End If
                End If

                ' A settlement is undone with the same RemoveLedgerDeposit call as a deposit; only
                ' the error title differs. CreditType can match at most one of these two checks.
                If objTransItem.CreditType = cTransItem.eCreditType.eLedgerSettlement Then
                    If objTransItem.TotalValue <> 0 AndAlso objTransItem.LongData1 > 0 Then
                        Dim objLedgerDeposits As New cPosLinkLedgerDepositRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                        Dim dtLedgerValueDate As Date = EposDatabase.cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
                        Dim objLedgerDepositResult As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerDeposits.RemoveLedgerDeposit(objTransItem.LongData1, dtLedgerValueDate.Day, dtLedgerValueDate.Month, dtLedgerValueDate.Year, Date.Now.Hour, Date.Now.Minute, currencyCode)
                        If objLedgerDepositResult IsNot Nothing Then
                            If objLedgerDepositResult.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.Error Then
                                objRet.iRetCode = eNumRetCode.ResultError
                                objRet.szText = objLedgerDepositResult.m_szMessage
                                objRet.szMsgBoxTitleText = cUsrTxt.Txt("Ledger Settlement Reversal Error")
                            End If
                        Else
                            objRet.iRetCode = eNumRetCode.ResultError
                            objRet.szText = objLedgerDeposits.LastException
                            objRet.szMsgBoxTitleText = cUsrTxt.Txt("Ledger Settlement Reversal Error")
                        End If
                        objLedgerDeposits.Dispose()
                        objLedgerDeposits = Nothing
                    End If
                End If

                ' This dispatch runs even when a ledger reversal above has already set
                ' ResultError. A later helper can therefore change or overwrite that error.
                Select Case eSalesGroup
                    Case cMediaRec.eNumMediaTypes.eEmployeeCash
                        ReverseEmployeeCash(objTransItem, eCorrectMethod, objRet, bUnattended, objCurrentClerk, objTransItem.CardNoUsed)
                    Case cMediaRec.eNumMediaTypes.eEmployeeLoyalty
                        ReverseEmployeePoints(objTransItem, eCorrectMethod, objRet, bUnattended, objCurrentClerk)
                    Case cMediaRec.eNumMediaTypes.eEagleEye
                        ReverseEagleEyeGift(objTransItem, bUnattended, objCurrentClerk)
                    Case cMediaRec.eNumMediaTypes.eEpsonCostaRewards
                        Reverse5Loyalty(objTransItem, eCorrectMethod, objRet, bUnattended)
                    Case cMediaRec.eNumMediaTypes.eComoCoupon
                        ReverseComo(objTransItem, eCorrectMethod, objRet, bUnattended)
                    Case cMediaRec.eNumMediaTypes.eComoRedemption
                        ReverseComo(objTransItem, eCorrectMethod, objRet, bUnattended)
                    Case cMediaRec.eNumMediaTypes.eSodaLoyalty
                        ReverseSoda(objTransItem, eCorrectMethod, objRet, bUnattended, objThisEcr)
                    Case cMediaRec.eNumMediaTypes.eAtreemoLoyalty
                        ReverseAtreemoLoyalty(objTransItem, eCorrectMethod, objRet, bUnattended, objThisEcr)
                    Case cMediaRec.eNumMediaTypes.eNeonLoyalty
                        ReverseNeonLoyalty(objTransItem, eCorrectMethod, objRet, bUnattended, objThisEcr)
                    Case cMediaRec.eNumMediaTypes.eGaltatiaClubcard
                        ' Clubcard unredeem is attempted only when a card number was captured. The
                        ' handler reports failure through a non-zero m_iRetCode rather than a
                        ' flag.
                        If objTransItem.CardNoUsed.Length > 0 Then
                            Dim objClubcardResponse As cMediaCardResult = HandleGaltatiaClubcardMedia(objThisEcr, objJournal, objTransItem.TotalValue, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objTransItem.CardNoUsed, cGaltatiaRequests.enumOperation.eUnRedeem)
                            If objClubcardResponse.m_iRetCode <> 0 Then
                                objRet.iRetCode = eNumRetCode.ResultError
                                objRet.szText = objClubcardResponse.m_szText
                                objRet.szMsgBoxTitleText = cUsrTxt.Txt("Clubcard Reversal Error")
                            End If
                        End If
                    Case cMediaRec.eNumMediaTypes.eSplitTender1 'ACCOUNT
                        ' For account split tenders, StringData1 is a comma list that must have at
                        ' least four fields. The second field is the ledger reference. For
                        ' example, "A,1234,B,C" reverses ledger 1234, while "A,1234,B" has only
                        ' three fields and is skipped.
                        If objTransItem.StringData1.Length > 0 Then
                            Dim objFields As String() = objTransItem.StringData1.Split(New Char() {","c})
                            If objFields.Length > 3 Then
                                Dim lLedgerOffset As Long = EposDatabase.cUtilities.StringToLong(objFields(1))
                                ' A reference that parses to zero or below is treated as no ledger
                                ' entry, so nothing is sent.
                                If lLedgerOffset > 0 Then
                                    Dim objLedgerDeposits As New cPosLinkLedgerDepositRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                    Dim dtLedgerValueDate As Date = EposDatabase.cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
                                    Dim objLedgerDepositResult As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerDeposits.RemoveLedgerDeposit(lLedgerOffset, dtLedgerValueDate.Day, dtLedgerValueDate.Month, dtLedgerValueDate.Year, Date.Now.Hour, Date.Now.Minute, currencyCode)
                                    If objLedgerDepositResult IsNot Nothing Then
                                        If objLedgerDepositResult.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.Error Then
                                            objRet.iRetCode = eNumRetCode.ResultError
                                            objRet.szText = objLedgerDepositResult.m_szMessage
                                            objRet.szMsgBoxTitleText = cUsrTxt.Txt("Deposit Reversal Error")
                                        End If
                                    Else
                                        objRet.iRetCode = eNumRetCode.ResultError
                                        objRet.szText = objLedgerDeposits.LastException
                                        objRet.szMsgBoxTitleText = cUsrTxt.Txt("Deposit Reversal Error")
                                    End If
                                    objLedgerDeposits.Dispose()
                                    objLedgerDeposits = Nothing
                                End If
                            End If
                        End If
                    Case cMediaRec.eNumMediaTypes.eSplitTender2 'UTILITY
                        ' Utility split tenders parse StringData1 exactly as account tenders do.
                        ' They also reuse the "Deposit Reversal Error" title.
                        If objTransItem.StringData1.Length > 0 Then
                            Dim objFields As String() = objTransItem.StringData1.Split(New Char() {","c})
                            If objFields.Length > 3 Then
                                Dim lLedgerOffset As Long = EposDatabase.cUtilities.StringToLong(objFields(1))
                                If lLedgerOffset > 0 Then
                                    Dim objLedgerDeposits As New cPosLinkLedgerDepositRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                    Dim dtLedgerValueDate As Date = EposDatabase.cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
                                    Dim objLedgerDepositResult As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerDeposits.RemoveLedgerDeposit(lLedgerOffset, dtLedgerValueDate.Day, dtLedgerValueDate.Month, dtLedgerValueDate.Year, Date.Now.Hour, Date.Now.Minute, currencyCode)
                                    If objLedgerDepositResult IsNot Nothing Then
                                        If objLedgerDepositResult.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.Error Then
                                            objRet.iRetCode = eNumRetCode.ResultError
                                            objRet.szText = objLedgerDepositResult.m_szMessage
                                            objRet.szMsgBoxTitleText = cUsrTxt.Txt("Deposit Reversal Error")
                                        End If
                                    Else
                                        objRet.iRetCode = eNumRetCode.ResultError
                                        objRet.szText = objLedgerDeposits.LastException
                                        objRet.szMsgBoxTitleText = cUsrTxt.Txt("Deposit Reversal Error")
                                    End If
                                    objLedgerDeposits.Dispose()
                                    objLedgerDeposits = Nothing
                                End If
                            End If
                        End If
                    Case cMediaRec.eNumMediaTypes.eGammaGiftCard
                        ' Gamma gift card media cannot be reversed here, so the correction is
                        ' always refused with an error.
                        objRet.iRetCode = eNumRetCode.ResultError
                        objRet.szText = cUsrTxt.Txt("Unable to correct gamma giftcard")
                    Case cMediaRec.eNumMediaTypes.eGuestVoucher
                        ReverseGuestVoucher(objTransItem, eCorrectMethod, objRet, bUnattended, objThisEcr)
                    ' Other sales groups need no external reversal at this stage.
                    Case Else
                        ' Do Nothing
                End Select

                ' 2021-02-19 Moved from the inside of GiftCard above
                If objRet.iRetCode = 0 AndAlso objTransItem.EmployeeMedia = True Then
                    ReverseEmployeeCash(objTransItem, eCorrectMethod, objRet, bUnattended, objCurrentClerk, objTransItem.EmployeeCardNoUsed)
                End If
                ' ==================================================================================
                Select Case objTransItem.CardTypeUsed
                    Case cTransItem.eCardType.eLoyaltyCard
                        ' A zero-value loyalty line skips the points call.
                        If objTransItem.TotalValue <> 0 Then
                            ' The line value is negated before being sent, so a TotalValue of 12.5
                            ' asks for -12.5 points and -12.5 asks for 12.5.
                            Dim nRedeemPoints As Double = objTransItem.TotalValue * -1
                            Dim objRedeemResult As cRedeemLoyaltyPointsResult = RedeemStockLinkLoyaltyPoints(nRedeemPoints, objTrans, bUnattended, True)
                            ' Only the error flag and text of the redeem result feed into objRet.
                            If objRedeemResult.m_bError Then
                                objRet.iRetCode = eNumRetCode.ResultError
                                objRet.szText = objRedeemResult.m_szError
                            Else
                                Dim nPointsUsed As Double = objRedeemResult.m_iPointsUsed
                            End If
                        End If
                    Case cTransItem.eCardType.eToggleGiftCard
                        ReverseToggleGiftCard(objTransItem, eCorrectMethod, objRet, bUnattended, objThisEcr)
                    Case cTransItem.eCardType.eComoCoupon
                        ReverseComo(objTransItem, eCorrectMethod, objRet, bUnattended)
                    Case cTransItem.eCardType.eYoyo
                        ReverseYOYO(objThisEcr, objJournal, objTransItem, eCorrectMethod, objRet, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    Case cTransItem.eCardType.eDidix
                        ' Didix reversal is attempted only when the line carries a transaction
                        ' reference.
                        If objTransItem.TransactionRef.Length > 0 Then
                            Dim objData As String() = objTransItem.TransactionRef.Split(New Char() {":"c})
                            Dim strTransactionID As String = String.Empty
                            Dim strLineID As String = String.Empty
                            If objData.Length = 2 Then
                                strTransactionID = objData(0)
                                strLineID = objData(1)
                            End If
                            ' Defaulting to the first button lets unattended corrections proceed
                            ' with no prompt. Attended tills are asked only for eCancelItem; other
                            ' correction types go ahead.
                            Dim eOK As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                            If Not bUnattended Then
                                If eCorrectMethod = cTransItem.eCorrectionType.eCancelItem Then
                                    eOK = SafeShowMsgBox(cUsrTxt.Txt("Cancel Didix Transaction"), cUsrTxt.Txt("Cancel This Item With Didix ?"), 10, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                Else
                                    eOK = frmPopupBase.eButtonSelected.eButton1
                                End If
                            End If
                            If eOK = frmPopupBase.eButtonSelected.eButton1 Then
                                Dim objCardServer As New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName,
                                                                           cGlobalOptions.GetOption.WebServicePassword, objThisEcr.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL,
                                                                           cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)
                                ' The reversal sends the line value and the clerk who sold the
                                ' item together with the parsed IDs. Customer and extra reference
                                ' fields are sent empty.
                                Dim objReverseResult As SoapApis.GiftCardReference.cPartnerReverseTransactionResult = objCardServer.PartnerReverseTransaction(CStr(objTransItem.CardNoUsed), String.Empty, SoapApis.GiftCardReference.eNumPartnerType.eDidix, objTransItem.TotalValue, objTransItem.ClerkSoldItem, String.Empty, strTransactionID, strLineID)
                                If objReverseResult IsNot Nothing Then
                                    If objReverseResult.m_bError Then
                                        objRet.iRetCode = eNumRetCode.ResultError
                                        objRet.szText = objReverseResult.m_szError
                                        ' The card number is masked before being placed in the
                                        ' dialog title.
                                        objRet.szMsgBoxTitleText = cUsrTxt.Txt("Didix Error Card #1", EposDatabase.cUtilities.MaskCard(objTransItem.CardNoUsed))
                                    End If
                                Else
                                    objRet.iRetCode = eNumRetCode.ResultError
                                    objRet.szText = objCardServer.LastException
                                    objRet.szMsgBoxTitleText = cUsrTxt.Txt("Didix Error Card #1", EposDatabase.cUtilities.MaskCard(objTransItem.CardNoUsed))
                                End If
                                ' The card server is disposed whether or not the reversal
                                ' succeeded. A declined prompt never creates it.
                                objCardServer.Dispose()
                                objCardServer = Nothing
                            End If
                        End If
                    Case cTransItem.eCardType.eVoucher
                        ' Plain vouchers and Givex cards are reversed by their own helpers, which
                        ' receive the shared result struct.
                        ReverseVoucher(objTransItem, eCorrectMethod, objRet, bUnattended)
                    Case cTransItem.eCardType.eGivex
                        ReverseGivex(objTransItem, eCorrectMethod, objRet, bUnattended)
                End Select
            ' Other line types need no work before correction and return OK.
            Case Else
                ' do nothing
        End Select
        ' The caller receives the accumulated result. When several steps failed, it shows
        ' whichever one wrote last.
        Return objRet
    End Function

End Class
