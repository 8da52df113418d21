' Redeems a web voucher against one of four external voucher services and turns it into an
' adjustment on the current transaction. All four provider functions follow the same path. Each
' reads that provider's interface settings and fails at once if no URL is configured. It then asks
' the service whether the voucher is valid and applies an adjustment through Adjustment_KeyAction.
' Unless bValidateOnly is set, it confirms the redemption through cWebVoucherRedeem.DoRedeem. The
' functions differ in how the validity check is made (a hand-built SOAP envelope, a dedicated
' request client, or an HTTP POST with a JSON reply) and in where the adjustment number comes
' from. The outcome travels back in a cRedeemVoucherResult whose iRetCode stays eNumRetCode.OK
' only while every step succeeds, with szText and szMsgBoxTitleText carrying any failure message.
Imports System.Threading
Imports EposDatabase
Imports EposWebComms
Imports EposDatabase.Extensions
Imports EposDatabase.cRedeemWebVoucher
Imports CustomControl.KeyboardControl
Imports PosLink.frmPopupBase
Imports CustomControl.RoundedListview
Imports PosLink.EngineEnums
Imports EposDatabase.cCBReportingFixedLine
Imports Newtonsoft.Json
Imports CustomControl
Imports EposDatabase.cInterfaces
Imports EposDatabase.cTransItem


Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Redeem Web Voucher"

    ''' <summary>
    ''' Validates the voucher with a SOAP checkOffer call and applies the adjustment numbered
    ''' lAdjustmentNo as supplied by the caller. Unless bValidateOnly is set, it then confirms the
    ''' redemption with DoRedeem, using the voucher code itself as the identifier. A network failure
    ''' at validation can be overridden by the operator, and that choice decides how a later network
    ''' failure at confirmation is handled.
    ''' </summary>
    Private Function RedeemWebVoucherRippleEffect(ByRef objJournal As CustomControl.CustomJournal,
                                        ByRef objFromKeyboard As CustomControl.KeyboardControl,
                                        ByRef objTrans As EposDatabase.cTransaction,
                                        ByVal szVoucherCode As String,
                                        ByVal bFromMacro As Boolean,
                                        ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                        ByRef objRearForm As CustomControl.frmRearScreen,
                                        ByVal bUnattended As Boolean,
                                        ByVal szLocation As String,
                                        ByVal szCompanyCode As String,
                                        ByVal iTerminalNo As Integer,
                                        ByVal lAdjustmentNo As Long,
                                        ByVal lCustomerNo As Long,
                                        ByVal arrItems As cWebVoucherRedeem.cLineItems(),
                                        ByVal objRearDisplay As EposDatabase.cRearDisplay,
                                        ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
                                        ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                        ByVal objThisEcr As EposDatabase.cECRRec,
                                        ByVal bValidateOnly As Boolean) As cRedeemVoucherResult



        ' Interface settings are loaded fresh from the application path on every call; only URL
        ' and TimeOut are used by this method.
        Dim objInterface As EposDatabase.cInterfaces.cRippleEffectInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.RippleEffect, gblOptions.szAppPath)

        ' The steps below write iRetCode only on failure, so the success path depends on a new
        ' result reading as eNumRetCode.OK.
        Dim objRetVal As New cRedeemVoucherResult

        ' An empty URL returns before any request object is used, with a title set so the caller
        ' can show a boxed error.
        If objInterface.URL.Length = 0 Then
            objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("RippleEffect Voucher Error")
            objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetVal.szText = cUsrTxt.Txt("No URL Configured In Interfaces")
            Return objRetVal
        End If

        Dim szXML As String = String.Empty
        Dim szAuditResponse As String = String.Empty
        Dim szResponse As String = String.Empty
        Dim objWebRequestResult As cWebRequest.cWebRequestResult
        Dim objWebRequest As New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)

        Dim m_szAuthKey As String = "YOUR_RIPPLEEFFECT_API_KEY"
        ' Set to True only when the operator chooses to apply the offer despite a network failure
        ' during validation; it later turns a confirmation network failure into a failed-voucher
        ' file instead of an error.
        Dim bFailSafe As Boolean = False

        ' Hour and minute are captured before any web call and passed to DoRedeem later, so
        ' timeouts during validation do not shift the reported time.
        Dim iHour As Integer = Date.Now.Hour
        Dim iMin As Integer = Date.Now.Minute

        ' The envelope is built by concatenation, with the configured service URL also serving as
        ' the ns1 namespace; apiKey, offerCode and costCentre are the only fields sent.
        szXML = String.Empty
        szXML += "<?xml version=""1.0"" encoding=""UTF-8""?>"
        szXML += "<SOAP-ENV:Envelope xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:ns1=""" & objInterface.URL & """ xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:SOAP-ENC=""http://schemas.xmlsoap.org/soap/encoding/"" SOAP-ENV:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/"">"
        szXML += "<SOAP-ENV:Body>"
        szXML += "<ns1:checkOffer>"
        szXML += "<apiKey xsi:type=""xsd:string"">" & m_szAuthKey & "</apiKey>"
        szXML += "<offerCode xsi:type=""xsd:string"">" & szVoucherCode & "</offerCode>"
        szXML += "<costCentre xsi:type=""xsd:string"">" & szLocation & "</costCentre>"
        szXML += "</ns1:checkOffer>"
        szXML += "</SOAP-ENV:Body>"
        szXML += "</SOAP-ENV:Envelope>"

        ' TimeOut from the interface settings is in seconds and governs the SendSOAPAction call
        ' below.
        objWebRequest.TimeOutSeconds = objInterface.TimeOut
        objWebRequestResult = objWebRequest.SendSOAPAction(objInterface.URL, szXML)

        ' Any outcome other than eError counts as reaching the service, and the answer is then
        ' read from the checkOfferResponse element of the reply XML.
        If objWebRequestResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            'stage 1 will query the discount record for given user, and can be used to verify the voucher.Here no discount is applied to the bill, that is handled by the stage 2 process
            szResponse = cUtilities.GetXMLValue(objWebRequestResult.m_objXML, "ns1:checkOfferResponse")
            ' The comparison is case-insensitive, so "ok" passes. Any other text becomes the error
            ' message as it stands; for example, a reply of "Offer expired" yields ResultError
            ' with szText "Offer expired".
            If szResponse.ToUpper() <> "OK" Then
                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetVal.szText = szResponse
                objRetVal.bResetFunctionBarPage = False
            End If

        Else
            ' Only the network error text is logged; a rejected offer from the service is not
            ' logged here.
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.RippleEffect, "Stage1: " & objWebRequestResult.m_szError)
            Dim szError As String = objWebRequestResult.m_szError

            ' The popup waits up to 30 seconds with eButton2 as the default. Only an explicit
            ' eButton1 lets the sale continue, and any other result rejects the voucher with empty
            ' text.
            If bUnattended = False Then
                Dim eResult As frmPopupBase.eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Internet Error"), objWebRequestResult.m_szError, 30, cUsrTxt.Txt("OK and the offer will still be applied"), cUsrTxt.Txt("Cancel and the offer won’t be applied"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                If eResult <> frmPopupBase.eButtonSelected.eButton1 Then
                    objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetVal.szText = String.Empty
                    objRetVal.bResetFunctionBarPage = False
                Else
                    bFailSafe = True
                End If
            Else
                ' An unattended terminal cannot ask, so a network failure during validation always
                ' rejects the voucher here.
                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetVal.szText = String.Empty
                objRetVal.bResetFunctionBarPage = False
            End If
        End If

        ' Stage 2 runs only if neither the service reply nor the network handling above set an
        ' error.
        If objRetVal.iRetCode = EngineEnums.eNumRetCode.OK Then

            Dim objAdjustmentResult As EposDatabase.cTransaction.cAdjustmentResult = Nothing
            ' objAdjustmentResult starts as Nothing and is read afterwards, so this call is
            ' expected to fill it. If it stays Nothing, no redemption is attempted and the result
            ' still reads OK.
            Dim objAdjustResult As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, lAdjustmentNo, objFromKeyboard, bFromMacro, szVoucherCode, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.RippleEffect, objKeyEventArgs, objRearForm, bUnattended, objAdjustmentResult, False, EposDatabase.cTransItem.enumAdjustmentRewardType.ePercentDiscount, 1, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)

            ' A return code of 0 means the adjustment was applied; any other code and its text are
            ' passed straight back to the caller.
            If objAdjustResult.iRetCode = 0 Then
                If objAdjustmentResult IsNot Nothing Then

                    ' With bValidateOnly the adjustment stays on the transaction but the service
                    ' is not told the voucher was used.
                    If Not bValidateOnly Then
                        'Adjust the adjustment value given
                        Dim objRedeem As New cWebVoucherRedeem
                        ' AdjustmentGiven from the adjustment result is the value reported to the
                        ' service, together with terminal, clerk, customer, business date, the
                        ' captured time and the line items.
                        Dim objRedeemResult As cWebVoucherRedeem.cDoRedeemResult = objRedeem.DoRedeem(cGlobalOptions.GetOption.CompanyCode,
                                                     szVoucherCode,
                                                     cGlobalOptions.GetOption.LocationCode,
                                                     objAdjustmentResult.AdjustmentGiven,
                                                     objThisEcr.EcrNo,
                                                     objCurrentClerk.ClerkID,
                                                     lCustomerNo,
                                                     objThisEcr.BusinessDate,
                                                     iHour,
                                                     iMin,
                                                     False, objTrans.LoyaltyCardNo,
                                                     objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.RippleEffect)

                        ' Network failures and service rejections are told apart. For example, if
                        ' validation failed on the network and the operator chose OK, a second
                        ' network failure here is written to the failed-voucher file and the
                        ' result stays OK. If validation had succeeded, bFailSafe is False and the
                        ' same failure returns ResultError.
                        If objRedeemResult.m_bInternetError = True Then
                            If bFailSafe Then
                                cWebVoucherRedeem.CreateFailedVoucherFile(szVoucherCode, objCurrentClerk.ClerkID, objCurrentClerk.Description, objThisEcr.BusinessDate, lCustomerNo, lAdjustmentNo, objAdjustmentResult.AdjustmentGiven, objTrans.LoyaltyCardNo, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.RippleEffect)

                            Else
                                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRetVal.szText = objRedeemResult.m_szError
                            End If

                        Else

                            ' The adjustment added by Adjustment_KeyAction is not removed in this
                            ' method; the caller sees only the error code and the service's
                            ' message.
                            If objRedeemResult.m_bError = True Then
                                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRetVal.szText = objRedeemResult.m_szError
                            End If
                        End If
                    End If

                End If
            Else
                objRetVal.iRetCode = objAdjustResult.iRetCode
                objRetVal.szText = objAdjustResult.szText
            End If
        End If

        Return objRetVal
    End Function

    ''' <summary>
    ''' Validates the voucher through a cAtreemoRequests client, which supplies the adjustment
    ''' number, the customer ID and a redemption ID. The adjustment is applied and its lines are
    ''' stamped with that customer. Unless bValidateOnly is set, it confirms with DoRedeem using the
    ''' redemption ID. Any failure after a successful check reverses the voucher with the service,
    ''' and the client is disposed before returning.
    ''' </summary>
    Private Function RedeemWebVoucherAtreemo(ByRef objJournal As CustomControl.CustomJournal,
                                        ByRef objFromKeyboard As CustomControl.KeyboardControl,
                                        ByRef objTrans As EposDatabase.cTransaction,
                                        ByVal szVoucherCode As String, ByVal bFromMacro As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen,
                                        ByVal bUnattended As Boolean, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal iTerminalNo As Integer, ByVal lAdjustmentNo As Long, ByRef lCustomerNo As Long,
                                        arrItems() As cWebVoucherRedeem.cLineItems, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bValidateOnly As Boolean) As cRedeemVoucherResult

        Dim objRetVal As New cRedeemVoucherResult


        ' Besides URL and TimeOut, these settings supply the credentials, LocationID and BrandId
        ' used by the request client.
        Dim objInterface As EposDatabase.cInterfaces.cAtreeMoInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.Atreemo, gblOptions.szAppPath)

        If objInterface.URL.Length = 0 Then
            objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("Atreemo Voucher Error")
            objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetVal.szText = cUsrTxt.Txt("No URL Configured In Interfaces")
            Return objRetVal
        End If


        ' Every path past the URL check reaches the Dispose call at the end of this method, unless
        ' an exception escapes.
        Dim objAtreemo As New cAtreemoRequests(objThisEcr, gblOptions.szAppPath,
                                            objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode,
                                            cGlobalOptions.GetOption.CompanyCode, objInterface.UserName, objInterface.Password, gblOptions.szVersionString, objInterface.LocationID)

        Dim bFailSafe As Boolean = False

        Dim iHour As Integer = Date.Now.Hour
        Dim iMin As Integer = Date.Now.Minute
        ' There is no operator prompt in this path; any m_bError ends the attempt with the
        ' service's error text.
        Dim objCheckVoucherResult As cAtreemoRequests.cCheckVoucherResult = objAtreemo.CheckVoucher(szVoucherCode, objInterface.BrandId)

        ' ReverseVoucher sits inside the Else branch, so a voucher that failed its check is never
        ' reversed.
        If objCheckVoucherResult.m_bError = True Then
            objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetVal.szText = objCheckVoucherResult.m_szError
            objRetVal.bResetFunctionBarPage = False
        Else

            Dim objAdjustmentResult As EposDatabase.cTransaction.cAdjustmentResult = Nothing
            ' The adjustment number comes from the check result, not from the lAdjustmentNo
            ' parameter; a value of 0 or less ends in "No Adjustment Number" and a reversal.
            If objCheckVoucherResult.m_lAdjustmentNo > 0 Then

                ' lCustomerNo is passed ByRef, so the caller receives the voucher's customer ID
                ' even if a later step fails.
                lCustomerNo = objCheckVoucherResult.m_lCustomerID

                ' Passes 0 in the argument position after the reward type, where the other
                ' providers pass 1.
                Dim objAdjustResult As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, objCheckVoucherResult.m_lAdjustmentNo, objFromKeyboard, bFromMacro, szVoucherCode, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo, objKeyEventArgs, objRearForm, bUnattended, objAdjustmentResult, False, EposDatabase.cTransItem.enumAdjustmentRewardType.ePercentDiscount, 0, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                ' The code and text are copied at once, so an adjustment failure reaches the
                ' reversal check below.
                objRetVal.iRetCode = objAdjustResult.iRetCode
                objRetVal.szText = objAdjustResult.szText
                If objRetVal.iRetCode = 0 Then
                    If objAdjustmentResult IsNot Nothing Then
                        If objAdjustmentResult.AdjustmentLines IsNot Nothing Then
                            ' Each adjustment line carries the customer number taken from the
                            ' voucher check.
                            For Each oTransItem As EposDatabase.cTransItem In objAdjustmentResult.AdjustmentLines
                                oTransItem.CustomerNo = lCustomerNo
                            Next oTransItem
                        End If

                        If Not bValidateOnly Then

                            'lets call the voucher redemption API to remove the number of uses
                            Dim objRedeem As New cWebVoucherRedeem
                            Dim objRedeemResult As cWebVoucherRedeem.cDoRedeemResult
                            ' The redemption ID from the check result, not the voucher code,
                            ' identifies this redemption to DoRedeem.
                            objRedeemResult = objRedeem.DoRedeem(cGlobalOptions.GetOption.CompanyCode, objCheckVoucherResult.m_szRedemptionID, cGlobalOptions.GetOption.LocationCode, objAdjustmentResult.AdjustmentGiven, objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHour, iMin, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo)
                            If objRedeemResult.m_bInternetError = True Then
                                If bFailSafe Then
                                    cWebVoucherRedeem.CreateFailedVoucherFile(szVoucherCode, objCurrentClerk.ClerkID, objCurrentClerk.Description, objThisEcr.BusinessDate, lCustomerNo, lAdjustmentNo, objAdjustmentResult.AdjustmentGiven, objTrans.LoyaltyCardNo, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo)
                                Else
                                    objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("Atreemo Voucher Error")
                                    objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objRetVal.szText = objRedeemResult.m_szError
                                End If

                            Else

                                If objRedeemResult.m_bError Then
                                    objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("Atreemo Voucher Error")
                                    objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objRetVal.szText = objRedeemResult.m_szError
                                End If
                            End If
                        End If
                    End If

                End If

            Else

                objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("Atreemo Voucher Error")
                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetVal.szText = cUsrTxt.Txt("No Adjustment Number")

            End If

            ' Any non-OK result after a successful check reverses the voucher: a missing
            ' adjustment number, an adjustment refused by Adjustment_KeyAction, or a failed
            ' redemption. A successful validate-only call is not reversed.
            If objRetVal.iRetCode <> eNumRetCode.OK Then
                objAtreemo.ReverseVoucher(szVoucherCode)
            End If

        End If

        ' Disposal happens after any reversal, so the client is still live when ReverseVoucher
        ' runs.
        objAtreemo.Dispose()
        objAtreemo = Nothing

        Return objRetVal

    End Function

    ''' <summary>
    ''' Validates the voucher through a cHugggRequests client, which returns a list of adjustment
    ''' codes and an ID for the voucher. Codes are resolved against the adjustment cache, and one
    ''' adjustment is chosen, by the operator if several match. After the adjustment is applied,
    ''' unless bValidateOnly is set, it confirms with DoRedeem using that ID and writes the returned
    ''' transaction ID onto the adjustment lines.
    ''' </summary>
    Private Function RedeemWebVoucherHuggg(ByRef objJournal As CustomControl.CustomJournal,
                                        ByRef objFromKeyboard As CustomControl.KeyboardControl,
                                        ByRef objTrans As EposDatabase.cTransaction,
                                        ByVal szVoucherCode As String, ByVal bFromMacro As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen,
                                        ByVal bUnattended As Boolean, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal iTerminalNo As Integer, ByVal lAdjustmentNo As Long, ByVal lCustomerNo As Long, arrItems() As cWebVoucherRedeem.cLineItems, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bValidateOnly As Boolean) As cRedeemVoucherResult

        Dim objRetVal As New cRedeemVoucherResult

        ' These settings supply a client ID and secret, a location ID and a user name and
        ' password, in addition to URL and TimeOut.
        Dim objInterface As EposDatabase.cInterfaces.cHugggInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.Huggg, gblOptions.szAppPath)

        If objInterface.URL.Length = 0 Then
            objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("Huggg Voucher Error")
            objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetVal.szText = cUsrTxt.Txt("No URL Configured In Interfaces")
            Return objRetVal
        End If


        Dim objHuggg As New cHugggRequests(objThisEcr, gblOptions.szAppPath,
                                            objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode,
                                            cGlobalOptions.GetOption.CompanyCode, objInterface.ClientID, objInterface.ClientSecret, objInterface.LocationID, objInterface.UserName, objInterface.Password, gblOptions.szVersionString)

        Dim bFailSafe As Boolean = False

        Dim iHour As Integer = Date.Now.Hour
        Dim iMin As Integer = Date.Now.Minute
        Dim objCheckVoucherResult As cHugggRequests.cCheckVoucherResult = objHuggg.CheckVoucher(szVoucherCode)

        If objCheckVoucherResult.m_bError = True Then
            objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetVal.szText = objCheckVoucherResult.m_szError
            objRetVal.bResetFunctionBarPage = False

        Else

            Dim objAdjustmentResult As EposDatabase.cTransaction.cAdjustmentResult = Nothing

            ' Holds only the adjustment records found in the cache, so codes that resolve to
            ' nothing never reach the selection step.
            Dim arrAdjustments As New ArrayList
            Dim objAdjustment As EposDatabase.cAdjustmentsItem = Nothing

            ' A missing list and an empty list both end in "No Adjustment Codes".
            If objCheckVoucherResult.m_arrAdjustmentCodes IsNot Nothing Then
                If objCheckVoucherResult.m_arrAdjustmentCodes.Count > 0 Then

                    For Each szAdjustmentNo As String In objCheckVoucherResult.m_arrAdjustmentCodes
                        ' A code that parses to 0 or less fails the whole attempt, but the loop
                        ' goes on collecting the rest. For example, codes {"12","0"} collect
                        ' adjustment 12, set "Invalid Adjustment Code", and nothing is applied.
                        Dim lAdjustment As Long = cUtilities.StringToLong(szAdjustmentNo)
                        If lAdjustment > 0 Then
                            ' Codes with no cached record are skipped without an error. If none
                            ' are found, the empty list produces "No Adjustment Codes" further
                            ' down.
                            objAdjustment = New EposDatabase.cAdjustments().FindCache(lAdjustment)
                            If objAdjustment IsNot Nothing Then
                                arrAdjustments.Add(objAdjustment)
                            End If
                        Else
                            objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetVal.szText = "Invalid Adjustment Code"
                        End If
                    Next
                Else
                    objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetVal.szText = "No Adjustment Codes"
                End If

            Else
                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetVal.szText = "No Adjustment Codes"
            End If


            If objRetVal.iRetCode = EngineEnums.eNumRetCode.OK Then

                ' A single match is applied without prompting.
                If arrAdjustments.Count > 0 Then
                    'Choose adjustment
                    If arrAdjustments.Count = 1 Then
                        objAdjustment = arrAdjustments(0)
                    Else
                        ' With several matches on an attended terminal, the operator picks one
                        ' from a list showing adjustment number and description.
                        If bUnattended = False Then
                            Dim objList As New frmListSelection
                            objList.AddCol(1, "XXXXXX", "Code")
                            objList.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                            objList.ShowHeaders = True

                            For Each objAdjustment In arrAdjustments
                                Dim objItem As New RoundedListViewItem
                                objItem.ItemData = objAdjustment
                                objItem.SetItem(1, 1, objAdjustment.m_lAdjustMentNo)
                                objItem.SetItem(2, 1, objAdjustment.Description(False))
                                objList.AddItem(objItem)

                            Next

                            ' The dialog is modal over the base form and is disposed whether or
                            ' not a choice was made.
                            objList.ShowDialog(m_ObjBaseForm)
                            If objList.DialogResult = DialogResult.OK Then
                                objAdjustment = objList.SelectedItem
                            Else
                                ' Cancelling the list rejects the voucher; no message text is set
                                ' here.
                                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If
                            objList.Dispose()
                            objList = Nothing

                        End If
                    End If

                    If objRetVal.iRetCode = eNumRetCode.OK Then
                        If objAdjustment IsNot Nothing Then
                            ' Applies the chosen record's adjustment number; the lAdjustmentNo
                            ' parameter plays no part in which adjustment is used.
                            Dim objAdjustResult As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, objAdjustment.m_lAdjustMentNo, objFromKeyboard, bFromMacro, szVoucherCode, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Huggg, objKeyEventArgs, objRearForm, bUnattended, objAdjustmentResult, False, EposDatabase.cTransItem.enumAdjustmentRewardType.ePercentDiscount, 1, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                            objRetVal.iRetCode = objAdjustResult.iRetCode
                            objRetVal.szText = objAdjustResult.szText

                        End If
                    End If
                Else
                    objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetVal.szText = cUsrTxt.Txt("No Adjustment Codes")
                End If
            End If

            ' Confirmation is attempted only when the adjustment was applied and its result was
            ' returned.
            If objRetVal.iRetCode = eNumRetCode.OK Then
                If objAdjustmentResult IsNot Nothing Then

                    If Not bValidateOnly Then

                        'Confirm transaction with Huggg by calling voucher redemption API
                        Dim objRedeem As New cWebVoucherRedeem
                        Dim objRedeemResult As cWebVoucherRedeem.cDoRedeemResult
                        ' The ID from the check result, not the voucher code, identifies this
                        ' redemption to DoRedeem.
                        objRedeemResult = objRedeem.DoRedeem(cGlobalOptions.GetOption.CompanyCode, objCheckVoucherResult.m_szHuggID, cGlobalOptions.GetOption.LocationCode, objAdjustmentResult.AdjustmentGiven, objThisEcr.EcrNo, objCurrentClerk.ClerkID, lCustomerNo, objThisEcr.BusinessDate, iHour, iMin, False, objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Huggg)

                        ' A network failure or a service rejection here returns an error with this
                        ' provider's title; the applied adjustment is not undone in this method.
                        If objRedeemResult.m_bInternetError = True Then

                            If bFailSafe Then
                                cWebVoucherRedeem.CreateFailedVoucherFile(szVoucherCode, objCurrentClerk.ClerkID, objCurrentClerk.Description, objThisEcr.BusinessDate, lCustomerNo, lAdjustmentNo, objAdjustmentResult.AdjustmentGiven, objTrans.LoyaltyCardNo, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Huggg)

                            Else
                                objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("Huggg Voucher Error")
                                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRetVal.szText = objRedeemResult.m_szError
                            End If

                        Else
                            If objRedeemResult.m_bError Then
                                objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("Huggg Voucher Error")
                                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRetVal.szText = objRedeemResult.m_szError
                            Else
                                'Put Huggg transaction ID in string data 2

                                If objAdjustmentResult.AdjustmentLines IsNot Nothing Then
                                    ' The transaction ID returned by a successful redemption is
                                    ' written into StringData2 of every adjustment line, so it
                                    ' stays with the sale.
                                    For Each objLine As EposDatabase.cTransItem In objAdjustmentResult.AdjustmentLines
                                        objLine.StringData2 = objRedeemResult.m_szID
                                    Next
                                End If

                            End If
                        End If

                    End If

                End If
            End If

        End If

        Return objRetVal

    End Function

    ''' <summary>
    ''' Validates the voucher with an HTTP POST whose query string is built by FlyPayQueryString
    ''' with the action "VALIDATE", and decodes the JSON reply. A status of "OK" is required, and a
    ''' positive adjustmentCode in the reply replaces lAdjustmentNo. As in the SOAP path, a network
    ''' failure can be overridden by the operator. Otherwise the adjustment is applied and, unless
    ''' bValidateOnly is set, confirmed with DoRedeem using the voucher code.
    ''' </summary>
    Private Function RedeemWebVoucherFlyPay(ByRef objJournal As CustomControl.CustomJournal,
                                        ByRef objFromKeyboard As CustomControl.KeyboardControl,
                                        ByRef objTrans As EposDatabase.cTransaction,
                                        ByVal szVoucherCode As String, ByVal bFromMacro As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen,
                                        ByVal bUnattended As Boolean, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal iTerminalNo As Integer, ByVal lAdjustmentNo As Long, ByVal lCustomerNo As Long,
                                        arrItems() As cWebVoucherRedeem.cLineItems, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bValidateOnly As Boolean) As cRedeemVoucherResult

        Dim objRetVal As New cRedeemVoucherResult

        Dim szQuery As String = String.Empty

        Dim objWebRequest As New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
        Dim objHeaderInfo As New cWebRequest.cHeaderInfo

        Dim objInterface As EposDatabase.cInterfaces.cFLYPayInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.FlyPay, gblOptions.szAppPath)

        Dim objWebRequestResult As cWebRequest.cWebRequestResult

        If objInterface.URL.Length = 0 Then
            objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("FlyPay Voucher Error")
            objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetVal.szText = cUsrTxt.Txt("No URL Configured In Interfaces")
            Return objRetVal
        End If


        ' The API key header is added only when a key is configured; an empty key sends the
        ' request without it.
        If objInterface.APIKey.Length > 0 Then
            objHeaderInfo.AddHeader("X-Flypay-API-Key", objInterface.APIKey)
        End If

        objWebRequest.TimeOutSeconds = objInterface.TimeOut

        ' The query string is appended straight to the configured URL below, so that URL must be
        ' in a form that accepts it.
        szQuery = cWebVoucherRedeem.FlyPayQueryString(szCompanyCode, szLocation, iTerminalNo, objThisEcr.BusinessDate, szVoucherCode, False, objCurrentClerk.ClerkID, objCurrentClerk.Description, objTrans.LoyaltyCardNo, "VALIDATE", 0)

        ' Query, URL and timeout are logged before sending, so a failing request can be matched
        ' with the reply logged afterwards.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.FlyPay, "VALIDATE QUERY: " & szQuery & " URL: " & objInterface.URL & " TIMEOUT: " & objInterface.TimeOut)
        objWebRequestResult = objWebRequest.DoPostRequest(objInterface.URL & szQuery, objHeaderInfo, String.Empty, String.Empty, String.Empty)

        Dim szMessage As String = String.Empty
        Dim szID As String = String.Empty

        Dim objDecoder As cJSONDecoderEx

        Dim bFailSafe As Boolean = False

        Dim iHour As Integer = Date.Now.Hour
        Dim iMin As Integer = Date.Now.Minute

        If objWebRequestResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            'stage 1 will query the discount record for given user, and can be used to verify the voucher.Here no discount is applied to the bill, that is handled by the stage 2 process
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.FlyPay, "VALIDATE GOT: " & objWebRequestResult.m_szData)

            objDecoder = New cJSONDecoderEx(objWebRequestResult.m_szData)
            objDecoder.Decode()

            ' Unlike the SOAP path, the status check is case-sensitive: a status of "ok" is
            ' rejected with the reply's errormessage as text.
            Dim szStatus As String = objDecoder.GetString("status")

            If szStatus <> "OK" Then
                objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("FlyPay Voucher Error")
                objRetVal.szText = objDecoder.GetString("errormessage")
                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            Else
                ' Only a positive value replaces the caller's number. A reply of 0 keeps the
                ' lAdjustmentNo passed in, while 42 makes adjustment 42 the one applied. The
                ' parameter is ByVal, so the caller's copy is unchanged.
                Dim lNewAdjustmentID As Long = objDecoder.GetLong("adjustmentCode")
                If lNewAdjustmentID > 0 Then
                    lAdjustmentNo = lNewAdjustmentID
                End If
            End If

        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.FlyPay, "VALIDATE ERROR: " & objWebRequestResult.m_szError)

            ' An error reply may still carry a JSON body, so that is decoded first, falling back
            ' to the error text when the body is empty.
            Dim szResponse As String = objWebRequestResult.m_szData
            If szResponse.Length = 0 Then
                szResponse = objWebRequestResult.m_szError
            End If

            objDecoder = New cJSONDecoderEx(szResponse)
            objDecoder.Decode()
            ' The message is chosen in order: "Errormessage", then "message", then the raw error
            ' text. For example, a body of {"message":"Voucher not found"} shows "Voucher not
            ' found".
            szMessage = objDecoder.GetString("Errormessage")
            If szMessage.Length = 0 Then
                szMessage = objDecoder.GetString("message")
            End If

            If szMessage.Length = 0 Then
                szMessage = objWebRequestResult.m_szError
            End If

            ' The test is the reverse of the SOAP path: only eButton2 rejects the voucher here,
            ' and any other result, including eButton1, sets bFailSafe and lets the sale continue.
            If bUnattended = False Then
                Dim eResult As frmPopupBase.eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Internet Error"), szMessage, 30, cUsrTxt.Txt("OK and the offer will still be applied"), cUsrTxt.Txt("Cancel and the offer won’t be applied"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                If eResult = frmPopupBase.eButtonSelected.eButton2 Then
                    objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetVal.szText = String.Empty
                    objRetVal.bResetFunctionBarPage = False
                Else
                    bFailSafe = True
                End If
            Else
                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetVal.szText = String.Empty
                objRetVal.bResetFunctionBarPage = False
            End If
        End If


        ' Stage 2 runs only if validation succeeded or the operator accepted the network failure.
        If objRetVal.iRetCode = EngineEnums.eNumRetCode.OK Then

            Dim objAdjustmentResult As EposDatabase.cTransaction.cAdjustmentResult = Nothing

            Dim objAdjustResult As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, lAdjustmentNo, objFromKeyboard, bFromMacro, szVoucherCode,
                                                                           EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.FlyPay, objKeyEventArgs, objRearForm, bUnattended, objAdjustmentResult, False,
                                                                           EposDatabase.cTransItem.enumAdjustmentRewardType.ePercentDiscount, 1, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
            ' The code and text are copied at once, so an adjustment failure skips the redemption
            ' below.
            objRetVal.iRetCode = objAdjustResult.iRetCode
            objRetVal.szText = objAdjustResult.szText

            If objRetVal.iRetCode = eNumRetCode.OK Then
                If Not bValidateOnly Then
                    If objAdjustmentResult IsNot Nothing Then

                        'Adjust the adjustment value given
                        Dim objRedeem As New cWebVoucherRedeem
                        ' The voucher code itself, not a service-supplied ID, identifies this
                        ' redemption to DoRedeem.
                        Dim objRedeemResult As cWebVoucherRedeem.cDoRedeemResult = objRedeem.DoRedeem(cGlobalOptions.GetOption.CompanyCode,
                                                    szVoucherCode,
                                                    cGlobalOptions.GetOption.LocationCode,
                                                    objAdjustmentResult.AdjustmentGiven,
                                                    objThisEcr.EcrNo,
                                                    objCurrentClerk.ClerkID,
                                                    lCustomerNo,
                                                    objThisEcr.BusinessDate,
                                                    iHour,
                                                    iMin,
                                                    False,
                                                    objTrans.LoyaltyCardNo, objCurrentClerk.Description, arrItems, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.FlyPay)

                        ' bFailSafe can only be True when validation failed on the network, and
                        ' then no adjustmentCode was read from a reply. So the lAdjustmentNo
                        ' written to the failed-voucher file is always the one the caller passed
                        ' in.
                        If objRedeemResult.m_bInternetError = True Then
                            If bFailSafe Then
                                cWebVoucherRedeem.CreateFailedVoucherFile(szVoucherCode, objCurrentClerk.ClerkID, objCurrentClerk.Description, objThisEcr.BusinessDate, lCustomerNo, lAdjustmentNo, objAdjustmentResult.AdjustmentGiven, objTrans.LoyaltyCardNo, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.FlyPay)

                            Else
                                objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("FlyPay Voucher Error")
                                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRetVal.szText = objRedeemResult.m_szError
                            End If

                        Else
                            ' A service rejection returns ResultError with its message; the
                            ' adjustment already applied to the transaction is not removed in this
                            ' method.
                            If objRedeemResult.m_bError Then
                                objRetVal.szMsgBoxTitleText = cUsrTxt.Txt("FlyPay Voucher Error")
                                objRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRetVal.szText = objRedeemResult.m_szError
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return objRetVal

    End Function
#End Region

End Class
