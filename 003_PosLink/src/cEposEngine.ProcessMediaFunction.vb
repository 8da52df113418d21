' Validates and applies one payment (media) against the current transaction, then either finalises
' the sale or leaves it open as a pre-payment. ProcessMediaFunction runs its guards in order:
' transaction present, value within Decimal range, clerk allowed on this terminal, zero-balance
' rules, training and engineer restrictions, top-up services, deposit drive access, wastage
' matching and play-link final sale. It then hands the value to ProcessMediaType. If that
' succeeds, it calls ApplyMediaToTrans and CheckTopupStage2. A single cProcessMediaResult carries
' the outcome through every stage, and every guard returns early as soon as it sets an error. The
' caller's objTrans, objKeyEventArgs and eLastMediaMethod are updated by reference along the way.
#Region "Imports"

Imports CustomControl.CommonAPI
Imports EposDatabase.cUsrTxt
Imports EposDatabase
Imports System.Net.Sockets
Imports EposDatabase.cLog
Imports EposDatabase.cPMSRec
Imports PosLink.EngineEnums
Imports PosLink.EngineEnums.MSRCommand
Imports PosLink.EngineEnums.cGiftVoucherResult
Imports CustomControl.mdlCustomControls

Imports PosLink.cEngineBase
Imports Microsoft.VisualBasic.FileIO
Imports PosLink.EngineEnums.VoidOptions
Imports System.Security.Cryptography
Imports EposDatabase.cStockNetRec
Imports System.Runtime.CompilerServices
Imports CustomControl.CustomJournal
Imports EposWebComms.cWebRequest
Imports EposDatabase.cTransItem
Imports EposDatabase.FunctionFlags
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports System.Drawing.Printing
Imports PosLink.frmPopupBase
Imports System.Windows.Forms
Imports PosLink.frmCustomerAdd
Imports PosLink.frmPick
Imports EposCommsClasses.cMediaSales
Imports EposDatabase.cMediaRec
Imports EposDatabase.cTransaction
Imports EposDatabase.cMenuItem

