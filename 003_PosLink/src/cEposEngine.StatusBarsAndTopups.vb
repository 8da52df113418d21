' Builds the engine's top and bottom status bars and pushes card values to external stored-value
' services for transaction items. The status bar layout first moves onto the bar's UI thread. It
' sizes items from a measured text height and the client width: a compact set for small devices
' and a wider set otherwise, after which the sign-on text is set and both bars repainted. The
' topup handlers share one shape: start with an OK KEYRETURN_STRUCT, reject or skip items that are
' missing, in training, or already processed, call the service, then write the outcome back onto
' the item. Most handlers use LastTopUpValue, TransactionRef or GivexReplyData as that processed
' marker, so a repeated call does not resend. The drinks exchange helpers start or stop one shared
' sender held in m_objDrinksExchange.
Imports System.Windows.Forms
Imports System.Threading
Imports System.Drawing
Imports EposDatabase.cEposDatabase
Imports EposDatabase
Imports EposComms
Imports SoapApis.CashLessReference
Imports SoapApis.GiftCardReference

Partial Public Class cEposEngine
    Inherits cEngineBase

    'What class does the work for gitex ?

#Region " Status Bar , Update Displays "

    Public Sub InitStatusBars(ByVal bSetSignOn As Boolean, ByVal bInvalidate As Boolean)
        ' Only the top bar is checked here, but the bottom bar is used later without a null check,
        ' so both bars must exist whenever the top one does.
        If m_objStatusBarTop Is Nothing Then Exit Sub
        ' When called off the UI thread, the same arguments are passed to this method again on the
        ' bar's own thread and this call returns. Invoke waits for that call to finish, and any
        ' exception it throws goes to DoAssert and is not rethrown.
        If m_objStatusBarTop.InvokeRequired Then
            Dim d As New DelegateInitStatusBars(AddressOf InitStatusBars)
            Try
                m_objStatusBarTop.Invoke(d, New Object() {bSetSignOn, bInvalidate})
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Exit Sub
        End If


        ' Estimate its height from its font size

        Dim objGraphics As Graphics = Nothing
        ' The graphics object is used only to measure text height. If it cannot be created, no
        ' items are laid out, but the sign-on text and repaint at the end still run.
        Try
            objGraphics = m_ObjBaseForm.CreateGraphics()
        Catch ex As Exception
            DoAssert(ex)
            objGraphics = Nothing
        End Try

        ' Fixed width in pixels for every narrow icon slot, such as the customable slots, cash
        ' management, battery and the no-comms image.
        Dim lWidthOfButton As Integer = 20

        ' Default sign-on label. It is replaced only when a licence is loaded and its product is
        ' clock on/off.
        Dim szStateTextString As String = "Not Signed On"

        If gblOptions.objLicenceInfo IsNot Nothing Then
            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eClockOnOff Then
                szStateTextString = "Clock On/Off Mode"
            End If
        End If

        If objGraphics IsNot Nothing Then

            Dim szFontFace As String = String.Empty
            ' Before global options are initialised, the control library's default font name is
            ' used instead of the configured one.
            If cGlobalOptions.OptionsInitalized = True Then
                szFontFace = cGlobalOptions.GetOption.DefaultFontName
            Else
                szFontFace = CustomControl.cFonts.DefaultFontName
            End If
            ' The item font size is a fixed 10 rather than anything measured or configured.
            Dim fFontSizePlusTwo As Single = CLng(10)

            ' The kiosk screen hides both bars, but the layout below still runs, so the items are
            ' created either way.
            If CustomerKioskScreen = True Then
                m_objStatusBarTop.Visible = False
                m_objStatusBarBottom.Visible = False
            End If
            ' On small devices the row height comes from the top bar's own font plus 4 px, and
            ' szFontFace is not passed to the items.
            If m_eDeviceMode = enumDeviceMode.eSmallDevice Then
                Dim fRowHeight As SizeF = objGraphics.MeasureString("X", m_objStatusBarTop.Font)
                fRowHeight.Height = fRowHeight.Height + 4
                Dim objSizeOfButtons As New Size(ClientRectamgleWidth, fRowHeight.Height)
                m_objStatusBarTop.Left = 0
                m_objStatusBarBottom.Left = 0
                m_objStatusBarBottom.Size = objSizeOfButtons
                m_objStatusBarTop.Size = objSizeOfButtons
                m_objStatusBarTop.StatusTheme = cGlobalOptions.GetOption.StatusBarTheme
                m_objStatusBarBottom.StatusTheme = cGlobalOptions.GetOption.StatusBarTheme

                ' Top bar on small devices: sign-on and no-comms split the whole width in half.
                ' For a width of 240 that is 120 each.
                Dim lTopSectionSignOnWidth As Double = (objSizeOfButtons.Width - (lWidthOfButton * 0)) / 2
                ' Small-device bottom bar: three wide items share the width left after the five 20
                ' px slots. For a width of 240 that is (240 - 100) / 3 = 46.7 each.
                Dim lBottomSectionSignOnWidth As Double = (objSizeOfButtons.Width - (lWidthOfButton * 5)) / 3

                ' The sign-on item is the only one here given True, a nonzero number and the state
                ' text.
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eSignOn, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lTopSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   "", _
                   StringAlignment.Center, _
                   True, _
                    3, _
                   cUsrTxt.Txt(szStateTextString), _
                   StringAlignment.Near, fFontSizePlusTwo))

                ' The no-comms item carries the no-comms image directly, because this layout has
                ' no separate image slot.
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eNoComms, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lTopSectionSignOnWidth, _
                   "", _
                   m_objImgNoComms, _
                   "", _
                   StringAlignment.Center, _
                   False, _
                    0, _
                   "", _
                   StringAlignment.Far, fFontSizePlusTwo))


                'set for regular and morning noon night rates + system time
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eSystemTime, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lBottomSectionSignOnWidth, _
                    "Default", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Near, fFontSizePlusTwo))

                ' Connection status and info take the other two wide shares of the bottom bar.
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eConnectionStatus, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lBottomSectionSignOnWidth, _
                    "", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Near, fFontSizePlusTwo))

                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eConnectionInfo, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lBottomSectionSignOnWidth, _
                    "", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Near, _
                   fFontSizePlusTwo))


                'set for regular and morning noon night rates + system time
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eLeftCustomable, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lWidthOfButton, _
                    "", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Center, _
                    fFontSizePlusTwo))

                'set for keymap xxx
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eRightCustomable, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lWidthOfButton, _
                    "", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Center, _
                    fFontSizePlusTwo))

                'set for keymap xxx
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eLeftCustomable2, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lWidthOfButton, _
                    "", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Center, _
                    fFontSizePlusTwo))

                'add batter + gprs status icons etc.
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eCashManagement, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lWidthOfButton, _
                    "", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Center, _
                    fFontSizePlusTwo))

                ' On small devices cash management and battery are always added, whatever
                ' m_bShowBatteryIcon says. This keeps the five narrow slots the width formula
                ' above assumes.
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eBatteryStatus, _
                    New CustomControl.StatusBarControlItem(-1, _
                    lWidthOfButton, _
                    "", _
                    Nothing, _
                    "", _
                    StringAlignment.Center, _
                    False, _
                    0, _
                    "", _
                    StringAlignment.Center, _
                    fFontSizePlusTwo))
            Else

                Dim objFont As Font = Nothing

                ' This font exists only to measure the row height, and it is disposed once the
                ' items are added.
                objFont = CustomControl.cFonts.GetFont(szFontFace, fFontSizePlusTwo, FontStyle.Regular)
                Dim objSizeOfButtons As Size
                Dim fRowHeight As SizeF

                ' A failed measurement is swallowed and leaves the height at zero, so the row
                ' becomes just the 12 px of padding.
                Try
                    fRowHeight = objGraphics.MeasureString("X", objFont)
                Catch ex As Exception
                End Try
                ' 6 px of padding is added above and below the text height.
                fRowHeight.Height = fRowHeight.Height + (6 * 2)
                objSizeOfButtons = New Size(ClientRectamgleWidth, fRowHeight.Height)
                ' Three narrow customable slots are always present. Cash management and battery
                ' add two more only when the battery icon is shown, and this count must match the
                ' items added at the end.
                Dim lNoOfButtons As Integer = 3
                If m_bShowBatteryIcon Then
                    lNoOfButtons += 2
                End If
                m_objStatusBarTop.Left = 0
                m_objStatusBarBottom.Left = 0
                m_objStatusBarBottom.Size = objSizeOfButtons
                m_objStatusBarTop.Size = objSizeOfButtons
                m_objStatusBarTop.StatusTheme = cGlobalOptions.GetOption.StatusBarTheme
                m_objStatusBarBottom.StatusTheme = cGlobalOptions.GetOption.StatusBarTheme

                ' Five wide top items (logo, GPRS, sign-on, value, no-comms) share the width left
                ' after one 20 px image slot. For 800 that is (800 - 20) / 5 = 156 each, filling
                ' exactly 780 + 20 = 800.
                Dim lTopSectionSignOnWidth As Double = (objSizeOfButtons.Width - (lWidthOfButton * 1)) / 5
                ' Five wide bottom items (system time, air time, connection type, status, info)
                ' share what the narrow slots leave. For 800 with the battery shown that is (800 -
                ' 100) / 5 = 140; without it, (800 - 60) / 5 = 148.
                Dim lBottomSectionSignOnWidth As Double = (objSizeOfButtons.Width - (lWidthOfButton * lNoOfButtons)) / 5

                ' add access logo placed to the right of the sign-ons buttons
                Dim szBuf As String = "PosLink"
                Dim szVersion() As String = gblOptions.szVersionString.Split(CChar("."))
                Dim szVersionNoForDisplay As String = ""
                If szVersion.Length = 4 Then
                    szVersionNoForDisplay = String.Format("{0} v{1}.{2}", szBuf, szVersion(2), szVersion(3))
                End If

                ' The logo item is the only one that carries the embedded small logo image as well
                ' as the version text.
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eSmallLogo, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lTopSectionSignOnWidth, _
                   szVersionNoForDisplay, _
                   My.Resources.SmallAccessLogo25x25, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))
                'add batter + gprs status icons etc.	
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eGprsStatus, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lTopSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, _
                   fFontSizePlusTwo))
                'Sign On in the middle of the status bar 
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eSignOn, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lTopSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   True, _
                   6, _
                   cUsrTxt.Txt(szStateTextString), _
                   StringAlignment.Near, fFontSizePlusTwo))	'may/may not need this data string

                ' SPACE FOR VALUE
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eValueString1, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lTopSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))
                ' The no-comms text and its image are separate items here: a wide text slot
                ' followed by a narrow slot holding m_objImgNoComms.
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eNoComms, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lTopSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))

                ' The no-comms image slot is the 20 px that the top width formula subtracts.
                m_objStatusBarTop.AddItem(CustomControl.StatusBarControl.eStatusTypes.eNoCommsImage, _
                   New CustomControl.StatusBarControlItem(-1, _
                    lWidthOfButton, _
                   "", _
                   m_objImgNoComms, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Center, fFontSizePlusTwo))

                'set for regular and morning noon night rates + system time
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eSystemTime, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lBottomSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))

                'set for regular and morning noon night rates + system time
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eAirTime, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lBottomSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))

                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eConnectionType, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lBottomSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))

                'set for regular and morning noon night rates + system time
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eConnectionStatus, _
                   New CustomControl.StatusBarControlItem(-1, _
                  lBottomSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))

                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eConnectionInfo, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lBottomSectionSignOnWidth, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                   StringAlignment.Near, fFontSizePlusTwo))

                'set for regular and morning noon night rates + system time
                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eLeftCustomable, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lWidthOfButton, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                     StringAlignment.Center, fFontSizePlusTwo))

                'set for keymap xxx

                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eRightCustomable, _
                   New CustomControl.StatusBarControlItem(-1, _
                   lWidthOfButton, _
                   "", _
                   Nothing, _
                   szFontFace, _
                   StringAlignment.Center, _
                   False, _
                   0, _
                   "", _
                  StringAlignment.Center, fFontSizePlusTwo))

                'set for keymap xxx

                m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eLeftCustomable2, _
                   New CustomControl.StatusBarControlItem(-1, _
                     lWidthOfButton, _
                     "", _
                     Nothing, _
                     szFontFace, _
                     StringAlignment.Center, _
                     False, _
                     0, _
                     "", _
                     StringAlignment.Center, fFontSizePlusTwo))

                'add batter + gprs status icons etc.	
                If m_bShowBatteryIcon = True Then
                    ' These two items must stay inside the same flag test that sets lNoOfButtons
                    ' to 5, or the bottom widths will no longer add up.
                    m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eCashManagement, _
                       New CustomControl.StatusBarControlItem(-1, _
                       lWidthOfButton, _
                       "", _
                       Nothing, _
                       szFontFace, _
                       StringAlignment.Center, _
                       False, _
                       0, _
                       "", _
                       StringAlignment.Center, fFontSizePlusTwo))

                    'add batter + gprs status icons etc.	
                    m_objStatusBarBottom.AddItem(CustomControl.StatusBarControl.eStatusTypes.eBatteryStatus, _
                       New CustomControl.StatusBarControlItem(-1, _
                       lWidthOfButton, _
                       "", _
                       Nothing, _
                       szFontFace, _
                       StringAlignment.Center, _
                       False, _
                       0, _
                       "", _
                       StringAlignment.Center, fFontSizePlusTwo))
                End If

                If objFont IsNot Nothing Then
                    objFont.Dispose()
                    objFont = Nothing
                End If
            End If
        End If
        ' The graphics object is released on both layout branches, and also when it was created
        ' but no layout ran.
        If objGraphics IsNot Nothing Then
            objGraphics.Dispose()
            objGraphics = Nothing
        End If

        ' The sign-on text is written after layout, so it shows the clock-mode label when that
        ' licence is active.
        If bSetSignOn Then
            StatusBarTopText(CustomControl.StatusBarControl.eStatusTypes.eSignOn, cUsrTxt.Txt(szStateTextString))
        End If

        ' Repainting is left to the caller's flag, so several updates can be made before a single
        ' redraw.
        If bInvalidate Then
            If m_objStatusBarTop IsNot Nothing Then
                m_objStatusBarTop.Invalidate()
            End If
            If m_objStatusBarBottom IsNot Nothing Then
                m_objStatusBarBottom.Invalidate()
            End If
        End If

    End Sub

