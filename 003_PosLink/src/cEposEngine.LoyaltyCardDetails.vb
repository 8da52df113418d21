' Handles loyalty card lookups and the prompts for reaching another terminal. GetCardDetails asks
' the loyalty server for a card. When the server gives nothing and the user or the comms status
' allows it, it builds an offline result from local card range, card and scheme tables and logs
' the request to an "OFF" sales file. Either way, a chain of checks turns any problem into an
' error result. EnterStockLinkLoyaltyDetails gets a card number, calls GetCardDetails and hands
' the result to EnterLoyaltyDetailsProc, which adds the customer to the sale. Server results from
' GetCardDetails and GetCardDetailsByEmail pass through PopulateStampDatabase, and the shared
' gblOptions.objLoyaltyCommsStatus decides whether lookups go online.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports EposWebComms
Imports EposDatabase
Imports EposComms
Imports Newtonsoft.Json
Imports System.Drawing
Imports BioMetricsV2
Imports Newtonsoft.Json.Linq

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Private Methods"
    ''' <summary>
    ''' Looks a card up on the loyalty server and, if that fails, can fall back to an offline result
    ''' built from local tables. The result then runs through ordered checks, and the first failing
    ''' check becomes the error. The function never returns Nothing: when no result exists, an error
    ''' result is created at the end. bAddIfNotFound is passed to the server and written to the
    ''' offline log. bUnattended suppresses the offline prompt.
    ''' </summary>
    Private Function GetCardDetails(ByVal szCardNo As String, ByVal bAddIfNotFound As Boolean, ByVal bAllowOffLineMode As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean) As cPosLinkLoyaltyRequests.GetCardDetailsResult
        Dim objReturn As cPosLinkLoyaltyRequests.GetCardDetailsResult = Nothing
        Dim szError As String = String.Empty
        Dim bOfflineRecord As Boolean = False

        ' The request object is disposed only at the end, after its LastException may have been
        ' read for the error text.
        Dim objWebFunctions As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim lOperator As Long
        If objCurrentClerk IsNot Nothing Then
            lOperator = objCurrentClerk.ClerkID
        End If
        ' A missing clerk or a negative clerk ID is sent as operator 0. For example, ClerkID -1
        ' becomes 0.
        If lOperator < 0 Then lOperator = 0

        ' The comms status is created on first use so that the CommsOK reads below cannot fail on
        ' Nothing.
        If gblOptions.objLoyaltyCommsStatus Is Nothing Then gblOptions.objLoyaltyCommsStatus = New cCommsCheck(True)

        ' The last argument is the inverse of CommsOK, so once comms are flagged down, later
        ' lookups are made with that flag set. The business date is sent as separate day, month
        ' and year values.
        objReturn = objWebFunctions.PosLinkGetCardDetails( _
          szCardNo, gblOptions.cThisECR.BusinessDate.Day, _
          gblOptions.cThisECR.BusinessDate.Month, _
          gblOptions.cThisECR.BusinessDate.Year, _
          bAddIfNotFound, _
          lOperator, _
          Not gblOptions.objLoyaltyCommsStatus.CommsOK)
        ' Called before the Nothing check because PopulateStampDatabase returns at once for
        ' Nothing or for offline results.
        PopulateStampDatabase(objReturn)

        ' No server result: decide between going offline and failing. If comms were already down,
        ' offline is chosen without asking. If comms were up, only an attended till with
        ' bAllowOffLineMode may ask the user; otherwise the choice is Cancel.
        If objReturn Is Nothing Then
            Dim eResponse As frmPopupBase.eButtonSelected
            If gblOptions.objLoyaltyCommsStatus.CommsOK = True Then
                If bUnattended = False Then
                    If bAllowOffLineMode = True Then
                        ' Button 1 is "Use Offline" and button 2 is "Cancel". Only button 1 leads
                        ' to the offline record.
                        eResponse = SafeShowMsgBox(cUsrTxt.Txt("Loyalty Error"), cUsrTxt.Txt("Loyalty Server OffLine"), 30, cUsrTxt.Txt("Use Offline"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                    Else
                        eResponse = frmPopupBase.eButtonSelected.eButton2
                    End If
                Else
                    eResponse = frmPopupBase.eButtonSelected.eButton2
                End If
            Else
                ' Comms already marked down, so the offline path is taken as if the user had
                ' chosen it.
                eResponse = frmPopupBase.eButtonSelected.eButton1
            End If
            If eResponse = frmPopupBase.eButtonSelected.eButton1 Then
                'We may be offline. Need to set up objReturn so the basket can be posted locally
                bOfflineRecord = True
                ' Clearing CommsOK makes later lookups start in offline mode and skips this prompt
                ' next time.
                gblOptions.objLoyaltyCommsStatus.CommsOK = False

                ' The scheme is first taken from the card number ranges. Only when no range
                ' matches is the local loyalty card table searched for the card's own customer and
                ' scheme.
                Dim objScheme As cLoyaltySchemeCardRangeRec = New cLoyaltySchemeCardRange().GetSchemeFromCard(szCardNo)
                objReturn = New cPosLinkLoyaltyRequests.GetCardDetailsResult
                objReturn.LoyaltyCard = New cPosLinkLoyaltyRequests.LoyaltyCardRec
                objReturn.LoyaltyCard.SchemeDetails = New cPosLinkLoyaltyRequests.LoyaltySchemeRec
                objReturn.LoyaltyCard.CustomerDetails = New cPosLinkLoyaltyRequests.CustomerRec
                objReturn.LoyaltyCard.CardNo = szCardNo

                objReturn.OffLineRecord = True
                objReturn.LoyaltyCard.CustomerDetails.CashValue = 0
                objReturn.LoyaltyCard.CustomerDetails.Customer = 0
                objReturn.LoyaltyCard.CustomerDetails.Title = String.Empty
                objReturn.LoyaltyCard.CustomerDetails.Forename = String.Empty
                objReturn.LoyaltyCard.CustomerDetails.Surname = String.Empty
                ' Both message arrays hold five empty entries so the Message1 to Message5 fields
                ' below can be stored by index 0 to 4.
                objReturn.LoyaltyCard.SchemeDetails.Message = New String() {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}
                objReturn.LoyaltyCard.SchemeDetails.NotSignedUpMessage = New String() {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}
                ' A range match gives a scheme but no customer, so Customer stays 0.
                If (objScheme IsNot Nothing) Then
                    objReturn.LoyaltyCard.SchemeDetails.SchemeNo = objScheme.m_lSchemeNo
                    objReturn.LoyaltyCard.CustomerDetails.Customer = 0
                    objReturn.LoyaltyCard.Enabled = True
                Else
                    Dim objLoyaltyCard As New cLoyaltyCard
                    ' If the card is in neither the ranges nor the local table, SchemeNo stays
                    ' unset and Enabled is not set True here, which leaves the later checks to
                    ' decide the outcome.
                    If objLoyaltyCard.FindCard(szCardNo) = True Then
                        objReturn.LoyaltyCard.CustomerDetails.Customer = objLoyaltyCard.LongValue("Customer")
                        objReturn.LoyaltyCard.Enabled = True
                        objReturn.LoyaltyCard.SchemeDetails.SchemeNo = objLoyaltyCard.LongValue("SchemeNo")
                    End If
                    objLoyaltyCard.Close()
                End If

                ' Scheme details are only filled from the local scheme table when a scheme number
                ' above 0 was found. With a SchemeNo that the table does not hold, only the number
                ' and the empty messages remain.
                If objReturn.LoyaltyCard.SchemeDetails.SchemeNo > 0 Then
                    Dim objLoyaltyScheme As New cLoyaltyScheme
                    If objLoyaltyScheme.FindScheme(objReturn.LoyaltyCard.SchemeDetails.SchemeNo) = True Then
                        objReturn.LoyaltyCard.SchemeDetails.SchemeNo = objLoyaltyScheme.LongValue("SCHEMENO")
                        objReturn.LoyaltyCard.SchemeDetails.Description = objLoyaltyScheme.StringValue("Description")
                        objReturn.LoyaltyCard.SchemeDetails.MinSpend = objLoyaltyScheme.DoubleValue("MinSpend")
                        objReturn.LoyaltyCard.SchemeDetails.AmountSpent = objLoyaltyScheme.DoubleValue("AmountSpent")
                        objReturn.LoyaltyCard.SchemeDetails.Points = objLoyaltyScheme.DoubleValue("Points")
                        objReturn.LoyaltyCard.SchemeDetails.RedValue = objLoyaltyScheme.DoubleValue("RedValue")
                        ' MaxPoints and MaxPointsPerTrans are stored as doubles locally and
                        ' converted with CLng and CInt, which round rather than truncate, so 12.5
                        ' becomes 12 and 13.5 becomes 14.
                        objReturn.LoyaltyCard.SchemeDetails.MaxPoints = CLng(objLoyaltyScheme.DoubleValue("MaxPoints"))
                        objReturn.LoyaltyCard.SchemeDetails.Message(0) = objLoyaltyScheme.StringValue("Message1")
                        objReturn.LoyaltyCard.SchemeDetails.Message(1) = objLoyaltyScheme.StringValue("Message2")
                        objReturn.LoyaltyCard.SchemeDetails.Message(2) = objLoyaltyScheme.StringValue("Message3")
                        objReturn.LoyaltyCard.SchemeDetails.Message(3) = objLoyaltyScheme.StringValue("Message4")
                        objReturn.LoyaltyCard.SchemeDetails.Message(4) = objLoyaltyScheme.StringValue("Message5")
                        objReturn.LoyaltyCard.SchemeDetails.NotSignedUpMessage(0) = objLoyaltyScheme.StringValue("SchemeNotUsedMessage1")
                        objReturn.LoyaltyCard.SchemeDetails.NotSignedUpMessage(1) = objLoyaltyScheme.StringValue("SchemeNotUsedMessage2")
                        objReturn.LoyaltyCard.SchemeDetails.NotSignedUpMessage(2) = objLoyaltyScheme.StringValue("SchemeNotUsedMessage3")
                        objReturn.LoyaltyCard.SchemeDetails.NotSignedUpMessage(3) = objLoyaltyScheme.StringValue("SchemeNotUsedMessage4")
                        objReturn.LoyaltyCard.SchemeDetails.NotSignedUpMessage(4) = objLoyaltyScheme.StringValue("SchemeNotUsedMessage5")
                        objReturn.LoyaltyCard.SchemeDetails.MaxPointsPerTrans = CInt(objLoyaltyScheme.DoubleValue("MaxPointsPerTrans"))
                        objReturn.LoyaltyCard.SchemeDetails.MaxRedeemPerTrans = objLoyaltyScheme.DoubleValue("MaxRedeemPerTrans")
                        objReturn.LoyaltyCard.SchemeDetails.SchemeRule1 = objLoyaltyScheme.LongValue("SchemeRule1")
                        objReturn.LoyaltyCard.SchemeDetails.PointsRule1 = objLoyaltyScheme.DoubleValue("PointsRule1")
                        objReturn.LoyaltyCard.SchemeDetails.SchemeChange1 = objLoyaltyScheme.LongValue("SchemeChange1")
                        objReturn.LoyaltyCard.SchemeDetails.SchemeRule2 = objLoyaltyScheme.LongValue("SchemeRule2")
                        objReturn.LoyaltyCard.SchemeDetails.PointsRule2 = objLoyaltyScheme.DoubleValue("PointsRule2")
                        objReturn.LoyaltyCard.SchemeDetails.SchemeChange2 = objLoyaltyScheme.LongValue("SchemeChange2")
                        objReturn.LoyaltyCard.SchemeDetails.PriceLevel = CInt(objLoyaltyScheme.LongValue("PriceLevel"))
                        objReturn.LoyaltyCard.SchemeDetails.CashDailyAllowance = objLoyaltyScheme.DoubleValue("CashDailyAllowance")
                        objReturn.LoyaltyCard.SchemeDetails.CashDailyTolerance = objLoyaltyScheme.DoubleValue("CashDailyTolerance")
                        objReturn.LoyaltyCard.SchemeDetails.MaxDailySpend = objLoyaltyScheme.DoubleValue("MaxDailySpend")
                        objReturn.LoyaltyCard.SchemeDetails.MaxCreditLimit = objLoyaltyScheme.DoubleValue("MaxCreditLimit")
                        objReturn.LoyaltyCard.SchemeDetails.AdjustmentNo = objLoyaltyScheme.LongValue("AdjustmentNo")
                        objReturn.LoyaltyCard.SchemeDetails.PercOfSaleAllowedToRedeem = objLoyaltyScheme.DoubleValue("RedPercOnSale")
                        objReturn.LoyaltyCard.SchemeDetails.EmailMustBeValidated = objLoyaltyScheme.BoolValue("CustomerValidationRequired")
                        objReturn.LoyaltyCard.SchemeDetails.AddPointsOnRedeem = objLoyaltyScheme.BoolValue("AddPointsOnRedeem")
                        ' The stored numbers are cast straight to the enum types, so a stored
                        ' value outside an enum's range passes through unchanged.
                        objReturn.LoyaltyCard.SchemeDetails.LoyaltySchemeType = CType(CInt(objLoyaltyScheme.LongValue("LoyaltySchemeType")), cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType)
                        objReturn.LoyaltyCard.SchemeDetails.Flags1 = objLoyaltyScheme.LongValue("Flags1")
                        objReturn.LoyaltyCard.SchemeDetails.CashPeriod = CType(CInt(objLoyaltyScheme.LongValue("CashPeriod")), cPosLinkLoyaltyRequests.LoyaltySchemeRec.CashDailyAllowanceResetPeriodType)
                        objReturn.LoyaltyCard.SchemeDetails.RedeemBasketNo = CInt(objLoyaltyScheme.LongValue("RedeemBasketNo"))
                        ' DateExpired is set to 1/1/1900 so the expiry check further down, which
                        ' needs a year above 1900, never rejects an offline card.
                        objReturn.LoyaltyCard.DateExpired = EposDatabase.cUtilities.MakeDate(1, 1, 1900)
                        ' No customer name is known offline, so %NAME% is replaced by an empty
                        ' string. For example, "Welcome %NAME%, card %CARDNO%" with card 1234
                        ' becomes "Welcome , card 1234".
                        Dim szName As String = String.Empty
                        For nMsg As Integer = 0 To objReturn.LoyaltyCard.SchemeDetails.Message.Length - 1
                            If objReturn.LoyaltyCard.SchemeDetails.Message(nMsg) IsNot Nothing Then
                                objReturn.LoyaltyCard.SchemeDetails.Message(nMsg) = objReturn.LoyaltyCard.SchemeDetails.Message(nMsg).Replace("%NAME%", szName)
                                objReturn.LoyaltyCard.SchemeDetails.Message(nMsg) = objReturn.LoyaltyCard.SchemeDetails.Message(nMsg).Replace("%CARDNO%", szCardNo)
                            End If
                        Next
                    End If
                    ' The scheme table is closed whether or not the scheme was found.
                    objLoyaltyScheme.Close()
                End If
            End If
        End If

        ' The checks run in order and each runs only while szError is still empty, so the first
        ' failure found is the one reported.
        If objReturn IsNot Nothing Then
            If objReturn.ErrorMessage Is Nothing Then objReturn.ErrorMessage = String.Empty
            ' A server-flagged error with no text still becomes an error through the generic
            ' "Unknown Error" text.
            If szError.Length = 0 AndAlso objReturn.IsError = True Then
                If objReturn.ErrorMessage.Length > 0 Then
                    szError = objReturn.ErrorMessage
                Else
                    szError = cUsrTxt.Txt("Unknown Error")
                End If
            End If
            If szError.Length = 0 AndAlso objReturn.LoyaltyCard Is Nothing Then
                szError = cUsrTxt.Txt("Card #1 Not Found", szCardNo)
            End If
            If szError.Length = 0 AndAlso objReturn.LoyaltyCard IsNot Nothing AndAlso objReturn.LoyaltyCard.CustomerDetails Is Nothing Then
                szError = cUsrTxt.Txt("Card Not Linked To Customer")
            End If
            If szError.Length = 0 AndAlso objReturn.LoyaltyCard IsNot Nothing AndAlso objReturn.LoyaltyCard.Enabled = False Then
                szError = cUsrTxt.Txt("Card #1 Disabled", szCardNo)
            End If
            ' Flags1 is split into boolean flags, and only the second output, bDisableTrans, is
            ' acted on here. When it is set, the scheme blocks the card.
            If szError.Length = 0 AndAlso objReturn.LoyaltyCard IsNot Nothing AndAlso objReturn.LoyaltyCard.SchemeDetails IsNot Nothing Then
                Dim bDisableTrans As Boolean = False, bDisablePoints As Boolean = False
                Dim dFlags1 As Long = objReturn.LoyaltyCard.SchemeDetails.Flags1
                Dim bFlag1 As Boolean = False, bFlag2 As Boolean = False, bFlag3 As Boolean = False, bFlag4 As Boolean = False
                Dim bFlag5 As Boolean = False, bFlag6 As Boolean = False, bFlag7 As Boolean = False, bFlag8 As Boolean = False
                Dim bFlag9 As Boolean = False, bFlag10 As Boolean = False, bFlag11 As Boolean = False, bFlag12 As Boolean = False
                Dim bFlag13 As Boolean = False, bFlag14 As Boolean = False, bFlag15 As Boolean = False
                cRecordset.ConvertDecimalToFlag(dFlags1, bFlag1, bDisableTrans, bFlag2, bFlag3, bFlag4, _
                                            bFlag5, bFlag6, bFlag7, bFlag8, bFlag9, bFlag10, bFlag11, bFlag12, bFlag13, bFlag14, bFlag15)

                If bDisableTrans = True Then
                    szError = cUsrTxt.Txt("Loyalty Scheme #1 Disabled", CStr(objReturn.LoyaltyCard.SchemeDetails.SchemeNo))
                End If
            End If

            ' Reached only when SchemeDetails is Nothing, which the offline path never leaves. The
            ' card's own SchemeNo then decides between an invalid-scheme and a no-scheme message.
            If szError.Length = 0 AndAlso objReturn.LoyaltyCard IsNot Nothing AndAlso objReturn.LoyaltyCard.SchemeDetails Is Nothing Then
                If objReturn.LoyaltyCard.SchemeNo > 0 Then
                    szError = cUsrTxt.Txt("Invalid Scheme #1", CStr(objReturn.LoyaltyCard.SchemeNo))
                Else
                    szError = cUsrTxt.Txt("Card Not Linked To Scheme")
                End If
            End If
            ' A year of 1900 or earlier means no expiry date. Otherwise the card counts as expired
            ' from the expiry date itself, since Today equal to DateExpired fails.
            If szError.Length = 0 AndAlso objReturn.LoyaltyCard IsNot Nothing AndAlso objReturn.LoyaltyCard.DateExpired.Year > 1900 AndAlso Today >= objReturn.LoyaltyCard.DateExpired Then
                szError = cUsrTxt.Txt("Card Expired On #1", CStr(objReturn.LoyaltyCard.DateExpired))
            End If

        Else
            ' The request's LastException is appended on its own line when it has text, so the
            ' clerk sees the underlying failure.
            szError = cUsrTxt.Txt("Cannot Get Card Details")
            If objWebFunctions.LastException.Length > 0 Then szError = szError & ControlChars.NewLine & objWebFunctions.LastException
        End If
        ' Errors are returned inside a result object, creating one if needed, so callers test
        ' IsError rather than Nothing.
        If szError.Length > 0 Then
            If objReturn Is Nothing Then
                objReturn = New cPosLinkLoyaltyRequests.GetCardDetailsResult
            End If
            objReturn.ErrorMessage = szError
            objReturn.IsError = True
        Else
            ' The offline request is logged only when the offline result passed every check, so a
            ' rejected card leaves no "OFF" record.
            If objReturn IsNot Nothing AndAlso bOfflineRecord = True Then
                Dim objOfflineLoyaltyRecord As New cSalesFileWriter(cSalesFileWriter.eNumType.SpecialRecordType, gblOptions.szAppPath, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "OFF")
                If objOfflineLoyaltyRecord.OpenFile = True Then
                    Dim szLine As String = String.Empty
                    ' Fields are joined with character 31, each followed by one, in this order:
                    ' company, card number, location, ECR number, business day, month and year,
                    ' bAddIfNotFound, and operator. Any reader of the "OFF" file depends on this
                    ' order.
                    szLine &= cGlobalOptions.GetOption.CompanyCode & ChrW(31)
                    szLine &= szCardNo & ChrW(31)
                    szLine &= cGlobalOptions.GetOption.LocationCode & ChrW(31)
                    szLine &= CStr(gblOptions.cThisECR.EcrNo) & ChrW(31)
                    szLine &= CStr(gblOptions.cThisECR.BusinessDate.Day) & ChrW(31)
                    szLine &= CStr(gblOptions.cThisECR.BusinessDate.Month) & ChrW(31)
                    szLine &= CStr(gblOptions.cThisECR.BusinessDate.Year) & ChrW(31)
                    szLine &= CStr(bAddIfNotFound) & ChrW(31)
                    szLine &= CStr(lOperator) & ChrW(31)

                    objOfflineLoyaltyRecord.WriteLine(szLine)
                    objOfflineLoyaltyRecord.CloseFile()
                End If
            End If
        End If
        ' Disposed after LastException was read above, so the error text still reflects this
        ' request.
        objWebFunctions.Dispose()
        objWebFunctions = Nothing

        Return objReturn
    End Function

    ''' <summary>
    ''' Shows a comms failure with the terminal's description and IP, offering Retry (button 1),
    ''' Abort (button 2) and, only when bShowContinue is set, Continue (button 3). Continue marks
    ''' the terminal offline both in memory and through cIRCFile before the choice is returned.
    ''' </summary>
    Private Function ShowCommsError(ByVal szError As String, ByVal objErrorTerminal As cECRRec, ByVal bShowContinue As Boolean) As frmPopupBase.eButtonSelected
        Dim szContinue As String = String.Empty
        If bShowContinue = True Then szContinue = cUsrTxt.Txt("Continue")
        Dim eResp As frmPopupBase.eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Comms Error"), szError & ControlChars.NewLine & objErrorTerminal.FormattedDescriptionWithIP, 30, cUsrTxt.Txt("Retry"), cUsrTxt.Txt("Abort"), szContinue, _
                                                                    String.Empty, frmPopupBase.eButtonSelected.eButton2)
        If eResp = frmPopupBase.eButtonSelected.eButton3 Then
            'Continue button - switch to offline
            objErrorTerminal.OnLine = False
            cIRCFile.TakeOffLine(objErrorTerminal)
        End If
        Return eResp
    End Function

    ''' <summary>
    ''' Keeps trying to connect until it succeeds or the user chooses Abort or Continue. Retry, or
    ''' any other answer, loops back for another attempt. objClient is connected in place, and the
    ''' result is eOK, eAbort or eErrorButContinue.
    ''' </summary>
    Private Function ConnectToTerminal(ByRef objClient As cTCPClient2, ByVal objConnectToEcr As cECRRec, ByVal bShowContinue As Boolean) As EngineEnums.eNumConnectResult
        Dim bAskUser As Boolean = True
        Dim eResult As EngineEnums.eNumConnectResult = EngineEnums.eNumConnectResult.eOK

        While bAskUser = True
            ' The wait cursor is shown only around the connect attempt itself and is removed
            ' before any error box appears.
            m_ObjBaseForm.SafeShowWaitCursor(True)
            ' 16000 is the value passed to Connect for each attempt.
            If objClient.Connect(objConnectToEcr, 16000) = True Then
                eResult = EngineEnums.eNumConnectResult.eOK
                bAskUser = False
            End If
            m_ObjBaseForm.SafeShowWaitCursor(False)
            If bAskUser = True Then
                Dim eResp As frmPopupBase.eButtonSelected = ShowCommsError(cUsrTxt.Txt("Failed To Connect To Terminal"), objConnectToEcr, bShowContinue)
                If eResp = frmPopupBase.eButtonSelected.eButton3 Then
                    eResult = EngineEnums.eNumConnectResult.eErrorButContinue
                    Exit While
                ElseIf eResp = frmPopupBase.eButtonSelected.eButton2 Then
                    'abort
                    eResult = EngineEnums.eNumConnectResult.eAbort
                    Exit While
                End If
            End If
        End While
        Return eResult
    End Function

#End Region


#Region "StockLink Loyalty"
    ''' <summary>
    ''' Enters a StockLink loyalty card: asks for the card when none is given, looks it up through
    ''' GetCardDetails and hands the result to EnterLoyaltyDetailsProc. Without a transaction the
    ''' card is only looked up and its details returned. A given scheme number above 0 marks the
    ''' card as a local scheme type.
    ''' </summary>
    Private Function EnterStockLinkLoyaltyDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long,
                                                  Optional ByVal bDietReq As Boolean = False, Optional ByVal bEnterDOB As Boolean = False,
                                                  Optional ByRef objCurrentClerk As cClerkRec = Nothing, Optional ByVal bAlwaysShowConfirm As Boolean = False,
                                                  Optional ByRef objKeyEventArgs As PosLinkKeyEventArgs = Nothing, Optional ByRef objRearForm As frmRearScreen = Nothing,
                                                  Optional ByVal bUnattended As Boolean = False, Optional ByRef objRearDisplay As cRearDisplay = Nothing,
                                                  Optional ByRef objCCTVDevice As cCCTVDevice = Nothing, Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing,
                                                  Optional ByVal eConfirm As EngineEnums.eLoyaltyConfimOption = EngineEnums.eLoyaltyConfimOption.eDefault) As cEnterLoyaltyDetailsResult
        ' The result starts with empty text and no error, so callers can read m_szText without a
        ' Nothing check.
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False

        ' A Nothing card number is treated as empty, which leads to the prompt below. Spaces
        ' around a given number are trimmed.
        If szCardNo Is Nothing Then
            szCardNo = String.Empty
        Else
            szCardNo = Trim(szCardNo)
        End If

        ' The training and duplicate-card checks apply only with a transaction. A lookup without a
        ' sale skips them.
        If objTrans IsNot Nothing Then
            If objTrans.TrainingTrack = True Then
                objResult.m_szText = cUsrTxt.NotAllowedInTrainingMode
                objResult.m_bError = True
            ElseIf cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowRedeemingPointsTwice) = False AndAlso objTrans.HasLoyaltyCustomer = True Then
                ' As with the other schemes, a card already on the sale blocks another one.
                objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & objTrans.LoyaltyCardNo
                objResult.m_bError = True
                ' The keypad is reset only for the duplicate-card error, not for training mode.
                ResetKeyPad(bUnattended)
            End If
        End If
        If objResult.m_bError Then Return objResult

        Dim bManualEntry As Boolean = False
        ' An empty card number is asked for on an attended till. An unattended till fails at once
        ' with "No Card Number".
        If szCardNo.Length = 0 Then
            If bUnattended = False Then
                Dim szEntry As String = cUsrTxt.Txt("Enter Card Number")
                ' The prompt shows " OffLine" when comms are known to be down, telling the clerk
                ' the card will be checked locally.
                If gblOptions.objLoyaltyCommsStatus IsNot Nothing AndAlso gblOptions.objLoyaltyCommsStatus.CommsOK = False Then
                    szEntry = szEntry & " OffLine"
                End If
                Dim oEntryForm As New frmEntry(szEntry, cMagCardConfig.eNumCardTypes.eLoyalty, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e120_HideLoyaltyNumberOnScreen), String.Empty)
                oEntryForm.InitWithBkSpace()
                oEntryForm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                oEntryForm.ShowDialog(m_ObjBaseForm)
                If oEntryForm.DialogResult = DialogResult.OK Then
                    szCardNo = Trim(oEntryForm.ReturnString)
                    ' A card counts as manually entered only when text was returned and the entry
                    ' form reports manual entry rather than a card swipe.
                    bManualEntry = (szCardNo.Length > 0 AndAlso oEntryForm.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eManualEntry)
                End If
                oEntryForm.Dispose()
                oEntryForm = Nothing
                ' A cancelled or empty entry fails without a message.
                If szCardNo.Length = 0 Then
                    objResult.m_bError = True
                    Return objResult
                End If
            Else
                objResult.m_bError = True
                objResult.m_szText = cUsrTxt.Txt("No Card Number")
                Return objResult
            End If
        End If

        objResult.m_szCardNo = szCardNo
        ' The lookup never adds unknown cards (bAddIfNotFound False) and always allows offline
        ' mode. GetCardDetails always returns an object, errors included.
        objResult.m_objCardDetails = GetCardDetails(szCardNo, False, True, objCurrentClerk, bUnattended)

        ' A lookup without a transaction passes bAddToTransaction False, so
        ' EnterLoyaltyDetailsProc fills in the details but does not touch a sale.
        EnterLoyaltyDetailsProc(objResult, objTrans, objJournal, bAlwaysShowConfirm, objCurrentClerk, objKeyEventArgs, objRearForm, lOffLineSchemeNo > 0, bDietReq, bEnterDOB,
                                objTrans IsNot Nothing, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, eConfirm, bManualEntry)
        Return objResult
    End Function

    ''' <summary>
    ''' Applies a looked-up StockLink card (objResult.m_objCardDetails) to the sale: builds the
    ''' loyalty record through InitTransactionLoyalty, asks for confirmation where called for and
    ''' adds the loyalty customer line. A failed lookup comes back in objResult as an error.
    ''' </summary>
    Private Sub EnterLoyaltyDetailsProc(ByRef objResult As cEnterLoyaltyDetailsResult, ByRef objTrans As cTransaction, ByRef objJournal As CustomJournal, ByVal bAlwaysShowConfirm As Boolean,
                                        ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen,
                                        Optional ByVal bLocalSchemeType As Boolean = False, Optional ByVal bDietReq As Boolean = False, Optional ByVal bEnterDOB As Boolean = False,
                                        Optional ByVal bAddToTransaction As Boolean = True, Optional ByVal bUnattended As Boolean = False,
                                        Optional ByRef objRearDisplay As cRearDisplay = Nothing, Optional ByRef objCCTVDevice As cCCTVDevice = Nothing,
                                        Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing,
                                        Optional ByVal eConfirm As EngineEnums.eLoyaltyConfimOption = EngineEnums.eLoyaltyConfimOption.eDefault,
                                        Optional ByVal bManualEntry As Boolean = False)
        ' A Nothing result is replaced so that the fields set below always have an object to go
        ' into.
        If objResult Is Nothing Then objResult = New cEnterLoyaltyDetailsResult
        If objResult.m_szText Is Nothing Then objResult.m_szText = String.Empty

        Dim objCardDetails As cPosLinkLoyaltyRequests.GetCardDetailsResult = objResult.m_objCardDetails
        ' Any failed lookup stops here with a "Loyalty Error" title, and the server's error text
        ' is used when present.
        If objCardDetails Is Nothing OrElse objCardDetails.IsError = True OrElse objCardDetails.LoyaltyCard Is Nothing Then
            objResult.m_bError = True
            objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Loyalty Error")
            If objCardDetails IsNot Nothing AndAlso objCardDetails.ErrorMessage IsNot Nothing AndAlso objCardDetails.ErrorMessage.Length > 0 Then
                objResult.m_szText = objCardDetails.ErrorMessage
            Else
                objResult.m_szText = cUsrTxt.Txt("Cannot Get Card Details")
            End If
            Exit Sub
        End If

        ' InitTransactionLoyalty builds the loyalty record, and the card number, customer, name
        ' and balances shown to callers are copied from it. This replaces the card number given
        ' earlier with the record's own value.
        objResult.m_objLoyDetails = InitTransactionLoyalty(objJournal, objTrans, objCardDetails, bLocalSchemeType, objCurrentClerk, objKeyEventArgs, objRearForm, False, objRearDisplay, objCCTVDevice, objSalesBroadcast)
        objResult.m_szCardNo = objResult.m_objLoyDetails.CardNo
        objResult.m_lCustomerNo = objResult.m_objLoyDetails.m_lCustomerNo
        objResult.m_szName = objResult.m_objLoyDetails.Name
        objResult.m_lPointsBalance = objResult.m_objLoyDetails.PointsAvailable
        objResult.m_dCashBalance = CDec(objResult.m_objLoyDetails.CashAvailable)

        ' Without a sale, or when the caller asks only for details, the result is complete at this
        ' point.
        If objTrans Is Nothing OrElse bAddToTransaction = False Then Exit Sub

        ' eAlwaysShow and eNeverShow decide on their own; eDefault follows bAlwaysShowConfirm.
        Dim bConfirm As Boolean
        Select Case eConfirm
            Case EngineEnums.eLoyaltyConfimOption.eAlwaysShow
                bConfirm = True
            Case EngineEnums.eLoyaltyConfimOption.eNeverShow
                bConfirm = False
            Case Else
                bConfirm = bAlwaysShowConfirm
        End Select
        ' Unattended tills never show the confirmation, even with eAlwaysShow.
        If bConfirm AndAlso bUnattended = False Then
            Dim szMsg As String = objResult.m_szName
            If szMsg.Length > 0 Then szMsg &= vbNewLine
            szMsg &= cUsrTxt.Txt("Card") & " " & objResult.m_szCardNo & vbNewLine
            szMsg &= cUsrTxt.Txt("Points") & " " & CStr(objResult.m_objLoyDetails.PointsAvailable) & vbNewLine
            szMsg &= cUsrTxt.Txt("Balance") & " " & FormatVal(objResult.m_objLoyDetails.CashAvailable)
            ' Every non-empty scheme message line is added to the confirmation text, one line
            ' each.
            Dim arrMessage() As String = objCardDetails.LoyaltyCard.SchemeDetails.Message
            If arrMessage IsNot Nothing Then
                For Each szLine As String In arrMessage
                    If szLine IsNot Nothing AndAlso szLine.Length > 0 Then szMsg &= vbNewLine & szLine
                Next
            End If
            ' Set before the box is shown, so it is True whether the clerk confirms or cancels.
            objResult.m_bConfirmationShown = True
            If SafeShowMsgBox(cUsrTxt.Txt("Loyalty Info"), szMsg, 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) <> frmPopupBase.eButtonSelected.eButton1 Then
                ' Cancel leaves the sale without the card and without a message.
                objResult.m_bError = True
                Exit Sub
            End If
        End If

        Dim objThisEcr As cECRRec = gblOptions.cThisECR
        Dim bSubTotalled As Boolean = False
        ' As for the other schemes, subtotal lines are taken off before the customer is added and
        ' built again afterwards.
        If objTrans.DoneSubTotal Then
            bSubTotalled = True
            ' Subtotal lines come off here and are rebuilt by PrepareSubTotal below, only when the
            ' sale was subtotalled before.
            objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.eNone, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
        End If
        ' The customer's email is passed on only when the card result carries customer details
        ' with an email. Otherwise an empty string is passed.
        Dim szEmail As String = String.Empty
        If objCardDetails.LoyaltyCard.CustomerDetails IsNot Nothing AndAlso objCardDetails.LoyaltyCard.CustomerDetails.Email IsNot Nothing Then
            szEmail = objCardDetails.LoyaltyCard.CustomerDetails.Email
        End If
        Dim lSecurityClerkOverride As Long = 0
        ' A security clerk override from the key event is passed on. Without key event arguments,
        ' 0 is used.
        If objKeyEventArgs IsNot Nothing Then lSecurityClerkOverride = objKeyEventArgs.SecurityClerkOverride
        ' Two global flags decide whether an existing loyalty ID may be overwritten and whether to
        ' get the customer from the first card added to the sale. Both are read at call time.
        objTrans.AddStockLinkLoyaltyCustomer(objJournal, CurrencySymbolFormatted, objResult.m_objLoyDetails,
                                             objThisEcr, objCurrentClerk, objRearForm, objRearDisplay,
                                             cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OverwriteLoyaltyID), False,
                                             objSalesBroadcast, objCCTVDevice, bManualEntry, String.Empty, bDietReq,
                                             Nothing, bEnterDOB, True, lSecurityClerkOverride,
                                             cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.GetCustomerAddToTransToFirstCard), szEmail)
        If bSubTotalled Then
            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.eNone)
        End If

        ' After the customer is added, the StockLink rewards now allowed on the sale are counted,
        ' and their quantity updates the "REWARD" notification.
        Dim objRewards As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans, False, cLoyaltyRewards.eLoyaltyType.eStockLink)
        SetNotificationQty("REWARD", objRewards.m_iQty)
    End Sub

    ''' <summary>
    ''' Looks a customer up on the loyalty server by email, name, phone and date of birth, for
    ''' media that hand over a customer instead of a card. Nothing when the server gives no card or
    ''' an error; there is no offline lookup by email, so bAllowOffLineMode changes nothing.
    ''' </summary>
    Private Function GetCardDetailsByEmail(ByVal szEmail As String, ByVal szFirstName As String, ByVal szLastName As String, ByVal szPhone As String,
                                           ByVal iDOBDay As Integer, ByVal iDOBMonth As Integer, ByVal iDOBYear As Integer,
                                           ByVal bAddIfNotFound As Boolean, ByVal bAllowOffLineMode As Boolean, ByRef objCurrentClerk As cClerkRec) As cPosLinkLoyaltyRequests.GetCardDetailsResult
        ' Builds the request with the same company, location, credentials, licence and proxy
        ' settings as GetCardDetails.
        Dim objWebFunctions As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim lOperator As Long = 0
        If objCurrentClerk IsNot Nothing Then lOperator = objCurrentClerk.ClerkID
        ' A missing or negative clerk ID is sent as operator 0, as in GetCardDetails.
        If lOperator < 0 Then lOperator = 0

        Dim objReturn As cPosLinkLoyaltyRequests.GetCardDetailsResult = objWebFunctions.PosLinkGetCardDetailsByEmail(szEmail, szFirstName, szLastName, szPhone, iDOBDay, iDOBMonth, iDOBYear,
                                                                                                                       gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year,
                                                                                                                       bAddIfNotFound, lOperator)
        ' Disposed straight after the call. LastException is not read here, so no server exception
        ' text reaches the caller.
        objWebFunctions.Dispose()
        objWebFunctions = Nothing

        ' An error result, or one without a card, is turned into Nothing, so callers only ever get
        ' Nothing or a result that holds a card.
        If objReturn IsNot Nothing AndAlso (objReturn.IsError = True OrElse objReturn.LoyaltyCard Is Nothing) Then objReturn = Nothing
        ' Stamp cards are copied locally only from a successful lookup.
        If objReturn IsNot Nothing Then PopulateStampDatabase(objReturn)
        Return objReturn
    End Function

    ''' <summary>
    ''' Adds to the local stamp card tables the stamp cards of a card lookup that the till does not
    ''' hold yet, with their qualify items, so that they are known offline. Stamp cards already
    ''' programmed here are left as they are. Nothing, an offline result or a card without stamp
    ''' cards changes nothing.
    ''' </summary>
    Private Sub PopulateStampDatabase(ByVal objCardDetails As cPosLinkLoyaltyRequests.GetCardDetailsResult)
        ' Offline results are built from local tables and hold no server stamp cards, so they are
        ' skipped.
        If objCardDetails Is Nothing OrElse objCardDetails.OffLineRecord OrElse objCardDetails.LoyaltyCard Is Nothing Then Exit Sub
        If objCardDetails.LoyaltyCard.StampCards Is Nothing Then Exit Sub

        Try
            ' The offsets already held are read once into a set. Each stamp card is then checked
            ' against the set instead of querying the table per card.
            Dim colKnown As New Generic.HashSet(Of Long)
            Dim objHeader As New cLoyaltyStampCardHeader
            If objHeader.Open("Select Offset From LoyaltyStampCardHeader", True) Then
                Do While Not objHeader.EOF
                    colKnown.Add(objHeader.LongValue("Offset"))
                    objHeader.MoveNext()
                Loop
            End If
            objHeader.Close()

            For Each objSC In objCardDetails.LoyaltyCard.StampCards
                ' Entries that are Nothing, offsets of 0 or below, and offsets already held are
                ' skipped. Only new offsets get a header row.
                If objSC Is Nothing OrElse objSC.Offset <= 0 OrElse colKnown.Contains(objSC.Offset) Then Continue For
                ' The query is used to open the header table for AddNew, and a new row is written
                ' only when the open succeeds.
                If objHeader.Open("Select * From LoyaltyStampCardHeader Where ID=-1", False) Then
                    objHeader.AddNew()
                    objHeader.SetFields("Offset", objSC.Offset)
                    objHeader.SetFields("Description", objSC.Description)
                    objHeader.SetFields("TotalStamps", objSC.TotalStamps)
                    objHeader.SetFields("StampDescription", objSC.StampDescription)
                    objHeader.SetFields("MinSpend", objSC.MinSpend)
                    ' A bad reward date from the server is asserted but does not stop the header
                    ' from being saved. Any fields set before the failure stay, and the later
                    ' fields are still set.
                    Try
                        objHeader.SetFields("RewardActiveFrom", EposDatabase.cUtilities.MakeDate(objSC.RewardActiveFromDay, objSC.RewardActiveFromMonth, objSC.RewardActiveFromYear))
                        objHeader.SetFields("RewardActiveTo", EposDatabase.cUtilities.MakeDate(objSC.RewardActiveToDay, objSC.RewardActiveToMonth, objSC.RewardActiveToYear))
                    Catch ex As Exception
                        DoAssert(ex)
                    End Try
                    objHeader.SetFields("RewardVaildDays", objSC.RewardValidDays)
                    objHeader.SetFields("QualifyMethod", objSC.QualifyMethod)
                    objHeader.SetFields("MaxRewardsPerQty", objSC.MaxRewardsPerQty)
                    objHeader.SetFields("MaxRewardPerVisit", objSC.MaxRewardsPerVisit)
                    objHeader.SetFields("MaxRewardMethod", objSC.MaxRewardMethod)
                    objHeader.Update()
                End If
                objHeader.Close()
                ' Adding the offset after writing means a stamp card repeated in the same result
                ' gets only one header row and one set of qualify items.
                colKnown.Add(objSC.Offset)

                ' Each qualify item gets its own row, linked to its stamp card by the same Offset
                ' value. Items that are Nothing are skipped.
                If objSC.LoyaltyStampCardQualifyItems IsNot Nothing Then
                    Dim objQualifyItems As New cLoyaltyStampCardQualifyItems
                    For Each objQualify In objSC.LoyaltyStampCardQualifyItems
                        If objQualify Is Nothing Then Continue For
                        If objQualifyItems.Open("Select * From " & objQualifyItems.TableName & " Where ID=-1", False) Then
                            objQualifyItems.AddNew()
                            objQualifyItems.SetFields("Offset", objSC.Offset)
                            objQualifyItems.SetFields("ItemType", objQualify.ItemType)
                            objQualifyItems.SetFields("ItemOffset", objQualify.ItemOffset)
                            objQualifyItems.Update()
                        End If
                        objQualifyItems.Close()
                    Next
                End If
            Next
        Catch ex As Exception
            DoAssert(ex)
        End Try
    End Sub
#End Region
End Class
