' Applies a payment result reported by the payment manager to a stored, tracked transaction, and
' returns receipt text and whether the transaction may be unlocked. ProcessBillResultPayMgr
' decodes the reply. For a successful payment it loads the tracking row under m_TrackUpdateLock,
' rebuilds the transaction from that row's track path, and picks a clerk through GetClerkForTrans
' and a media record. It then posts cash back, charity, gratuity and the paid amount, finalizes
' the media and saves the transaction back to the same path. An unsuccessful payment skips all
' posting and only leads to the transaction being unlocked.
Imports CustomControl
Imports EposDatabase
Imports SoapApis
Imports zxing

Partial Public Class cILinkSession

  ''' <summary>
  ''' The result type is set on the record before DecodeReply parses szDataString, so the decoded
  ''' fields reflect that type. A lTrackMasterID of zero or less only logs and returns a fresh
  ''' result without touching any transaction or lock.
  ''' </summary>
  Private Function ProcessBillResultPayMgr(ByVal eResultType As ciLinkResRec.eResultRecordType, ByVal szDataString As String, ByVal lTrackMasterID As Long, ByVal lBillPos As Long) As cProcessBillResult
    Dim objResult As New cProcessBillResult
    Dim objKeyEvent As New PosLinkKeyEventArgs
    ' These outputs and objKeyEvent exist only to satisfy the engine's top-up and finalize calls;
    ' their values are not read afterwards.
    Dim iRetCode, iOption, iForceReceiptLevel As Integer
    Dim objMedia As cMedia
    Dim szErr As String
    Dim objTrans As cTransaction
    Dim objClerk As cClerkRec
    Dim objTracking As cTrackingMaster
    Dim objTrackRec As cTrackMasterRec
    Dim objCurrencySettings As cGlobalSettings.cCurrencySettings
    Dim szTransRef As String
    Dim lThisEcrID As Long
    Dim objEftMedia As cMediaRec
    Dim ePayType As ciLinkResRec.ePayType

    If lTrackMasterID > 0 Then
      ' Receipt text starts empty and stays empty unless a payment line reaches ProcessMediaFinal.
      objResult.m_szReceiptText = String.Empty

      objResult.m_objResultRec.ResultType = eResultType
      objResult.m_objResultRec.DecodeReply(szDataString)

      cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " ProcessBillResultPayMgr - BILLRESULT Got Data: " + szDataString + " Transaction OK = " + CStr(objResult.m_objResultRec.TransactionOK) + " ID = " + CStr(lTrackMasterID) + " BillPOS = " + CStr(lBillPos) + " CardType: " + objResult.m_objResultRec.CardType + " MCN: " + objResult.m_objResultRec.MaskedCardNo)

      If objResult.m_objResultRec.TransactionOK Then
        ' Reading, updating and writing back the tracked transaction all happen inside this lock,
        ' so results sharing m_TrackUpdateLock cannot interleave their loads and saves.
        SyncLock m_TrackUpdateLock

          objTracking = New cTrackingMaster
          objTrackRec = Nothing

          objCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)

          ' The row is fetched by its numeric ID; an empty result set means the tracking record no
          ' longer exists.
          If objTracking.Open("Select * From " + objTracking.TableName + " Where ID=" + CStr(lTrackMasterID), False) Then
            If Not objTracking.EOF Then

              objTrackRec = New cTrackMasterRec
              objTrackRec.InitFromDatabase(objTracking)

              szErr = String.Empty
              ' Deserialize signals failure by returning Nothing, with the reason left in szErr
              ' for the log below.
              objTrans = cTransaction.Deserialize(objTrackRec.GetTrackPath(m_szAppPath), False, szErr)
              If objTrans IsNot Nothing Then

                'get the ECR being used on this trans
                lThisEcrID = objTrans.GetLastEcrLocationUsed(m_objThisEcr)

                ' A refund transaction relabels the decoded reply as a refund before any amounts
                ' are posted against it.
                If objTrans.RefundFlags.IsRefund Then
                  objResult.m_objResultRec.TransactionType = cOciusBRecord.eTransactionType.eRefund
                  cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " BILLRESULT Set TransType To REFUND")
                End If

                If (lBillPos > 0) Then
                  ' lBillPos is one-based. For example, a bill position of 3 selects
                  ' TransactionPos 2, while zero or less leaves the stored position as it was.
                  objTrans.TransactionPos = CInt(lBillPos - 1)
                End If

                objEftMedia = Nothing

                ' The clerk comes from the configured bill manager clerk rule; a Nothing result
                ' stops all posting further down.
                objClerk = GetClerkForTrans(objTrans, objTrackRec, cLog.eLogType.BillManager)

                objMedia = New cMedia
                Dim objLocalMediaRec As cMediaRec = Nothing
                ePayType = objResult.m_objResultRec.PayType
                ' Cash replies use the configured cash media number; any other pay type is treated
                ' as a card and uses the EFT media number.
                If ePayType = ciLinkResRec.ePayType.eCash Then
                  cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " ProcessBillResultPayMgr Handle PayType CASH")
                  objEftMedia = objMedia.FindCache(m_iCashMediaNo)
                  ' The fallback takes the first cash-type record the cache enumeration yields, so
                  ' when several exist, which one is used depends on cache order.
                  If objEftMedia Is Nothing Then
                    'try and find cash media
                    If objMedia.GetCache IsNot Nothing Then
                      For Each objDICRec As DictionaryEntry In objMedia.GetCache
                        objLocalMediaRec = CType(objDICRec.Value, cMediaRec)
                        If objLocalMediaRec.MediaType = cMediaRec.eNumMediaTypes.eCash Then
                          objEftMedia = objLocalMediaRec
                          Exit For
                        End If
                      Next
                    End If
                  End If
                Else
                  cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " ProcessBillResultPayMgr Handle PayType CARD")
                  objEftMedia = objMedia.FindCache(m_iEFTMediaNo)
                  ' Same fallback as for cash, but matching the first EFTPOS-type record in the
                  ' cache.
                  If objEftMedia Is Nothing Then
                    'try and find EFT media
                    If objMedia.GetCache IsNot Nothing Then
                      For Each objDICRec As DictionaryEntry In objMedia.GetCache
                        objLocalMediaRec = CType(objDICRec.Value, cMediaRec)
                        If objLocalMediaRec.MediaType = cMediaRec.eNumMediaTypes.eEFTPOS Then
                          objEftMedia = objLocalMediaRec
                          Exit For
                        End If
                      Next
                    End If
                  End If
                End If

                ' Without both a clerk and a media record nothing is posted and the transaction is
                ' not re-saved, yet m_bUnlock is still set below, so the transaction is released
                ' unchanged.
                If objClerk IsNot Nothing AndAlso objEftMedia IsNot Nothing Then

                  szTransRef = GetTransRef(Me.ClientIP) 'tranref is used just for the link them together so multiple items paid with the same card will be grouped together
                  Dim lSwapMedia As Long = 0
                  Dim szGuestNo As String = String.Empty

                  'CASH BACK
                  If objResult.m_objResultRec.CashBack <> 0 Then
                    ' Each extra amount is posted only when non-zero and before the main payment,
                    ' so it is already on the transaction when ProcessMediaFinal runs.
                    objTrans.AddEFTCashBack(Nothing, objCurrencySettings.CurrencySymbol, CDbl(objResult.m_objResultRec.CashBack), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cGlobalOptions.GetOption.CashBackMediaNo, 0, String.Empty, objEftMedia, 0, 0, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EFTPosPrintOwnText), 0, String.Empty, lThisEcrID, cTransItem.eAddSource.ePayMgr, False, objCurrencySettings.BaseCurrency)
                  End If

                  'CHARITY DONATION (MOTO PAY ONLY)
                  If objResult.m_objResultRec.CharityDonation <> 0 Then
                    objTrans.AddEFTCharityDonation(Nothing, objCurrencySettings.CurrencySymbolFormatted, CDbl(objResult.m_objResultRec.CharityDonation), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, 0, cTransItem.eAddSource.ePayMgr, False, 0)
                  End If

                  'GRATUITY (PAYPAL ONLY AT PRESENT)
                  If objResult.m_objResultRec.Gratuity <> 0 Then
                    objTrans.AddEFTGratuity(Nothing, objCurrencySettings.CurrencySymbol, CDbl(objResult.m_objResultRec.Gratuity), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cTransItem.eAddSource.ePayMgr, szTransRef)
                  End If

                  ' Receipt number and on/off state are worked out once here and passed to
                  ' whichever ProcessMediaFinal call runs.
                  Dim objReceiptStatus As cBillManager.BillManagerReceiptOption = cBillManager.GetReceiptStatus(m_szAppPath, objTrans, m_bReceiptAlwaysOn, m_bReceiptOn, m_iBillManagerPrinterNo)

                  Dim objEFTCardMapping As New cEFTCardMappings
                  ' The card type may map to a swap media that replaces the EFT media for the main
                  ' payment; the mapped guest name is used only when no swap media applies.
                  Dim objResults As cEFTCardMappings.CheckSwapMediaResult = objEFTCardMapping.CheckSwapMedia(m_szAppPath, objResult.m_objResultRec.CardType, cLog.eLogType.BillManager)

                  lSwapMedia = objResults.m_lSwapMedia
                  szGuestNo = objResults.m_szGuestName

                  Dim objSwapMediaRec As cMediaRec = Nothing
                  ' A swap number with no cached record leaves objSwapMediaRec as Nothing, so the
                  ' payment falls back to the EFT or cash media.
                  If lSwapMedia > 0 Then
                    objSwapMediaRec = objMedia.FindCache(lSwapMedia)
                  End If

                  Dim objTransItem As cTransItem = Nothing

                  Dim szTrackDesc As String = String.Empty

                  If objTrans IsNot Nothing Then
                    szTrackDesc += " " + objTrans.TrackDescription
                  End If

                  ' The paid line is added only when the reply returns a non-zero total; otherwise
                  ' only the extras above are saved with the transaction.
                  If objResult.m_objResultRec.TotalValueReturned <> 0 Then

                    ' Top-up handling runs with the same media record that AddMedia then uses for
                    ' the payment line.
                    If objSwapMediaRec Is Nothing Then
                      m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iRetCode, iOption, iForceReceiptLevel, True, objEftMedia, objClerk, objKeyEvent, Nothing, True, Nothing, Nothing, Nothing)
                      objTransItem = objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objEftMedia, CDbl(objResult.m_objResultRec.TotalValueReturned), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, Nothing, szGuestNo, 0, objResult.m_objResultRec.CardToken, String.Empty, String.Empty, 0, 0, 0, 0, szTransRef, 1, False, lThisEcrID, 0, cTransItem.eAddSource.ePayMgr, String.Empty, String.Empty, 0, objResult.m_objResultRec.CardNoHash, 0, 0, Nothing, objResult.m_objResultRec.AuthCode, objCurrencySettings.BaseCurrency, Nothing, String.Empty, String.Empty, String.Empty, Nothing, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                    Else
                      m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iRetCode, iOption, iForceReceiptLevel, True, objSwapMediaRec, objClerk, objKeyEvent, Nothing, True, Nothing, Nothing, Nothing)
                      ' The swap media path passes an empty guest name, unlike the EFT path.
                      objTransItem = objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objSwapMediaRec, CDbl(objResult.m_objResultRec.TotalValueReturned), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, Nothing, String.Empty, 0, objResult.m_objResultRec.CardToken, String.Empty, String.Empty, 0, 0, 0, 0, szTransRef, 1, False, lThisEcrID, 0, cTransItem.eAddSource.ePayMgr, String.Empty, String.Empty, 0, objResult.m_objResultRec.CardNoHash, 0, 0, Nothing, objResult.m_objResultRec.AuthCode, objCurrencySettings.BaseCurrency, Nothing, String.Empty, String.Empty, String.Empty, Nothing, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                    End If

                    ' Stage two of the top-up receives the newly added item and the EFT or cash
                    ' media record, even when a swap media was used for the item.
                    m_objEngine.CheckTopupStage2(m_objThisEcr, Nothing, objTrans, objTransItem, objEftMedia, objClerk, objKeyEvent, CDec(CDbl(objResult.m_objResultRec.TotalValueReturned)), Nothing, True, Nothing, Nothing, Nothing, Nothing)
                    If objTransItem IsNot Nothing Then
                      szTrackDesc += " Media: " + CStr(objTransItem.Offset) + " - " + objTransItem.Description + " Val: " + CStr(objTransItem.TotalValue)
                    End If

                    Dim objFinalResult As cProcessMediaFinalResult
                    If objSwapMediaRec IsNot Nothing Then
                      cLog.Log(m_szAppPath, cLog.eLogType.BillManager, "ProcessBillResultPaymgr Using Swap Media: " + CStr(objSwapMediaRec.m_lMediaNo) + " " + objSwapMediaRec.Description)
                      objFinalResult = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objSwapMediaRec, False, -1, objTransItem, True, objClerk, 0, objReceiptStatus.ReceiptNo, Nothing, False, False, objKeyEvent, Nothing, True, False, Nothing, lThisEcrID, cTransItem.eAddSource.ePayMgr, Nothing, Nothing, Nothing, False, False, objReceiptStatus.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eUnknown, cPepperRequests.ePrintOption.eNone)
                    Else
                      cLog.Log(m_szAppPath, cLog.eLogType.BillManager, "ProcessBillResultPaymgr Using Card Media: " + CStr(objEftMedia.m_lMediaNo) + " " + objEftMedia.Description)
                      objFinalResult = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objEftMedia, False, -1, objTransItem, True, objClerk, 0, objReceiptStatus.ReceiptNo, Nothing, False, False, objKeyEvent, Nothing, True, False, Nothing, lThisEcrID, cTransItem.eAddSource.ePayMgr, Nothing, Nothing, Nothing, False, False, objReceiptStatus.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eUnknown, cPepperRequests.ePrintOption.eNone)
                    End If

                    ' The receipt text is copied regardless of the return code, so a warning
                    ' result can still carry text.
                    objResult.m_szReceiptText = objFinalResult.m_szReceiptText

                    ' A non-zero return code is only logged; processing continues and the
                    ' transaction is still written back.
                    If objFinalResult.m_iRetCode <> 0 Then
                      cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " **** WARNING  ProcessBillResultPaymgr ProcessMediaFinal Returned: " + CStr(objFinalResult.m_iRetCode) + " " + objFinalResult.m_szText + " ****")
                    Else
                      cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " ProcessBillResultPaymgr ProcessMediaFinal Returned OK")
                    End If
                  End If

                  If objTrans IsNot Nothing Then
                    cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " **** TRANS NOT YET FINAL ****" + szTrackDesc)
                    'write this new state out
                    m_objEngine.WritePendingSales(objTrans, m_szAppPath, m_objThisEcr, m_dtBusDate, False, m_iSendSalesToTerminal, 0, objClerk, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendRevenueTotals))
                    SerializeWithVerify("BILLRESULT", objTrans, objTrackRec.GetTrackPath(m_szAppPath))
                  Else
                    cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " **** TRANS FINAL ****" + szTrackDesc)
                    objResult.m_bComplete = True
                  End If
                End If

                ' Set whenever the transaction deserialized, whether or not anything was posted;
                ' if the row is missing or deserialization fails, it stays unset and the
                ' transaction remains locked.
                objResult.m_bUnlock = True

              Else
                cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " ProcessBillResultPayMgr - De-Serialize Failed For BILLRESULT Err: " + szErr)
              End If
            Else
              cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " ProcessBillResultPayMgr - ProcessBill Result Failed To Find TrackMaster Record ID: " + CStr(objResult.m_objResultRec.TrackMasterRecID))
            End If
          Else
            cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " ProcessBillResultPayMgr - Query Failed: " + "Select * From " + objTracking.TableName + " Where ID=" + CStr(objResult.m_objResultRec.TrackMasterRecID))
          End If
          ' Close runs whether or not Open succeeded, and before the lock is released.
          objTracking.Close()
        End SyncLock
      Else
        ' An unsuccessful payment posts nothing but still releases the transaction so it can be
        ' paid again.
        objResult.m_bUnlock = True
      End If

      If objResult.m_bUnlock Then
        ' Unlocking happens outside m_TrackUpdateLock, after the save has completed.
        UnlockTransaction(lTrackMasterID)
      End If
    Else
      ' Only logged; the returned result carries no receipt text and no completion or unlock
      ' flags.
      cLog.Log(m_szAppPath, cLog.eLogType.BillManager, Me.ClientIP + " No TrackMasterID In ProcessBillResultPayMgr")
    End If

    Return objResult
  End Function

  ''' <summary>
  ''' Chooses the clerk to post a bill manager payment under, from m_eBillManagerClerkType. Any type
  ''' other than the two handled cases, and any lookup that finds nothing, falls back to the
  ''' transaction's last active clerk.
  ''' </summary>
  Private Function GetClerkForTrans(ByVal objTrans As cTransaction, ByVal objTrackRec As cTrackMasterRec, ByVal eLogID As cLog.eLogType) As cClerkRec
    Dim objClerk As cClerkRec = Nothing
    Dim objClerkInterface As New cClerk
    Select Case m_eBillManagerClerkType
      Case cECRRec.eBillMgrClerkType.eAlwaysUseLastKeyed
        cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")
        ' The last keyed clerk comes straight from the transaction, so no cache lookup is needed.
        objClerk = objTrans.LastActiveClerk
      Case cECRRec.eBillMgrClerkType.eOrderOwner
        cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " + CStr(objTrackRec.m_lFirstClerkSoldItem))
        ' An owner number of zero or less skips the cache lookup and drops to the default below.
        If objTrackRec.m_lFirstClerkSoldItem > 0 Then
          objClerk = objClerkInterface.FindCache(objTrackRec.m_lFirstClerkSoldItem)
          If objClerk Is Nothing Then
            cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " + CStr(objTrackRec.m_lFirstClerkSoldItem))
          End If
        End If
    End Select

    ' This default also covers the order-owner case when the owner clerk is not in the cache.
    If objClerk Is Nothing Then
      cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")
      objClerk = objTrans.LastActiveClerk
    End If

    If objClerk IsNot Nothing Then
      cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " + objClerk.ClerkNumberAndName)
    Else
      cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")
    End If

    ' Returns Nothing only when the transaction has no last active clerk and no earlier rule found
    ' one; the caller then posts no payment.
    Return objClerk
  End Function

End Class
