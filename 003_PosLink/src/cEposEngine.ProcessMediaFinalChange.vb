Option Strict On
Option Explicit On

Imports PosLink
Imports EposDatabase.cTransaction.cCardProcessingRec
Imports PosLink.frmMain.GlobalVariables
Imports Newtonsoft.Json
Imports EposDatabase
Imports System.Convert
Imports System.Math
Imports PosLink.EngineEnums
Imports CustomControl
Imports System.Web
Imports EposDatabase.cUDFCommon
Imports SoapApis
Imports System.Xml.Serialization
Imports EposComms
Imports EposDatabase.cTransaction
Imports EposDatabase.cSalesBroadcast
Imports System.Windows.Forms

Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase


    'Process the media final transaction (tender or change)
    Private Sub ProcessMediaFinal_Change(ByVal szAppPath As String, ByVal lCIDTotal As Int64, ByVal dRoundedChange As Decimal, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As EposDatabase.cClerkRec,
                                              ByVal objThisECR As EposDatabase.cECRRec, ByVal dSaleDiff As Double, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast,
                                              ByRef objTransaction As EposDatabase.cTransaction, ByVal objCCTVDevice As cCCTVDevice, ByRef objRetValue As cProcessMediaFinalResult, ByRef dActualChange As Decimal, ByRef szChangeSymbol As String)
        Dim objItem As EposDatabase.cTransItem

        'Init vars
        objRetValue.m_bComplete = True

        'Check for sale diff
        If dSaleDiff <> 0.0# Then
            'Add sale rounding line
            objTransaction.AddSaleRounding(objJournal, CurrencySymbolFormatted, objMediaRec, objCurrentClerk, objThisECR, dSaleDiff, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
        End If

        'Check for media, this could be a "no change given"
        If objMediaRec IsNot Nothing Then
            ' With zero change no change or no-change-given line is added, but the journal below
            ' is still updated with whatever dActualChange and szChangeSymbol already hold.
            If dRoundedChange <> 0 Then
                Dim objChangeMedia As EposDatabase.cMediaRec

                'First get change media
                objChangeMedia = objTransaction.ChangeMedia(objMediaRec)

                'Now make sure this is not a "no change given"
                If objChangeMedia.m_bNoChangeGiven = False Then
                    'If we are giving change in a Loyalty points value type, the loyalty scheme is no longer used
                    'and we don't know the card number (tender media is a card, but change may not be a card media)
                    'Therefor we need to get the loyalty scheme details if we can be sure there's not enough card
                    'tender given to cover the change (only one loyalty scheme can be used on a sale - our rules)
                    If objChangeMedia.MediaType = EposDatabase.cMediaRec.eNumMediaTypes.ChangePoints Then
                        Dim objLineItem As EposDatabase.cTransItem

                        'Now get one of the loyalty scheme line entries (if this is not present, the card tender amount
                        'is not enough to cover change, the change points is on its own and has its own card number which we need)
                        objLineItem = objTransaction.GetLineItem(cTransItem.eLineTypes.LoyaltySchemeNoUsed)
                        ' Without a LoyaltySchemeNoUsed line no points are booked here, but the
                        ' change line below is still added.
                        If objLineItem IsNot Nothing Then
                            'Create the PosLink loyalty object
                            Dim objFenrozaLoyalty As cPosLinkLoyaltyRequests = New cPosLinkLoyaltyRequests(objThisECR, szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName,
                                                                                                             cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                            ' Points are booked as a negative amount, so change of 2.50 is sent as
                            ' -2.5 points against the card and scheme on the loyalty line.
                            Dim objResult As SoapApis.Loyalty.AddEmployeeTransactionResult

                            'Get the value remaining on the loyalty card
                            objResult = objFenrozaLoyalty.AddEmployeeTransaction(String.Empty, objLineItem.CardNoUsed, objCurrentClerk.ClerkID, CInt(objLineItem.SchemeNoUsed), Date.Now, SoapApis.PosLinkLoyaltyWebService.eNumTransType.Used, SoapApis.PosLinkLoyaltyWebService.eNumValueType.Points, CDbl(dRoundedChange * -1), -1, String.Empty)

                            'Check result
                            If objResult IsNot Nothing Then
                                ' An error only sets the return code and text. m_bComplete stays
                                ' True and the change line is still added, so callers must check
                                ' m_iRetCode.
                                If objResult.m_bError = True Then
                                    'Stop the order being paid
                                    'Sales legder entries will be reset at login
                                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                                    objRetValue.m_szText = objResult.m_szError
                                End If
                            Else
                                'Stop the order being paid
                                'Sales legder entries will be reset at login
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                ' A Nothing result is treated like an error, using the request
                                ' object's last exception as the message.
                                objRetValue.m_szText = objFenrozaLoyalty.LastException
                            End If

                            ' Disposal runs whether the booking succeeded or failed, because both
                            ' paths fall through to here.
                            objFenrozaLoyalty.Dispose()
                            objFenrozaLoyalty = Nothing
                        End If
                    End If

                    'Add the actual change
                    objItem = objTransaction.AddChangeLine(objJournal, CurrencySymbolFormatted, objChangeMedia, objCurrentClerk, objThisECR, CDbl(dRoundedChange), objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRetValue.m_dRoundedPayTotal, objRetValue.m_dRoundedSaleTotal, BaseCurrency)
                    ' If no line is returned, dActualChange and szChangeSymbol keep the values the
                    ' caller passed in.
                    If objItem IsNot Nothing Then
                        ' The value is read back from the added line rather than taken from
                        ' dRoundedChange, so the journal gets the amount that was actually
                        ' recorded.
                        dActualChange = CDec(objItem.TotalValue)
                        szChangeSymbol = objItem.CurrencySymbol
                    End If
                Else
                    'Display no change given
                    objTransaction.AddNoChangeGiven(objJournal, objChangeMedia, objCurrentClerk, objThisECR, CDbl(dRoundedChange), objRearForm, objRearDisplay, objSalesBroadcast, lCIDTotal, objCCTVDevice)
                    ' szChangeSymbol is left unchanged on this path.
                    dActualChange = 0
                End If
            End If

            'Last but most important, we have to add the change value to the split value as
            'the tender, not the change value has already been added to get the total value
            'in the journal. Therefore we would have a mismatch when we save the journal and
            'everything in the database will be out by the amount of change
            If objJournal IsNot Nothing Then
                'Now add the actual change as "SubTotalAsChange" to the journal
                'We don't add change to the subtotal until here (final adding of lines) so we can analyse over the top of this value to get a "change to be paid",
                'part/full/none change paid would be - total change - Abs(subtotalaschange)
                'SubTotal used by transAnalysePayment, SubTotalAsChange (change actually given) used by ProcessSaveJournalFile and transACK
                objJournal.ChangeCurrencySymbol = szChangeSymbol
                objJournal.SubTotalAsChange = True
                ' For a 20.00 tender on a 17.50 sale, SubTotal becomes 2.5 here, replacing the
                ' tender-based value with the change actually given.
                objJournal.SubTotal = CDbl(dActualChange)

                ' Called only after the symbol, flag and SubTotal are all set.
                objJournal.SafeUpdate()
            End If
        End If
    End Sub

End Class
End Namespace
