' Redeems a scanned web voucher code against the current sale through one of two remote voucher
' services, Passbook or StockLink. Each function first asks the service what the code maps to: a
' record type, a local record offset and a value. It looks that record up in the local media,
' adjustment or PLU cache and applies it through the engine's own handlers (HandleMediaButton,
' AddMedia, Adjustment_KeyAction or SellPlu). Only after that local step succeeds does it post the
' redemption with cWebVoucherRedeem.DoRedeem. When the validate-only flag is set, the local step
' still runs but the post is skipped. Both functions report through a cRedeemVoucherResult whose
' return code and texts the caller displays.
Imports System.Threading
Imports System.Printing
Imports CustomControl.KeyboardControl
Imports EposDatabase.FunctionFlags.cSendChits
Imports EposDatabase.cQualifierRec
Imports CustomControl
Imports EposDatabase.ePayAs
Imports PosLink.EngineEnums.eLineType
Imports PosLink.EngineEnums.eType
Imports PosLink.EngineEnums.eNumRetCode

Partial Public Class cEposEngine
  Inherits cEngineBase


#Region "Voucher Process Functions"

  ''' <summary>
  ''' Passbook redemption. The service answer must pass, in order, these checks: it is not Nothing,
  ''' it has no error flag, its type is above 0, its offset is above 0 and its value is non-zero.
  ''' Only then is the type dispatched, with 1 as media, 2 as adjustment and 3 as PLU. Each failed
  ''' check produces its own message under the "PassBook Voucher Error" title. The service client is
  ''' disposed before returning whenever a URL was configured.
  ''' </summary>
  Private Function RedeemWebVoucherPassbook(ByRef objJournal As CustomJournal, _
                                          ByRef objFromKeyboard As KeyboardControl, _
                                          ByRef objTrans As EposDatabase.cTransaction, _
                                          ByVal szVoucherCode As String, _
                                          ByVal bFromMacro As Boolean, _
                                          ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                          ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                          ByRef objRearForm As frmRearScreen, _
                                          ByVal bUnattended As Boolean, _
                                          ByVal lCustomerNo As Long, _
                                          ByVal arrItems() As cWebVoucherRedeem.cLineItems, _
                                          ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                          ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                          ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                          ByVal objThisEcr As EposDatabase.cECRRec, _
                                          ByVal bValidateOnly As Boolean) As cRedeemVoucherResult
    Dim objVoucherResult As New cRedeemVoucherResult
    ' The Passbook interface record is read from the application path. An empty URL means Passbook
    ' is not configured, and the function falls through to the "No URL Configured" error without
    ' contacting any service.
    Dim objPassbookInterface As EposDatabase.cInterfaces.cPassBookInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePassBook, mainModule.gblOptions.szAppPath)
    If objPassbookInterface.URL.Length > 0 Then
      Dim objPassbook As New cPassBookVouchers(objThisEcr, mainModule.gblOptions.szAppPath, objPassbookInterface.URL, objPassbookInterface.TimeOut, mainModule.gblOptions.objProxyDetails)
      Dim objResult As SoapApis.PassBookReference.cVoucherResult
      ' The sale total is taken once, before any voucher line is added. It is sent to the service
      ' as the transaction amount and later caps the media value.
      Dim decTransAmt As Decimal = objTrans.SaleTotal(False, False)
      ' Hour and minute are captured before the service call, so every DoRedeem post below reports
      ' the time the voucher was scanned, not the time it was posted.
      Dim iHours As Integer = Date.Now.Hour
      Dim iMins As Integer = Date.Now.Minute
      ' The clerk security record is used only by SellPlu in the PLU case.
      Dim objClerkSecurity As EposDatabase.cClerkSecurityRec = New EposDatabase.cClerkSecurity().GetClerkSecurity(objCurrentClerk, objThisEcr)
      ' The decimal sale total is converted to Double because the service call and the later media
      ' handling work in Double.
      objResult = objPassbook.RedeemVoucher(szVoucherCode, False, Convert.ToDouble(decTransAmt), EposDatabase.cGlobalOptions.GetOption.LocationCode, objThisEcr.EcrNo, objCurrentClerk.ClerkID)
      ' A Nothing result means the call itself failed. The client's LastException text is then
      ' reported instead of a service message.
      If objResult IsNot Nothing Then
        If objResult.m_bError = False Then
          ' The type selects which local cache the offset is looked up in. A zero or negative
          ' type, or a zero or negative offset, is rejected before any local record is touched.
          If objResult.m_iType > 0 Then
            If objResult.m_lOffset > 0 Then
              Dim dblValue As Double = objResult.m_dValue
              Dim objRet As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
              objRet.szText = String.Empty
              ' Only an exact zero value is rejected here. The value then flows unchanged into the
              ' adjustment and PLU cases, and it is capped and optionally edited in the media
              ' case.
              If dblValue <> 0 Then
                Select Case objResult.m_iType
                  Case 1 'Media Voucher
                    Dim objMedia As EposDatabase.cMediaRec = New EposDatabase.cMedia().FindCache(objResult.m_lOffset)
                    If objMedia IsNot Nothing Then
                      ' A media voucher cannot tender more than the sale total. For example, a
                      ' 20.00 voucher on a 12.50 sale offers 12.50.
                      If Convert.ToDouble(decTransAmt) < dblValue Then
                        dblValue = Convert.ToDouble(decTransAmt)
                      End If
                      ' On an attended till the operator may change the amount, starting from the
                      ' capped value. Cancelling the dialog sets the value to 0, which ends at the
                      ' bare error result below with no message text.
                      If bUnattended = False Then
                        Dim objEntry As frmEntry = New frmEntry("Enter Value Of Voucher To Redeem", EposDatabase.cMagCardConfig.eNumCardTypes.eMagCard, 6, False, False, String.Empty)
                        objEntry.DecimalPlaces = 2
                        objEntry.SetValue(dblValue)
                        objEntry.ShowDialog(m_ObjBaseForm)
                        If objEntry.DialogResult = System.Windows.Forms.DialogResult.OK Then
                          dblValue = objEntry.ReturnValue
                        Else
                          dblValue = 0.0
                        End If
                        objEntry.Dispose()
                      End If
                      ' The entered amount is checked against the voucher's original value, not
                      ' the capped one. With a 20.00 voucher on a 12.50 sale, 15.00 passes this
                      ' test and 25.00 is rejected. Exit Select skips the rest of the case, and
                      ' the function then disposes the client and returns.
                      If dblValue > objResult.m_dValue Then
                        objVoucherResult.iRetCode = ResultError
                        objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Can Only Redeem UpTo #1", New String() {FormatVal(objResult.m_dValue)})
                        Exit Select
                      End If
                      If dblValue > 0 Then
                        Dim bShowOperatorID As Boolean = True
                        ' The operator ID prompt is suppressed when redeeming from the payment
                        ' screen.
                        If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                          bShowOperatorID = False
                        End If
                        ' The voucher is tendered as the media record named by the offset. The
                        ' Passbook voucher system and the voucher code are passed through with the
                        ' amount.
                        objRet = HandleMediaButton(objJournal, objTrans, objResult.m_lOffset, objFromKeyboard, dblValue, bFromMacro, String.Empty, EposDatabase.cKeyboardWedge.ReaderTypes.eNone, bShowOperatorID, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, objRearDisplay, objSalesBroadcast, objCCTVDevice, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.ePassbook, szVoucherCode, objThisEcr)
                        If objRet.iRetCode = ResultOK Then
                          ' In validate-only mode a successful tender ends the case here, and
                          ' nothing is posted to the service.
                          If bValidateOnly Then
                            Exit Select
                          End If
                          Dim objVoucher As cWebVoucherRedeem = New cWebVoucherRedeem
                          ' The post carries the amount actually tendered, which may be lower than
                          ' the voucher value. An internet failure and a service-side error both
                          ' turn into an error result that carries the post's error text.
                          Dim objPostResults As cWebVoucherRedeem.cDoRedeemResult = objVoucher.DoRedeem(EposDatabase.cGlobalOptions.GetOption.CompanyCode, szVoucherCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, dblValue, objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHours, iMins, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.ePassbook)
                          If objPostResults.m_bInternetError Then
                            objVoucherResult.iRetCode = ResultError
                            objVoucherResult.szText = objPostResults.m_szError
                            Exit Select
                          End If
                          If objPostResults.m_bError Then
                            objVoucherResult.iRetCode = ResultError
                            objVoucherResult.szText = objPostResults.m_szError
                            Exit Select
                          End If
                        Else
                          objVoucherResult.iRetCode = ResultError
                          objVoucherResult.szText = objRet.szText
                          Exit Select
                        End If
                      Else
                        objVoucherResult.iRetCode = ResultError
                        Exit Select
                      End If
                    Else
                      ' An unknown media offset is reported under the Passbook error title with
                      ' the offset number in the message.
                      objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Media #1 Not Found", New String() {objResult.m_lOffset})
                    End If
                  Case 2 'Adjustment
                    ' In the adjustment case the amount posted is the service value as returned,
                    ' since no entry dialog or sale-total cap applies here.
                    Dim objAdjustment As EposDatabase.cAdjustmentRec = New EposDatabase.cAdjustments().FindCache(objResult.m_lOffset)
                    If objAdjustment IsNot Nothing Then
                      Dim objAdjustmentResult As EposDatabase.cTransaction.cAdjustmentResult = Nothing
                      ' Adjustment_KeyAction fills objAdjustmentResult through its ByRef
                      ' parameter. The line is flagged as a web-voucher line reward for the
                      ' Passbook system, and the voucher code is passed through.
                      objRet = Adjustment_KeyAction(objJournal, objTrans, objResult.m_lOffset, objFromKeyboard, bFromMacro, szVoucherCode, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.ePassbook, objKeyEventArgs, objRearForm, bUnattended, objAdjustmentResult, False, EposDatabase.cTransItem.enumAdjustmentRewardType.WebVoucher_LineReward, 1, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                      If objRet.iRetCode = ResultOK Then
                        ' The post happens only when the handler returned an adjustment result and
                        ' the call is not validate-only. Otherwise the case ends with whatever
                        ' code objVoucherResult already holds.
                        If objAdjustmentResult IsNot Nothing AndAlso bValidateOnly = False Then
                          Dim objVoucher As cWebVoucherRedeem = New cWebVoucherRedeem
                          Dim objPostResults As cWebVoucherRedeem.cDoRedeemResult = objVoucher.DoRedeem(EposDatabase.cGlobalOptions.GetOption.CompanyCode, szVoucherCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, dblValue, objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHours, iMins, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.ePassbook)
                          If objPostResults.m_bInternetError Then
                            objVoucherResult.iRetCode = ResultError
                            objVoucherResult.szText = objPostResults.m_szError
                            Exit Select
                          End If
                          If objPostResults.m_bError Then
                            objVoucherResult.iRetCode = ResultError
                            objVoucherResult.szText = objPostResults.m_szError
                            Exit Select
                          End If
                        End If
                      Else
                        objVoucherResult.iRetCode = ResultError
                        objVoucherResult.szText = objRet.szText
                        objvoucherResult.szMsgBoxTitleText = objRet.szMsgBoxTitleText
                        Exit Select
                      End If
                    Else
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Adjustment #1 Not Found", New String() {objResult.m_lOffset})
                    End If
                  Case 3 'PLU Redemption
                    Dim objPlu As EposDatabase.cPluRec = New EposDatabase.cPlu().FindCache(objResult.m_lOffset)
                    If objPlu IsNot Nothing Then
                      ' One unit of the PLU is sold, with the service value passed along with the
                      ' record. The call runs under the clerk security fetched earlier.
                      Dim objResult1 As cSellPLUResult = SellPlu(objJournal, objTrans, 1.0, objPlu, dblValue, Nothing, String.Empty, False, True, 0, False, -1, -1, 0.0, -1, String.Empty, False, True, 0, 0, String.Empty, False, 0, 0, False, _
                                                                 objCurrentClerk, objKeyEventArgs, False, objRearForm, bUnattended, objThisEcr.EcrLocation, 0, String.Empty, objClerkSecurity, True, objFromKeyboard, _
                                                                 EposDatabase.cTransItem.eAddSource.Manual, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, String.Empty, 0, True, Nothing)
                      ' A sale that produced no transaction line is turned into an error in
                      ' objRet, so the single test below handles both outcomes.
                      If objResult1.m_objTransItem Is Nothing Then
                        objRet.iRetCode = ResultError
                        objRet.szText = objResult1.m_szError
                      End If
                      ' A successful sale is posted unless only validating. The post uses the same
                      ' service value that was passed to SellPlu.
                      If objRet.iRetCode = ResultOK Then
                        If bValidateOnly Then
                          Exit Select
                        End If
                        Dim objVoucher As cWebVoucherRedeem = New cWebVoucherRedeem
                        Dim objPostResults As cWebVoucherRedeem.cDoRedeemResult = objVoucher.DoRedeem(EposDatabase.cGlobalOptions.GetOption.CompanyCode, szVoucherCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, dblValue, objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHours, iMins, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.ePassbook)
                        If objPostResults.m_bInternetError Then
                          objVoucherResult.iRetCode = ResultError
                          objVoucherResult.szText = objPostResults.m_szError
                          Exit Select
                        End If
                        If objPostResults.m_bError Then
                          objVoucherResult.iRetCode = ResultError
                          objVoucherResult.szText = objPostResults.m_szError
                          Exit Select
                        End If
                      Else
                        objVoucherResult.iRetCode = ResultError
                        objVoucherResult.szText = objRet.szText
                        Exit Select
                      End If
                    Else
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("PLU #1 Not Found", New String() {objResult.m_lOffset})
                    End If
                  ' Any type other than 1, 2 or 3 is rejected and the type number is shown in the
                  ' message.
                  Case Else
                    objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
                    objVoucherResult.iRetCode = ResultError
                    objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Unsupported Voucher Type #1", New String() {objResult.m_iType})
                End Select
              Else
                objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
                objVoucherResult.iRetCode = ResultError
                objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Voucher Has No Value")
              End If
            Else
              objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
              objVoucherResult.iRetCode = ResultError
              objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("No Offset For Voucher Type #1", New String() {objResult.m_iType})
            End If
          Else
            objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
            objVoucherResult.iRetCode = ResultError
            objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("No Voucher Type Provided")
          End If
        Else
          objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
          objVoucherResult.iRetCode = ResultError
          objVoucherResult.szText = objResult.m_szErrorText
        End If
      Else
        objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
        objVoucherResult.iRetCode = ResultError
        objVoucherResult.szText = objPassbook.LastException
      End If
      ' The service client is disposed on every path that created it, whichever branch above ran.
      objPassbook.Dispose()
      objPassbook = Nothing
    Else
      objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("PassBook Voucher Error")
      objVoucherResult.iRetCode = ResultError
      objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("No URL Configured In Interfaces")
    End If
    Return objVoucherResult
  End Function

  ''' <summary>
  ''' StockLink redemption. The configured loyalty web service is asked to use the code, and the
  ''' offset type it returns chooses between adjustment, media and PLU handling. Unlike the Passbook
  ''' path, media is tendered directly at the service value with no entry dialog. Adjustment
  ''' discount lines are handed back in m_arrDiscLines, and successful posts stamp the resulting
  ''' lines with the redemption ID the service returns.
  ''' </summary>
  Private Function RedeemWebVoucherStockLink(ByRef objJournal As CustomJournal, _
                                             ByRef objFromKeyboard As KeyboardControl, _
                                             ByRef objTrans As EposDatabase.cTransaction, _
                                             ByVal szVoucherCode As String, _
                                             ByVal bFromMacro As Boolean, _
                                             ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                             ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                             ByRef objRearForm As frmRearScreen, _
                                             ByVal bUnattended As Boolean, _
                                             ByVal lCustomerNo As Long, _
                                             ByVal arrItems() As cWebVoucherRedeem.cLineItems, _
                                             ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                             ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                             ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                             ByVal objThisEcr As EposDatabase.cECRRec, _
                                             ByVal bValidateonly As Boolean, _
                                             ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes) As cRedeemVoucherResult

    Dim objVoucherResult As New cRedeemVoucherResult

    ' A key-args object is created when none was passed, because the media case reads
    ' SecurityClerkOverride from it. Since the parameter is ByRef, the caller receives the new
    ' object.
    If objKeyEventArgs Is Nothing Then objKeyEventArgs = New PosLinkKeyEventArgs

    ' The voucher system is set before any check, so even an error result tells the caller it came
    ' from StockLink.
    objVoucherResult.m_eVoucherSystem = EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eStockLink

    ' A URL of five characters or fewer is treated as not configured.
    If EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 5 Then

      Dim objAdj As EposDatabase.cAdjustments = New EposDatabase.cAdjustments()
      Dim objRet As KEYRETURN_STRUCT

      ' The request client is built from the global company and location codes, the web service
      ' credentials, the licence info, the version string and the proxy settings.
      Dim objPoslnkVouchers As cPosLinkVoucherRequests = New cPosLinkVoucherRequests(objThisEcr, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

      Dim iHours As Integer = Date.Now.Hour
      Dim iMins As Integer = Date.Now.Minute
      Dim objClerkSecurity As EposDatabase.cClerkSecurityRec = New EposDatabase.cClerkSecurity().GetClerkSecurity(objCurrentClerk, objThisEcr)

      ' The business date, customer number and scan time go to the service along with the code.
      ' The same hour and minute are reused in the post.
      Dim objOnUseResult As SoapApis.PosLinkVouchersReference.cOnUseVoucherResult = objPoslnkVouchers.UseVoucherCode(szVoucherCode, objThisEcr.BusinessDate, lCustomerNo, iHours, iMins, False, False)

      If objOnUseResult IsNot Nothing Then

        If Not objOnUseResult.m_bError Then
          ' A zero or negative offset is rejected with the adjustment message whatever the offset
          ' type is.
          If objOnUseResult.m_lOffset > 0 Then

            Select Case objOnUseResult.m_eOffsetType

      '######################################################### ADJUSTMENTS

              Case SoapApis.PosLinkVouchersReference.eVoucherOffsetType.eAdjustment

                ' The cache lookup only confirms that the adjustment exists. Adjustment_KeyAction
                ' does the actual work using the offset.
                If objAdj.FindCache(objOnUseResult.m_lOffset) IsNot Nothing Then

                  Dim objAdjustmentResult As EposDatabase.cTransaction.cAdjustmentResult = Nothing

                  objRet = Adjustment_KeyAction(objJournal, objTrans, objOnUseResult.m_lOffset, objFromKeyboard, bFromMacro, szVoucherCode, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eStockLink, objKeyEventArgs, objRearForm, bUnattended, objAdjustmentResult, False, EposDatabase.cTransItem.enumAdjustmentRewardType.WebVoucher_LineReward, 1, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)

                  If objRet.iRetCode = ResultOK Then
                    If objAdjustmentResult IsNot Nothing Then

                      ' The adjustment lines are copied into the result for the caller. An
                      ' adjustment that produced no lines counts as a failure, and the offset is
                      ' named in the message.
                      If objAdjustmentResult.AdjustmentLines.Count > 0 Then
                        Dim objTransItem As EposDatabase.cTransItem
                        For Each objTransItem In objAdjustmentResult.AdjustmentLines
                          objVoucherResult.m_arrDiscLines.Add(objTransItem)
                        Next
                      Else
                        objVoucherResult.iRetCode = ResultError
                        objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Failed To Apply Adjustment #1", New String() {objOnUseResult.m_lOffset})
                      End If

                    Else
                      objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("No Adjustment")
                      objVoucherResult.iRetCode = ResultError
                    End If

                    ' Posting is skipped when only validating, when the lines check above failed,
                    ' or when no adjustment result came back.
                    If bValidateonly OrElse objVoucherResult.iRetCode <> ResultOK OrElse objAdjustmentResult Is Nothing Then
                      Exit Select
                    End If

                    Dim objVoucher As cWebVoucherRedeem = New cWebVoucherRedeem
                    ' The post uses AdjustmentGiven, the amount actually applied to the sale,
                    ' rather than a value from the service.
                    Dim objPostResults As cWebVoucherRedeem.cDoRedeemResult = objVoucher.DoRedeem(EposDatabase.cGlobalOptions.GetOption.CompanyCode, szVoucherCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, objAdjustmentResult.AdjustmentGiven, objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHours, iMins, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eStockLink)
                    If objPostResults.m_bInternetError Then
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = objPostResults.m_szError
                      Exit Select
                    End If
                    If objPostResults.m_bError Then
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = objPostResults.m_szError
                      Exit Select
                    End If
                    ' Each discount line is stamped with the ID the post returned, so the lines on
                    ' the sale carry that redemption ID.
                    For Each objTransItem As EposDatabase.cTransItem In objVoucherResult.m_arrDiscLines
                      objTransItem.TransactionRef = objPostResults.m_szID
                    Next
                    Exit Select
                  Else
                    objVoucherResult.iRetCode = ResultError
                    objVoucherResult.szText = objRet.szText
                    objVoucherResult.szMsgBoxTitleText = objRet.szMsgBoxTitleText
                    Exit Select
                  End If

                Else
                  objVoucherResult.iRetCode = ResultError
                  objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Adjustment #1 Invalid For Voucher", New String() {objOnUseResult.m_lOffset})
                  Exit Select
                End If

      '######################################################### MEDIA

              Case SoapApis.PosLinkVouchersReference.eVoucherOffsetType.eMedia
                Dim objMedia As EposDatabase.cMediaRec = New EposDatabase.cMedia().FindCache(objOnUseResult.m_lOffset)
                If objMedia IsNot Nothing Then
                  ' A media voucher with a zero or negative value is rejected with no message
                  ' text.
                  If objOnUseResult.m_dVal > 0 Then
                    ' The current media sequence number is read and passed to AddMedia along with
                    ' the other tender details.
                    Dim lSeqNo As Long = objTrans.MediaSeqNo
                    ' The full service value is tendered in the base currency, with no cap against
                    ' the sale total. The call is flagged with the StockLink system and the
                    ' voucher code, and the override clerk is taken from the key args.
                    Dim objTransItem As EposDatabase.cTransItem = objTrans.AddMedia(objJournal, CurrencySymbolFormatted, objMedia, Convert.ToDouble(objOnUseResult.m_dVal), _
                                                                                    objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, _
                                                                                    0, String.Empty, 0, objCCTVDevice, Date.MinValue, String.Empty, _
                                                                                    lSeqNo, String.Empty, String.Empty, String.Empty, 0, 0, 0, _
                                                                                    objKeyEventArgs.SecurityClerkOverride, String.Empty, 1, False, _
                                                                                    objThisEcr.EcrLocation, 0, EposDatabase.cTransItem.eAddSource.Manual, _
                                                                                    String.Empty, String.Empty, 0, String.Empty, 0, 0, _
                                                                                    EposDatabase.cKeyboardWedge.ReaderTypes.eNone, String.Empty, _
                                                                                    BaseCurrency, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eStockLink, szVoucherCode, String.Empty, "", _
                                                                                    Date.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                    If objTransItem IsNot Nothing Then
                      ' The return code is set explicitly here, so the check below depends only on
                      ' whether AddMedia returned a line.
                      objVoucherResult.iRetCode = ResultOK
                      objVoucherResult.szText = ""
                    Else
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = "Failed To Add Media"
                    End If
                    If objVoucherResult.iRetCode <> ResultOK OrElse bValidateonly Then
                      Exit Select
                    End If
                    Dim objVoucher As cWebVoucherRedeem = New cWebVoucherRedeem
                    Dim objPostResults As cWebVoucherRedeem.cDoRedeemResult = objVoucher.DoRedeem(EposDatabase.cGlobalOptions.GetOption.CompanyCode, szVoucherCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, Convert.ToDouble(objOnUseResult.m_dVal), objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHours, iMins, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eStockLink)
                    If objPostResults.m_bInternetError Then
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = objPostResults.m_szError
                      Exit Select
                    End If
                    If objPostResults.m_bError Then
                      objVoucherResult.iRetCode = ResultError
                      objVoucherResult.szText = objPostResults.m_szError
                      Exit Select
                    End If
                    ' After a successful post, the media line is stamped with the redemption ID
                    ' and marked as a web-voucher line reward.
                    If objTransItem Is Nothing Then Exit Select
                    objTransItem.TransactionRef = objPostResults.m_szID
                    objTransItem.AdjustmentRewardType = EposDatabase.cTransItem.enumAdjustmentRewardType.WebVoucher_LineReward
                  Else
                    objVoucherResult.iRetCode = ResultError
                    Exit Select
                  End If
                Else
                  objVoucherResult.iRetCode = ResultError
                  objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Media #1 Not Found", New String() {objOnUseResult.m_lOffset})
                End If

      '######################################################### PLUS

              Case SoapApis.PosLinkVouchersReference.eVoucherOffsetType.ePLU
                Dim objPlu As EposDatabase.cPluRec = New EposDatabase.cPlu().FindCache(objOnUseResult.m_lOffset)
                If objPlu IsNot Nothing Then
                  ' One unit of the PLU is sold, with the service value passed along with the
                  ' record.
                  Dim objResult As cSellPLUResult = SellPlu(objJournal, objTrans, 1.0, objPlu, objOnUseResult.m_dVal, Nothing, String.Empty, False, True, 0, False, -1, -1, 0.0, -1, String.Empty, False, True, 0, 0, String.Empty, False, 0, 0, False, _
                                                            objCurrentClerk, objKeyEventArgs, False, objRearForm, bUnattended, objThisEcr.EcrLocation, 0, String.Empty, objClerkSecurity, True, objFromKeyboard, _
                                                            EposDatabase.cTransItem.eAddSource.Manual, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, String.Empty, 0, True, Nothing)
                  If objResult.m_objTransItem Is Nothing Then
                    objVoucherResult.iRetCode = ResultError
                    objVoucherResult.szText = objResult.m_szError
                  End If
                  ' The result code is only set to an error at 383 in this case. This test
                  ' therefore skips the post when the sale failed or when only validating.
                  If objVoucherResult.iRetCode <> ResultOK OrElse bValidateonly Then
                    Exit Select
                  End If
                  Dim objVoucher As cWebVoucherRedeem = New cWebVoucherRedeem
                  Dim objPostResults As cWebVoucherRedeem.cDoRedeemResult = objVoucher.DoRedeem(EposDatabase.cGlobalOptions.GetOption.CompanyCode, szVoucherCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, Convert.ToDouble(objOnUseResult.m_dVal), objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHours, iMins, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eStockLink)
                  If objPostResults.m_bInternetError Then
                    objVoucherResult.iRetCode = ResultError
                    objVoucherResult.szText = objPostResults.m_szError
                    Exit Select
                  End If
                  If objPostResults.m_bError Then
                    objVoucherResult.iRetCode = ResultError
                    objVoucherResult.szText = objPostResults.m_szError
                    Exit Select
                  End If
                  ' After posting, the PLU line gets the redemption ID, the StockLink voucher
                  ' system and the line-reward type. The media case passes the voucher system to
                  ' AddMedia instead of setting it afterwards.
                  If objResult.m_objTransItem Is Nothing Then Exit Select
                  objResult.m_objTransItem.TransactionRef = objPostResults.m_szID
                  objResult.m_objTransItem.VoucherSystem = EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eStockLink
                  objResult.m_objTransItem.AdjustmentRewardType = EposDatabase.cTransItem.enumAdjustmentRewardType.WebVoucher_LineReward
                Else
                  objVoucherResult.iRetCode = ResultError
                  objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("PLU #1 Not Found", New String() {objOnUseResult.m_lOffset})
                End If
              ' Offset types other than adjustment, media or PLU are rejected.
              Case Else
                objVoucherResult.iRetCode = ResultError
                objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Invalid Voucher Offset Type")
                Exit Select
            End Select

          Else
            objVoucherResult.iRetCode = ResultError
            objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("Adjustment Invalid For Voucher")
          End If

        Else
          objVoucherResult.iRetCode = ResultError
          ' The service's own error text is passed through unchanged.
          objVoucherResult.szText = objOnUseResult.m_szError
        End If

      Else
        objVoucherResult.iRetCode = ResultError
        ' A Nothing result means the request failed, and the client's LastException text is
        ' reported instead.
        objVoucherResult.szText = objPoslnkVouchers.LastException
      End If

      ' The request client is disposed on every path that created it.
      objPoslnkVouchers.Dispose()
      objPoslnkVouchers = Nothing

    Else
      ' Only the missing-URL error sets a dialog title in the StockLink path; the other StockLink
      ' errors leave the title as it was.
      objvoucherResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("StockLink Voucher Error")
      objVoucherResult.iRetCode = ResultError
      objVoucherResult.szText = EposDatabase.cUsrTxt.Txt("No LoyaltyWebService URL Configured In Interfaces")
    End If

    Return objVoucherResult

  End Function

#End Region 'Voucher Process Functions

End Class