#End Region

	''' <summary>
	''' Sends the item's total value to the loyalty service as a cash top-up for the item's card.
	''' Cash and points gained are then added to that card's loyalty totals on the transaction.
	''' </summary>
	Private Function HandleStockLinkLoyaltyTopupCashByCard(ByVal objThisEcr As cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objItem As cTransItem, ByVal bValueWasAutoCalc As Boolean) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szText = String.Empty
		objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		' An item already topped up at its current value returns OK without any service call. A
		' 10.00 item succeeds once and later calls skip; if the value becomes 15.00, the full
		' 15.00 is sent again, not the 5.00 difference.
		If objItem.LastTopUpValue = objItem.TotalValue Then
			Return objReturn
		End If

		' The request object is built from global company, location, credentials, licence, version
		' and proxy settings, and it is disposed before returning.
		Dim objLoyaltyRequests As New cPosLinkLoyaltyRequests( _
		   gblOptions.cThisECR, _
		   gblOptions.szAppPath, _
		   cGlobalOptions.GetOption.CompanyCode, _
		   cGlobalOptions.GetOption.LocationCode, _
		   cGlobalOptions.GetOption.WebServiceUserName, _
		   cGlobalOptions.GetOption.WebServicePassword, _
		   gblOptions.objLicenceInfo, _
		   gblOptions.szVersionString, _
		   gblOptions.objProxyDetails)

		' A Nothing result means no reply was parsed, and the error detail then comes from
		' LastException rather than the result.
		Dim objTopUpResult As SoapApis.Loyalty.RedeemStruct = objLoyaltyRequests.TopUpCashByCard( _
		 objItem.CardNoUsed, _
		 objItem.TotalValue)

		If objTopUpResult IsNot Nothing Then
			If objTopUpResult.m_bError = False Then
				Dim objLoyalty As cTransactionItems.cLoyaltyInfo = objTrans.GetLoyaltyInfo( _
					objItem.CardNoUsed, _
					True)

				If objLoyalty IsNot Nothing Then
					' Gains are added to whatever is already recorded for the card, so each
					' successful call increases the totals.
					objLoyalty.m_dAwardedCash += objTopUpResult.m_dCashGained
					objLoyalty.m_lAwardedPoints += objTopUpResult.m_iPointsGained
				End If

				' The processed marker is set only on success, so a failed top-up is tried again
				' on the next call.
				objItem.LastTopUpValue = objItem.TotalValue
			Else
				objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
				objReturn.szText = cUsrTxt.Txt("Failed To TopUp Loyalty")
				' The service's own error text, when present, is appended to the generic failure
				' message on a new line.
				If objTopUpResult.m_szError IsNot Nothing AndAlso objTopUpResult.m_szError.Length > 0 Then
					objReturn.szText &= vbCrLf & objTopUpResult.m_szError
				End If
			End If
		Else
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			objReturn.szText = cUsrTxt.Txt("Failed To TopUp Loyalty")
			If objLoyaltyRequests.LastException.Length > 0 Then
				objReturn.szText &= vbCrLf & objLoyaltyRequests.LastException
			End If
		End If

		objLoyaltyRequests.Dispose()
		objLoyaltyRequests = Nothing

		Return objReturn

	End Function

	''' <summary>
	''' Credits the item's total value to a gift card through the gift card service. The returned
	''' expiry date and balance are recorded on the item.
	''' </summary>
	Private Function HandleNewGiftCard(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objItem As cTransItem) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szText = String.Empty
		objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		' The same processed guard as the loyalty top-up: matching LastTopUpValue and TotalValue
		' returns OK without a call.
		If objItem.LastTopUpValue = objItem.TotalValue Then
			Return objReturn
		End If

		Dim objGiftCard As New cGiftCardRequests( _
				 gblOptions.szAppPath, _
					 cGlobalOptions.GetOption.CompanyCode, _
					 cGlobalOptions.GetOption.LocationCode, _
					 cGlobalOptions.GetOption.WebServiceUserName, _
					 cGlobalOptions.GetOption.WebServicePassword, _
					 gblOptions.cThisECR.EcrNo, _
					 cGlobalOptions.GetOption.LoyaltyWebServiceURL, _
					 cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, _
					 gblOptions.objProxyDetails)

		Dim objPartnerStruct As cGiftCardRequests.cGiftCardCreditDebitResult
		' Training transactions never reach the service. A locally built result with zero balance
		' and no error stands in, so the item is still marked processed.
		If objTrans.TrainingTrack Then
			objPartnerStruct = New cGiftCardRequests.cGiftCardCreditDebitResult
			objPartnerStruct.m_dNewBalance = 0
			objPartnerStruct.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eNOError
			objPartnerStruct.m_szError = String.Empty
		Else
			' The card number, value, scheme, offset, selling clerk and refunded flag all come
			' from the item.
			objPartnerStruct = objGiftCard.CreditGiftCard( _
				  objItem.CardNoUsed, _
				  objItem.TotalValue, _
				  objItem.SchemeNoUsed, _
				  objItem.Offset, _
				  objItem.ClerkSoldItem, _
				  objItem.Refunded)
		End If

		' The error code is tested as a Boolean, so any nonzero code is a failure and its text is
		' returned as-is.
		If objPartnerStruct.m_eErrorCode Then
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			objReturn.szText = objPartnerStruct.m_szError
		Else
			' On success the item takes the new balance and expiry date, and its marker is set so
			' a repeat call skips.
			objItem.LastTopUpValue = objItem.TotalValue
			objItem.CardExpireDate = objPartnerStruct.m_dtExpireDate
			objItem.CardBalance = objPartnerStruct.m_dNewBalance
		End If

		objGiftCard.Dispose()
		objGiftCard = Nothing

		Return objReturn

	End Function

	''' <summary>
	''' Activates a Givex card for the item's total value, once per item, after the transaction
	''' passes CheckNormalTransaction.
	''' </summary>
	Private Function HandleNewGivexCard(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objItem As cTransItem) As KEYRETURN_STRUCT
		Dim objActivate As cGivexComms.cActivationRequest
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szText = String.Empty
		objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		' This replaces the default OK result, so a non-error outcome from the check becomes the
		' starting return value.
		objReturn = CheckNormalTransaction(objTrans, True)
		If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError Then
			Return objReturn
		End If

		If objTrans IsNot Nothing Then
			' Existing reply data means the card was already activated, and the check's result is
			' returned without a new request.
			If objItem.GivexReplyData.Length = 0 Then
				' The Givex connection is prepared before every request, and any nonzero code from
				' it is returned unchanged.
				objReturn = InitGiveEx()
				If objReturn.iRetCode = 0 Then
					objActivate = New cGivexComms.cActivationRequest
					objActivate.CardNo = objItem.CardNoUsed
					objActivate.Amount = objItem.TotalValue
					Dim objResult As cGivexComms.cMakeRequestResult = m_objGivexServ.MakeRequest(objActivate)
					If objResult.m_bError Then
						objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
						objReturn.szText = objResult.m_szError
						' The error title carries the card number only in masked form.
						objReturn.szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card: #1", New String() {cUtilities.MaskCard(objItem.CardNoUsed)})
					Else
						' Storing the reply data is what makes later calls skip activation, and
						' the top-up marker is set with it.
						objItem.GivexReplyData = objActivate.ReplyData
						objItem.LastTopUpValue = objItem.TotalValue
					End If
				End If
			End If
		Else
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			objReturn.szText = cUsrTxt.NoTransaction
		End If

		Return objReturn

	End Function

	''' <summary>
	''' Sends the item's total value to the cashless fund service for the item's card. On success
	''' the value is returned in dRetValue.
	''' </summary>
	Private Function HandleCashLessTopup(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objItem As cTransItem, ByVal objMediaRec As cMediaRec) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szText = String.Empty
		objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		If objTrans Is Nothing Then
			objReturn.szText = cUsrTxt.NoTransaction
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return objReturn
		End If

		' An item without a card number has nothing to credit and returns OK.
		If objItem.CardNoUsed.Length = 0 Then
			Return objReturn
		End If

		' The GUID is created once and kept on the item, so every later call for this item sends
		' the same identifier.
		If objItem.CashLessTransGUID.Length = 0 Then
			objItem.CashLessTransGUID = Guid.NewGuid.ToString
		End If

		' Media number 0 is sent when no media record is given.
		Dim lMediaNo As Long = 0

		If objMediaRec IsNot Nothing Then
			lMediaNo = objMediaRec.m_lMediaNo
		End If

		Dim objCashLessWebServs As New cCashLessRequests( _
			  objThisEcr, _
			  gblOptions.szAppPath, _
			  cGlobalOptions.GetOption.CompanyCode, _
			  cGlobalOptions.GetOption.LocationCode, _
			  cGlobalOptions.GetOption.WebServiceUserName, _
			  cGlobalOptions.GetOption.WebServicePassword, _
			  gblOptions.objProxyDetails)

		Dim objStockLinkRes As cCreditDebitFundResult

		' The date parts come from the ECR's business date, but hour and minute come from the
		' current clock. The type is always eRefund from point of sale, whatever the transaction's
		' own refund state.
		objStockLinkRes = objCashLessWebServs.CreditDebitFund( _
		   objItem.CashLessTransGUID, _
		   objItem.SchemeNoUsed, _
		   objThisEcr.BusinessDate.Day, _
		   objThisEcr.BusinessDate.Month, _
		   objThisEcr.BusinessDate.Year, _
		   Date.Now.Hour, _
		   Date.Now.Minute, _
		   objItem.CardNoUsed, _
		   enumTransType.eRefund, _
		   enumTransSource.ePOINT_OF_SALE, _
		   0, _
		   objItem.TotalValue, _
		   lMediaNo, _
		   "")

		' Nothing is written back to the item on success, so each call sends the request again
		' with the same GUID.
		If objStockLinkRes IsNot Nothing Then
			If objStockLinkRes.m_bError = False Then
				objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
				objReturn.dRetValue = objItem.TotalValue
			Else
				objReturn.szText = objStockLinkRes.m_szError
				objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			End If
		Else
			' A Nothing result takes its error text from LastException.
			objReturn.szText = objCashLessWebServs.LastException
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
		End If
		objCashLessWebServs.Dispose()
		objCashLessWebServs = Nothing
	
		Return objReturn

	End Function

	''' <summary>
	''' Sends a gift card credit or refund for the item through HandlePartnerTransactionProc, and
	''' stores the returned reference and value on the item.
	''' </summary>
	Private Function HandleTopupDidixGiftCard(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objItem As cTransItem, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szText = String.Empty
		objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		If objTrans Is Nothing Then
			objReturn.szText = cUsrTxt.NoTransaction
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return objReturn
		End If

		' Training transactions are rejected outright rather than simulated.
		If objTrans.TrainingTrack Then
			objReturn.szText = cUsrTxt.NotAllowedInTrainingMode
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return objReturn
		End If

		' Only items with no reference and a nonzero value are sent; a zero-value or
		' already-referenced item returns OK untouched.
		If objItem.TransactionRef.Length = 0 AndAlso objItem.TotalValue <> 0 Then
			' The line type is numeric 1 for a normal transaction and 2 when the transaction is a
			' refund.
			Dim eTransType As eGiftLineType = 1
			If objTrans.RefundFlags.IsRefund = True Then
				eTransType = 2
			End If

			' The result object carries the value into the partner call and returns the code,
			' texts, value and reference from it.
			Dim objResult As New cMediaCardResult
			objResult.m_dValue = objItem.TotalValue

			HandlePartnerTransactionProc(objThisEcr, _
			   eTransType, _
				objItem.CardNoUsed, _
				objResult, _
				objCurrentClerk, _
				BaseCurrency, _
				bUnattended)

			' Any nonzero return code is a failure, and the partner call's message box title is
			' passed on.
			If objResult.m_iRetCode Then
				objReturn.szText = objResult.m_szText
				objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
				objReturn.szMsgBoxTitleText = objResult.m_szMsgBoxTitleText
			Else
				' The marker takes the value the partner call left in the result, not TotalValue
				' directly, and the reference stops later resends.
				objItem.LastTopUpValue = objResult.m_dValue
				objItem.TransactionRef = objResult.m_szTransRef
			End If
		End If
		Return objReturn
	End Function

	''' <summary>
	''' Credits or debits a Toggle gift card for the item's value, using settings from the
	''' configured Toggle interface.
	''' </summary>
	Private Function HandleTopupToggleGiftCard(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objItem As cTransItem) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szText = String.Empty
		objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		If objTrans Is Nothing Then
			objReturn.szText = cUsrTxt.NoTransaction
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return objReturn
		End If

		If objTrans.TrainingTrack Then
			objReturn.szText = cUsrTxt.NotAllowedInTrainingMode
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return objReturn
		End If

		' The reference guard ensures a card is charged once per item, and zero-value items skip
		' the call.
		If objItem.TransactionRef.Length = 0 AndAlso objItem.TotalValue <> 0 Then
			' Missing Toggle configuration is reported as an error before any request is built.
			Dim objInterface As cInterfaces.cToggleInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eToggle)

			If objInterface Is Nothing Then
				objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
				objReturn.szText = cUsrTxt.Txt("No Interface Configured")
				Return objReturn
			End If

			Dim objToggleRequests As New cToggleRequests( _
				  objThisEcr, _
				  gblOptions.szAppPath, _
				  objInterface.URL, _
				  objInterface.UserName, _
				  objInterface.Password, _
				  objInterface.MerchantRef, _
				  objInterface.TimeOut, _
				  cGlobalOptions.GetOption.LocationCode, _
				  cGlobalOptions.GetOption.CompanyCode, _
				  objInterface.UnitID, _
				  gblOptions.szVersionString)

			Dim objToggleResult As cToggleRequests.cGiftCardCreditDebitResult
			' Credit is used by default and debit for refund transactions, and both go through
			' DebitGiftCard with that type.
			Dim eTransactionType As cToggleRequests.eTransactionType = cToggleRequests.eTransactionType.eCredit
			If objTrans.RefundFlags.IsRefund = True Then
				eTransactionType = cToggleRequests.eTransactionType.eDebit
			End If
			objToggleResult = objToggleRequests.DebitGiftCard( _
				objItem.CardNoUsed, _
				objItem.TotalValue, _
				eTransactionType)

			' The error code is tested as a Boolean, so any nonzero value is a failure shown with
			' a masked-card title.
			If objToggleResult.m_iErrorCode Then
				objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
				objReturn.szText = objToggleResult.m_szError
				objReturn.szMsgBoxTitleText = cUsrTxt.Txt("Toggle Error Card: #1", New String() {cUtilities.MaskCard(objItem.CardNoUsed)})
			Else
				' The originator reference becomes the item's TransactionRef, which makes the
				' guard above skip later calls. The message goes to StringData1 and the card
				' balance is kept.
				objItem.TransactionRef = objToggleResult.m_szLastOriginator_txn_ref
				objItem.StringData1 = objToggleResult.m_szMessage
				objItem.LastTopUpValue = objItem.TotalValue
				objItem.CardBalance = objToggleResult.m_dBalance
			End If
		End If
		Return objReturn
	End Function

	''' <summary>
	''' Increases a Givex card balance by the item's total value, once per item.
	''' </summary>
	Private Function HandleTopupGivexCard(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objItem As cTransItem) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szText = String.Empty
		objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		If objTrans Is Nothing Then
			objReturn.szText = cUsrTxt.NoTransaction
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return objReturn
		End If

		If objTrans.TrainingTrack Then
			objReturn.szText = cUsrTxt.NotAllowedInTrainingMode
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return objReturn
		End If

		' Length is tested as a Boolean: any stored reply data means the increment was already
		' done, and OK is returned.
		If objItem.GivexReplyData.Length Then
			Return objReturn
		End If

		' A nonzero return from preparing the Givex connection aborts with that result.
		objReturn = InitGiveEx()
		If objReturn.iRetCode Then
			Return objReturn
		End If

		Dim objIncrement As New cGivexComms.cIncrementBalance
		objIncrement.CardNo = objItem.CardNoUsed
		objIncrement.Amount = objItem.TotalValue

		Dim objResult As cGivexComms.cMakeRequestResult = m_objGivexServ.MakeRequest(objIncrement)
		If objResult.m_bError Then
			objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			objReturn.szText = objResult.m_szError
			objReturn.szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card: #1", New String() {cUtilities.MaskCard(objItem.CardNoUsed)})
			Return objReturn
		End If

		' Stored reply data marks the item as done for the guard above.
		objItem.GivexReplyData = objIncrement.ReplyData
		objItem.LastTopUpValue = objItem.TotalValue

		Return objReturn
	End Function

	''' <summary>
	''' Starts the drinks exchange sender when its interface is configured and enabled, and
	''' otherwise stops any running sender.
	''' </summary>
	Private Sub InitDrinksExchange(ByRef objLabel As Label)
		Dim objIface As cInterfaces.cDrinkExchangeInterface
		objIface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eDrinksExchane)

		If objIface IsNot Nothing AndAlso objIface.Enabled = True Then
			UpdateControlText(objLabel, "Starting DrinksExchange")
			' One sender is kept and reused across calls, while StartThread runs with the
			' application path on every enabled call.
			If m_objDrinksExchange Is Nothing Then
				m_objDrinksExchange = New cDrinksExchangeSending
			End If
			m_objDrinksExchange.StartThread(gblOptions.szAppPath)
		Else
			StopDrinksExchange()
		End If
	End Sub

	''' <summary>
	''' Clearing the reference after stopping makes the next enabled start create a fresh sender.
	''' </summary>
	Private Sub StopDrinksExchange()
		If m_objDrinksExchange IsNot Nothing Then
			m_objDrinksExchange.StopThread()
			m_objDrinksExchange = Nothing
		End If
	End Sub
End Class