#End Region

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Blocks most media types while the logged-in clerk is a training or engineer clerk, writing
    ''' the refusal into the caller's result rather than returning a value. Nothing happens when
    ''' there is no media record or no clerk with an ID above zero. Media types named in the first
    ''' Case group, and any type not listed at all, pass with the result untouched.
    ''' </summary>
    Private Sub CheckMediaTrainingFlags(ByRef objRetValue As cProcessMediaResult, objMediaRec As cMediaRec, ByVal objCurrentClerk As cClerkRec)
        ' 27/11/2012
        Dim szError As String = String.Empty

        ' A null media record leaves objRetValue exactly as the caller passed it in.
        If Not objMediaRec Is Nothing Then

            If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                If objCurrentClerk.TrainingClerk Then
                    szError = "In Training"
                End If

                ' Checked after the training flag, so a clerk who is both ends up with the "As
                ' Engineer" text in the message.
                If objCurrentClerk.EngineerClerk Then
                    szError = "As Engineer"
                End If
            End If


            ' An empty szError means the clerk is neither training nor engineer, so no media type
            ' is restricted.
            If szError.Length > 0 Then
                Select Case objMediaRec.MediaType

                    ' This empty branch makes cash, faults, non-VAT sale, logged payment,
                    ' pick-and-pay and multi-order media deliberately allowed for training and
                    ' engineer clerks. Without it they would fall through without an error anyway,
                    ' but listing them keeps them apart from the refused types.
                    Case eNumMediaTypes.eCash,
                                eNumMediaTypes.eFaultsModern,
                                eNumMediaTypes.eNonVatableSale,
                                eNumMediaTypes.eLoggedPayment,
                                eNumMediaTypes.ePicknPay,
                                eNumMediaTypes.eMultiOrder

                    ' Each refused type gets the same treatment: ResultError plus a translated
                    ' "Not Allowed In Training" or "Not Allowed As Engineer" message built from
                    ' szError.
                    Case eNumMediaTypes.eCard
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.ePettyCash
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eNhsVoucher
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eGiftVoucher
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eOtherCurrency
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eCardAccount
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.ePaintCard
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eWebOrders
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eAccountSale
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.ePlayLinkVoucher
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eGems
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eLexEGiftVoucher
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eSmallCoinOut
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eFoReList
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.ePoundBreakdown  ' 301112
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.ePoints
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                    Case eNumMediaTypes.eWriteOff
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = cUsrTxt.Txt("Not Allowed " & szError)

                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entry point for tendering a media against the transaction. dValue is the tendered amount,
    ''' and zero means "pay the whole remaining total". bForceAsPrePay treats any media as a
    ''' pre-payment that does not finalise the sale. eLastMediaMethod is read and updated so that
    ''' the media sequence number restarts when the tender type changes. The returned result's
    ''' iRetCode is ResultOK on success; szText carries the error or info text for the caller to
    ''' show.
    ''' </summary>
    Public Function ProcessMediaFunction(ByRef objJournal As CustomJournal, ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objMediaRec As cMediaRec, _
                                    ByVal dValue As Double, ByVal bFromPaymentScreen As Boolean, ByVal szSwipeNo As String, _
                                    ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes, _
                                    ByVal lCIDTotal As Long, ByVal bForceAsPrePay As Boolean, ByRef objTrans As cTransaction, _
                                    ByVal objClerkSecurity As cClerkSecurityRec, ByVal bManualValueEntry As Boolean, ByRef objCurrentClerk As cClerkRec, _
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, _
                                    ByVal iMediaQty As Integer, _
                                    ByRef eLastMediaMethod As eNumMediaTypes, ByVal objBaseForm As frmBase, _
                                    ByVal bPaymentFromWebOrder As Boolean, ByVal lEcrlocation As Long, ByRef objFromKeyboard As KeyboardControl, _
                                    ByVal bFromMacro As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, _
                                    ByRef objCCTVDevice As cCCTVDevice, ByVal bFromVoid As Boolean, ByVal bIgnoreKPKVSending As Boolean, _
                                    ByVal eFromSource As cTransItem.eAddSource, _
                                    ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem, _
                                    ByVal szVoucherCode As String) As cProcessMediaResult

        ' This result object is what every early-return guard below fills in. It is replaced
        ' wholesale by ProcessMediaType's result later on.
        Dim objRetValue As New cProcessMediaResult


        ' Callers may pass Nothing. A fresh instance is created so the later override logic and
        ' downstream calls can write SecurityClerkOverride without null checks, and the caller
        ' receives it back by reference.
        If objKeyEventArgs Is Nothing Then
            objKeyEventArgs = New PosLinkKeyEventArgs
        End If


        ' These running totals start at zero. They are only passed into CalcPay_Sale_Change in the
        ' pre-pay "finalise now?" check near the end.
        Dim dbBalance, dbOldBalance, dbPayValue, dbChangeGiven As Decimal
        dbBalance = 0
        dbOldBalance = 0
        dbPayValue = 0
        dbChangeGiven = 0

        Dim objMediaItem As EposDatabase.cMediaRec = Nothing

        ' Set when a zero value is auto-filled from the transaction total. It is passed on to
        ' ProcessMediaType, ProcessMediaFinal and HandleTopUpServices.
        Dim bAutoTotalise As Boolean = False


        ' All text fields start empty so a caller showing szText or szMsgBoxTitleText after an OK
        ' result does not display anything stale.
        objRetValue.iRetCode = eNumRetCode.ResultOK
        objRetValue.szText = String.Empty
        objRetValue.szReference = String.Empty
        objRetValue.szJournalText = String.Empty
        objRetValue.szMsgBoxTitleText = String.Empty

        ' Without a transaction there is nothing to pay against, so this is the first guard.
        If objTrans Is Nothing Then
            objRetValue.iRetCode = eNumRetCode.ResultError
            objRetValue.szText = NoTransaction
            Return objRetValue
        End If


        Dim bOverLimitation As Boolean = False

        ' CDec throws when the Double lies outside the Decimal range or is not a number. This
        ' probe turns such input into a friendly "Over Limitation" error before later CDec
        ' conversions of dValue could throw.
        Try
            Dim dTemp As Decimal = CDec(dValue)

        Catch ex As Exception
            bOverLimitation = True

        End Try

        If bOverLimitation Then
            objRetValue.iRetCode = eNumRetCode.ResultError
            objRetValue.szText = cUsrTxt.Txt("Over Limitation")
            Return objRetValue
        End If

        ' 25/08/2013 Only allow clerk to take payments on the specified terminal number
        If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.PaymentOnlyOnECR > 0 AndAlso objCurrentClerk.PaymentOnlyOnECR <> objThisEcr.EcrNo Then
            ' A clerk with PaymentOnlyOnECR above zero is tied to that terminal number. For
            ' example, a value of 3 on terminal 5 produces this error, while 0 means no
            ' restriction. objThisEcr is dereferenced here whenever the clerk has a restriction.
            objRetValue.szMsgBoxTitleText = cUsrTxt.Txt("Clerk Payment Error Clerk #1", New String() {CStr(objCurrentClerk.ClerkID)})
            objRetValue.iRetCode = eNumRetCode.ResultError
            objRetValue.szText = cUsrTxt.Txt("You Are Only Allowed To Take Payments On Terminal") & ": " & CStr(objCurrentClerk.PaymentOnlyOnECR)
            Return objRetValue
        End If


        ' The remaining total is rounded to pennies once and reused for the auto-value and
        ' zero-balance checks below. For example, 12.345 becomes 12.35 with .NET's default
        ' banker's rounding at the midpoint, or 12.34 if the stored double is slightly below the
        ' midpoint.
        Dim dTotalToPay As Double = Math.Round(objTrans.TotalToPay, 2)

        ' 18/03/2013
        If dValue = 0 Then
            ' A zero tender means "pay everything due". For example, TotalToPay 24.99 with a zero
            ' keyed value makes dValue 24.99 before any media-specific adjustment.
            dValue = dTotalToPay
            ' 010413
            bAutoTotalise = True
            If Not objMediaRec Is Nothing Then
                ' 15/04/2011 Other Cuurency : Exchange Rate
                If objMediaRec.OtherCurrency = True Then
                    If objMediaRec.m_dExchRate <> 0 Then
                        ' A foreign-currency media converts the home-currency total into its own
                        ' currency. For example, 10.00 due at an exchange rate of 1.25 becomes
                        ' 8.00. A zero rate leaves the home amount unconverted rather than
                        ' dividing by zero.
                        dValue = dTotalToPay / objMediaRec.m_dExchRate
                    End If

                    dValue = Math.Round(dValue, 2)
                End If

                ' The media's own rounding rule is applied to the auto-filled amount, with the
                ' sale's negative flag passed in so the rule can treat refund-style totals
                ' accordingly. A keyed, non-zero value skips this rounding.
                dValue = Convert.ToDouble(objMediaRec.HandleRounding(CDec(dValue), 0, objTrans.NegativeTypeSale))
            End If
        End If

        ' Negative-type sales always carry a negative tender. For example, a keyed 15.00 becomes
        ' -15.00, while an already negative value is left as it is.
        If objTrans.NegativeTypeSale = True Then
            If dValue > 0 Then
                dValue = dValue * -1
            End If
        End If

        ' 120314
        Dim dTotalKeepings As Decimal = 0D
        ' Everything up to finalisation depends on a media record. When objMediaRec is Nothing,
        ' this whole block is skipped and the result stays OK, so control goes straight to the
        ' finalise section below.
        If Not objMediaRec Is Nothing Then

            ' 24/02/2011 Check for change of media type and if so reset the media seq no
            ' ======================================================================================
            If eLastMediaMethod <> objMediaRec.MediaType Then
                ' The sequence number is reset only when it has advanced past zero.
                ' eLastMediaMethod is ByRef, so the caller remembers the new type for the next
                ' tender.
                If objTrans.MediaSeqNo > 0 Then
                    objTrans.ResetMediaSeqNo()
                End If

                eLastMediaMethod = objMediaRec.MediaType
            End If

            ' 06/01/2011
            ' ======================================================================================
            Dim bPrePayMedia As Boolean = objMediaRec.PrePayMedia ' 21/11/2006

            ' A forced pre-pay overrides the media's own setting, which also means the
            ' zero-balance checks below are skipped for it.
            If bForceAsPrePay Then bPrePayMedia = True

            ' 06/11/2006
            ' ======================================================================================
            If bPrePayMedia = False Then
                ' Zero-balance rules apply only to finalising media, with clerk security present,
                ' on a transaction that was not recalled.
                If Not objClerkSecurity Is Nothing Then


                    If Not objTrans.RecalledTransaction Then
                        Dim bAllowZeroBalance As Boolean = True

                        ' This repeats the null test made just above, so bAllowZeroBalance always
                        ' takes the clerk's setting here.
                        If Not objClerkSecurity Is Nothing Then
                            bAllowZeroBalance = objClerkSecurity.m_bAllowZeroBalanceSale
                        End If

                        ' 07/11/2006
                        ' ======================================================================================
                        If objMediaRec.m_bZeroBalanceOnly = True Then

                            ' A media flagged zero-balance-only rejects any non-zero total. The
                            ' error does not return immediately; the code skips the next block
                            ' because iRetCode is no longer OK, and the error is returned at the
                            ' check after CheckMediaTrainingFlags.
                            If dTotalToPay <> 0 Then
                                objRetValue.iRetCode = eNumRetCode.ResultError
                                objRetValue.szText = cUsrTxt.Txt("Zero Balance Sale Only For This Media")
                            End If

                        End If

                        If objRetValue.iRetCode = eNumRetCode.ResultOK Then

                            ' A zero total with a clerk who may not ring zero-balance sales needs
                            ' either a refusal or a supervisor override.
                            If dTotalToPay = 0 And bAllowZeroBalance = False Then
                                If Not objClerkSecurity Is Nothing Then

                                    Dim bZeroBalanceSaleAllowedOverride As Boolean = False
                                    Dim eCmd As eButtonSelected

                                    ' When attended, the operator chooses between OK (refuse) and
                                    ' Override, with OK preselected. When unattended, no dialog
                                    ' can be shown, so the refusal is forced as if OK had been
                                    ' pressed.
                                    If bUnattended = False Then
                                        eCmd = SafeShowMsgBox(Txt("Error"), Txt("Zero Balance Transaction Not Allowed For Clerk"), 30, Txt("OK"), Txt("Override"), String.Empty, String.Empty, eButtonSelected.eButton1)
                                    Else
                                        eCmd = eButtonSelected.eButton1

                                        objRetValue.iRetCode = eNumRetCode.ResultError
                                        objRetValue.szText = Txt("Zero Balance Transaction Not Allowed For Clerk")
                                    End If

                                    If eCmd = eButtonSelected.eButton1 Then
                                        objRetValue.iRetCode = eNumRetCode.ResultError
                                    Else
                                        ' The override prompts for another clerk's credentials. If
                                        ' that clerk's security allows zero-balance sales, their
                                        ' ID is recorded on the key event args so the sale can be
                                        ' attributed to the override.
                                        Dim objClerkOveride As cClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, String.Empty, bUnattended, objTrans, False)

                                        If Not objClerkOveride.m_objClerkSecurity Is Nothing Then
                                            bZeroBalanceSaleAllowedOverride = objClerkOveride.m_objClerkSecurity.m_bAllowZeroBalanceSale
                                            If bZeroBalanceSaleAllowedOverride Then objKeyEventArgs.SecurityClerkOverride = objClerkOveride.m_lClerkUsed
                                        End If

                                        If bZeroBalanceSaleAllowedOverride = False Then
                                            ' On a failed override the function bar page is kept
                                            ' rather than reset, so the operator stays where they
                                            ' were.
                                            objRetValue.bResetFunctionBarPage = False
                                            objRetValue.iRetCode = eNumRetCode.ResultError
                                            objRetValue.szText = Txt("Zero Balance Transaction Not Allowed For Clerk")
                                        End If
                                    End If
                                Else
                                    objRetValue.iRetCode = eNumRetCode.ResultError
                                    objRetValue.szText = Txt("Zero Balance Transaction Not Allowed For Clerk")
                                End If

                                ' Every refusal path in this zero-balance branch leaves the result
                                ' non-OK, so this single return covers all of them.
                                If objRetValue.iRetCode <> eNumRetCode.ResultOK Then Return objRetValue
                            End If

                            ' 010406 Allow Refunds
                            If objTrans.RefundFlags.IsRefund = False Then
                                ' 09/11/2006
                                ' ======================================================================================
                                If dTotalToPay = 0 And objMediaRec.m_bAllowZeroBalanceSale = False Then
                                    ' Separate from the clerk rule: the media itself can forbid
                                    ' zero-balance sales. This check is bypassed for refunds, so a
                                    ' zero refund can still be tendered to such a media.
                                    objRetValue.iRetCode = eNumRetCode.ResultError
                                    objRetValue.szText = Txt("Zero Balance Transaction Not Allowed For Media") & vbCrLf & objMediaRec.Description
                                    Return objRetValue
                                End If
                            End If

                        End If
                    End If
                End If
            End If

            ' 25/04/2007
            Dim lDepositsCount As Integer = 0
            ' These counters are passed into HandleTopUpServices. The deposit count then decides
            ' whether the remote stock database drive must be reachable.
            Dim lTopUpsCount As Integer = 0
            Dim lConnectionsCount As Integer = 0

            ' 07/06/2013
            Dim objCardResult As cMediaCardResult = New cMediaCardResult

            ' The card result is seeded with the reader type and the final signed value. It
            ' travels through ProcessMediaType and ApplyMediaToTrans to collect the guest name,
            ' auth code and journal text.
            objCardResult.m_eReaderType = eReaderType
            objCardResult.m_dValue = dValue
            objCardResult.m_szGuestName = String.Empty
            objCardResult.m_szCardRedeemedOn = String.Empty
            objCardResult.m_szJournalText = String.Empty
            objCardResult.m_szAuthCode = String.Empty

            ' 30/03/2007
            If objMediaRec.MediaType = eNumMediaTypes.eOtherCurrency Then
                ' Foreign-currency media count as a deposit, so a currency tender always triggers
                ' the remote drive check below.
                lDepositsCount += 1
            End If

            ' This also surfaces any error left pending from the zero-balance-only check above,
            ' because the return after it tests iRetCode regardless of which step set it.
            CheckMediaTrainingFlags(objRetValue, objMediaRec, objCurrentClerk)
            If objRetValue.iRetCode <> eNumRetCode.ResultOK Then Return objRetValue

            ' 26/04/2007
            ' ======================================================================================
            ' ======================================================================================

            Dim objKeyRet As KEYRETURN_STRUCT
            ' Top-up services run before any value is taken, so a failed top-up stops the tender
            ' before ProcessMediaType touches the transaction.
            objKeyRet = HandleTopUpServices(objThisEcr, objJournal, objTrans, _
                                        bAutoTotalise, lDepositsCount, lTopUpsCount, lConnectionsCount, _
                                        False, objMediaRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, _
                                        objCCTVDevice)

            ' 07/06/2013
            ' 07/06/2013 Put the transaction finalising logic after the TopUp services logic
            If objKeyRet.iRetCode <> eNumRetCode.ResultOK Then
                objRetValue.iRetCode = eNumRetCode.ResultError
                objRetValue.szText = objKeyRet.szText
                Return objRetValue
            End If


            ' 25/04/2007 
            If lDepositsCount > 0 Then
                ' Deposits need the stock-link database path to be reachable. If it is not, the
                ' tender is refused before any media is applied.
                If CheckRemoteDrive(objThisEcr, cGlobalOptions.GetOption.StockLinkDataBasePath) = False Then
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = Txt("Cannot Access Remote Drive For Deposit Database")
                    Return objRetValue
                End If
            End If


            ' 20/10/2014
            If objTrans.WastageFlags.IsWastage Then
                ' Wastage transactions and write-off media must go together. A wastage transaction
                ' must finish on write-off, and write-off cannot close an ordinary sale.
                If objMediaRec.MediaType <> eNumMediaTypes.eWriteOff Then
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = Txt("You Must Finalise To Wastage Media Type")
                    Return objRetValue
                End If
            Else
                If objMediaRec.MediaType = eNumMediaTypes.eWriteOff Then
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = Txt("This Is Not A Wastage Transaction")
                    Return objRetValue
                End If
            End If


            ' 23/06/2016
            ' =========================================================================================
            Dim objKeyRetPLFinalSale As KEYRETURN_STRUCT
            ' The play-link final-sale step is the last guard before the media is processed; its
            ' failure text is passed straight back to the caller.
            objKeyRetPLFinalSale = HandlePlayLinkFinalSale(objThisEcr, objJournal, objTrans, objMediaRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)

            If objKeyRetPLFinalSale.iRetCode <> eNumRetCode.ResultOK Then
                objRetValue.iRetCode = eNumRetCode.ResultError
                objRetValue.szText = objKeyRetPLFinalSale.szText
                Return objRetValue
            End If

            ' The start and end session-log lines bracket ProcessMediaType with the media type
            ' number and transaction description, so each tender can be traced in the log.
            Log(szAppPath, eLogType.SessionLog, "ProcessMediaFunction Start: " & CInt(objMediaRec.MediaType) & " DESC: " & objMediaRec.Description & " Trans: " & objTrans.TrackDescription)

            ' 270308
            objRetValue = ProcessMediaType(objJournal, szAppPath, objThisEcr, objMediaRec, dValue, bFromPaymentScreen, szSwipeNo, _
                                            eReaderType, lCIDTotal, bForceAsPrePay, objTrans, objClerkSecurity, bManualValueEntry, objCurrentClerk, _
                                            objKeyEventArgs, objRearForm, bUnattended, iMediaQty, eLastMediaMethod, objBaseForm, _
                                            bPaymentFromWebOrder, lEcrlocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, _
                                            bFromVoid, bIgnoreKPKVSending, eFromSource, eVoucherSystem, szVoucherCode, objCardResult, bAutoTotalise, _
                                            objMediaItem, String.Empty, eRefLookupType.Description, False)

            ' The transaction is tested for null again because it is passed ByRef to
            ' ProcessMediaType.
            If Not objTrans Is Nothing Then
                Log(szAppPath, eLogType.SessionLog, "ProcessMediaFunction End: " & CInt(objMediaRec.MediaType) & " DESC: " & objMediaRec.Description & " Trans: " & objTrans.TrackDescription & " Code: " & objRetValue.iRetCode)
            Else
                Log(szAppPath, eLogType.SessionLog, "ProcessMediaFunction End: " & CInt(objMediaRec.MediaType) & " DESC: " & objMediaRec.Description & " Trans: NULL Code: " & objRetValue.iRetCode)
            End If


            ' ======================================================================================
            ' ======================================================================================

            ' 26/04/2007
            If objRetValue.iRetCode = eNumRetCode.ResultOK Then

                ' Media is only applied to the transaction after ProcessMediaType reports success.
                ' A transaction that vanished by reference during processing turns an OK into a
                ' NoTransaction error.
                If Not objTrans Is Nothing Then

                    Dim objKeyRetValue As KEYRETURN_STRUCT

                    ' 04/03/2011 VAT Code
                    ' ======================================================================================
                    ' ======================================================================================
                    ApplyMediaToTrans(objRetValue, dValue, objJournal, objMediaRec, objMediaItem, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objTrans, objCardResult, objKeyEventArgs, lCIDTotal, iMediaQty, bPaymentFromWebOrder, lEcrlocation, eFromSource, eVoucherSystem, szVoucherCode, False)

                    ' 06/03/2013
                    objKeyRetValue = CheckTopupStage2(objThisEcr, objJournal, objTrans, objRetValue.objMediaItem, objMediaRec, objCurrentClerk, objKeyEventArgs, CDec(dValue), objRearForm, bUnattended, objFromKeyboard, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    If objKeyRetValue.iRetCode <> eNumRetCode.ResultOK Then
                        ' The top-up stage-two failure text replaces the success result and
                        ' returns before the sale can be finalised.
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = objKeyRetValue.szText
                        Return objRetValue
                    End If
                Else
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = NoTransaction
                End If
            End If
        End If

        ' ======================================================================================
        ' 0 = ResultOK
        If objRetValue.iRetCode = eNumRetCode.ResultOK Then
            ' The pre-pay decision is rebuilt here because the earlier variable was scoped to the
            ' media block. This section also runs when objMediaRec is Nothing, in which case only
            ' bForceAsPrePay can make it pre-pay.
            Dim bPrePayMedia As Boolean = False

            If Not objMediaRec Is Nothing Then
                bPrePayMedia = objMediaRec.PrePayMedia
            End If

            ' ProcessMediaType's focus flag is captured so it can be put back after the finalise
            ' step updates other result fields.
            If bForceAsPrePay Then bPrePayMedia = True

            ' 270308
            Dim bMakeFormFocus As Boolean = objRetValue.bMakeFormFocus

            ' 29/11/2014 
            ' TotalToPay Remaining Method
            ' =========================================================================================
            If bPrePayMedia Then
                ' 18/05/2015
                ' =====================================================================================
                If bUnattended = False AndAlso cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions._028_Total_First_Continue_Menu_Choice) Then
                    ' With the global option enabled and an operator present, a pre-pay tender may
                    ' still finish the sale. The current balance and change are worked out first,
                    ' and the operator is asked only when the balance covers the change and the
                    ' subtotal has items.
                    If Not objTrans Is Nothing AndAlso Not objMediaRec Is Nothing Then

                        Dim objRes As cGetTotalsResult = CalcPay_Sale_Change(objJournal, objTrans, objMediaRec, objCurrentClerk, dbBalance, dbChangeGiven, dbOldBalance, bUnattended, Convert.ToDouble(dbPayValue), objKeyEventArgs, objRearForm, lEcrlocation, eFromSource, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                        If dbBalance >= dbChangeGiven Then
                            If objRes.m_lSubTotalItemsCount <> 0 Then
                                If bUnattended = False Then
                                    ' 19/07/2011 MESSAGE BEST PRACTICE
                                    Dim eCmd As eButtonSelected = SafeShowMsgBox("Finalise Sale", "Complete The Sale To " & objMediaRec.Description, 30, "Yes", "No", String.Empty, String.Empty, eButtonSelected.eButton2)

                                    ' "No" is preselected. Only an explicit "Yes" switches this
                                    ' tender to finalising; any other answer keeps it as a
                                    ' pre-payment and the sale open.
                                    If eCmd = eButtonSelected.eButton1 Then
                                        bPrePayMedia = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' 18/05/2015
            If bPrePayMedia = False Then
                ' 20/10/2014
                Dim objRetFinalVal As cProcessMediaFinalResult = ProcessMediaFinal(objThisEcr,
                                                                                   szAppPath,
                                                                                   objJournal,
                                                                                   objTrans,
                                                                                   objMediaRec,
                                                                                   bFromPaymentScreen,
                                                                                   lCIDTotal,
                                                                                   objRetValue.objMediaItem,
                                                                                   bUnattended,
                                                                                   objCurrentClerk,
                                                                                   dTotalKeepings,
                                                                                   -1,
                                                                                   objClerkSecurity,
                                                                                   bAutoTotalise,
                                                                                   bManualValueEntry,
                                                                                   objKeyEventArgs,
                                                                                   objRearForm,
                                                                                   True, ' bPlaySounds,
                                                                                   bPaymentFromWebOrder,
                                                                                   objBaseForm,
                                                                                   lEcrlocation,
                                                                                   eFromSource,
                                                                                   objRearDisplay,
                                                                                   objSalesBroadcast,
                                                                                   objCCTVDevice,
                                                                                   bFromVoid,
                                                                                   bIgnoreKPKVSending,
                                                                                   RecieptOn, ' 27/03/2015 RecieptOn,
                                                                                   m_objTabNotifications,
                                                                                   False,
                                                                                   cStockNetConnection.enumOrderType.eUnknown,
                                                                                   cPrinters.eNumPrinterModels.eUnknown,
                                                                                   cPepperRequests.ePrintOption.eNone)

                ' Only the listed fields are copied from the final result, so other values set by
                ' ProcessMediaType, such as objMediaItem and the reference text, carry through to
                ' the caller.
                objRetValue.iRetCode = objRetFinalVal.m_iRetCode
                objRetValue.szText = objRetFinalVal.m_szText
                objRetValue.bShowTextIfOKResult = objRetFinalVal.m_bShowTextIfOKResult
                objRetValue.szMsgBoxTitleText = objRetFinalVal.m_szMsgBoxTitleText
                objRetValue.bComplete = objRetFinalVal.m_bComplete
                objRetValue.m_objKPResult = objRetFinalVal.m_objKPResult
            Else
                ' 07/01/2014
                objTrans.RECalcSubtotal(objJournal, objRearForm)

                If bUnattended = False Then
                    If CurrentMode = eMode.ePaymentScreen Then
                        ' Pre-payment leaves the sale open, so the subtotal is recalculated and,
                        ' when attended on the payment screen, the payment keyboard is rebuilt to
                        ' show the remaining balance.
                        SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                    End If
                End If
            End If

            ' Puts back the focus flag captured earlier.
            objRetValue.bMakeFormFocus = bMakeFormFocus
        End If

        ' Always logged with the final code, including when the media block was skipped, but not
        ' for the guards above that return early.
        Log(szAppPath, eLogType.SessionLog, "Out ProcessMediaFunction Code: " & objRetValue.iRetCode)

        Return objRetValue
    End Function
End Class
