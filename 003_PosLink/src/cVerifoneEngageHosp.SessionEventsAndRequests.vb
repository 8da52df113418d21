' Applies payment results reported by terminal sessions to a saved sale, tracks client IPs whose
' sessions failed, detaches handlers when a session ends, and builds JSON payloads for display and
' input requests. For a payment result, the tracking row for the bill is read from the database
' and the transaction is loaded from its track file. A tender line is added, the media is
' finalised through the engine, and then the transaction is either written back to its track file
' or marked complete in the event args. The failed-IP table and the active-session table are
' shared with the rest of the class, and each has its own lock. Each nested request class wraps a
' message header and a request body inside a "SaleToPOIRequest" JSON element.
Imports EposDatabase
Imports Newtonsoft.Json
Imports CustomControl
Imports System.Net.WebSockets
Imports WebSocketSharp


Partial Public Class cVerifoneEngageHosp

    ''' <summary>
    ''' Holds the outcome of starting a server: an error flag and an error message.
    ''' </summary>
    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String

        ''' <summary>
        ''' Starts the message as an empty string rather than Nothing, so callers can concatenate or
        ''' log it without a null check.
        ''' </summary>
        Public Sub New()
            m_szError = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' Handles a payment result from a session by loading the sale from its track file, adding the
    ''' authorised tender and any cashback, charity or gratuity lines, and finalising the media
    ''' through the engine. The receipt text and the completion flag are returned to the session
    ''' through args.
    ''' </summary>
    Private Sub OnTransactionResult(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        ' The whole read, update and write-back of a track file runs under this lock, so two
        ' results handled by this instance cannot interleave on the same file.
        SyncLock m_TrackUpdateLock
            Dim objTracking As New cTrackingMaster
            Dim objTrackMaster As cTrackMasterRec = Nothing
            Dim szError As String
            Dim objTrans As cTransaction
            ' Supplies the currency symbol and base currency used for every line added below.
            Dim objCurrency As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)
            Dim objCashMedia As cMediaRec
            Dim objClerk As cClerkRec
            Dim objMedia As cMedia
            Dim lLocationID As Long
            Dim objKeyEventArgs As New PosLinkKeyEventArgs
            Dim objTransItem As cTransItem
            Dim iButtonPressed As Integer
            Dim iAccountPressed As Integer
            Dim iCustomerNo As Integer
            Dim szCardToken As String
            Dim objReceiptResult As cBillManager.BillManagerReceiptOption
            Dim lSwapMedia As Long
            Dim szSwapName As String
            Dim objSwapMedia As cMediaRec
            Dim objMediaResult As cProcessMediaFinalResult

            ' The tracking row is looked up by the bill's ID. Its track path locates the
            ' serialized transaction, and Close runs after every branch below, including a failed
            ' Open.
            If objTracking.Open("Select * From " & objTracking.TableName & " Where ID=" & args.m_objBillRec.m_lID, False) = True Then
                If Not objTracking.EOF Then
                    objTrackMaster = New cTrackMasterRec


                    objTrackMaster.InitFromDatabase(objTracking)

                    szError = String.Empty
                    ' On failure this returns Nothing and fills szError, which is only logged; the
                    ' sale is left untouched.
                    objTrans = cTransaction.Deserialize(objTrackMaster.GetTrackPath(m_szAppPath), False, szError)

                    If Not objTrans Is Nothing Then

                        ' The location from the last ECR used is passed to every media and
                        ' cashback line added for this result.
                        lLocationID = objTrans.GetLastEcrLocationUsed(m_objThisEcr)

                        If objTrans.RefundFlags.IsRefund = True Then
                            cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT Set TransType To REFUND")
                        End If

                        ' Only a positive position from the bill overrides the transaction's own
                        ' position; zero or a negative value keeps what was deserialized.
                        If args.m_objBillRec.m_iTransPos > 0 Then
                            objTrans.TransactionPos = args.m_objBillRec.m_iTransPos
                        End If

                        objCashMedia = Nothing
                        objClerk = GetClerkForTrans(objTrans, objTrackMaster, m_eLogID)
                        objMedia = New cMedia
                        Dim objMed As cMediaRec = Nothing

                        ' A subtotal is prepared first when the sale has not had one, so that
                        ' tender lines are added to a subtotalled transaction.
                        If objTrans.DoneSubTotal = False Then
                            m_objEngine.PrepareSubTotal(Nothing, m_szAppPath, False, objTrans, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, objKeyEventArgs, True, False, False, False, m_eLogID)
                        End If

                        ' Cash results look up the configured cash media; every other payment type
                        ' is treated as card and looks up the configured EFT media.
                        Select Case args.m_ePaymentType
                            Case cSession.ePaymentTypeOptions.eCash
                                cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT Handle PayType CASH")
                                ' When the configured number is missing from the media cache, the
                                ' first cache entry of the matching media type is used instead.
                                ' Hashtable order is unspecified, so if the cache holds two cash
                                ' medias, either one may be chosen. If none matches, objCashMedia
                                ' stays Nothing and the result is rejected further down.
                                objCashMedia = objMedia.FindCache(m_iCashMediaNo)

                                If objCashMedia Is Nothing Then
                                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT CASH MEDIA NOT FOUND: " & m_iCashMediaNo)

                                    Dim objCache As Hashtable
                                    objCache = objMedia.GetCache

                                    If Not objCache Is Nothing Then
                                        For Each oDictionary As DictionaryEntry In objCache
                                            objMed = CType(oDictionary.Value, cMediaRec)

                                            If objMed.MediaType = cMediaRec.eNumMediaTypes.eCashMedia Then
                                                objCashMedia = objMed
                                                cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT Got Cash Media From Array: " & objCashMedia.m_lMediaNo & " " & objCashMedia.Description)
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT Got Cash Media: " & m_iCashMediaNo & " " & objCashMedia.Description)
                                End If
                            Case Else
                                cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT Handle PayType CARD")
                                objCashMedia = objMedia.FindCache(m_iEFTMediaNo)

                                If objCashMedia Is Nothing Then
                                    Dim objCache As Hashtable
                                    objCache = objMedia.GetCache

                                    If Not objCache Is Nothing Then
                                        For Each oDictionary As DictionaryEntry In objCache
                                            objMed = CType(oDictionary.Value, cMediaRec)

                                            If objMed.MediaType = cMediaRec.eNumMediaTypes.eCardMedia Then
                                                objCashMedia = objMed
                                                cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT Got CARD Media From Array: " & objCashMedia.m_lMediaNo & " " & objCashMedia.Description)
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT Got CARD Media: " & m_iEFTMediaNo & " " & objCashMedia.Description)
                                End If
                        End Select


                        ' Both a clerk and a media are required. If either is missing, the result
                        ' is only logged and nothing is added or saved.
                        If Not objClerk Is Nothing Then
                            If Not objCashMedia Is Nothing Then


                                ' The result's TransRef serves as the card token for the tender
                                ' line and for any gratuity line.
                                szCardToken = args.m_objTransactionResult.TransRef
                                lSwapMedia = 0
                                szSwapName = String.Empty

                                ' Comparing a value type with Nothing compares it with its
                                ' default, so a zero cashback, donation or gratuity adds no line.
                                ' Cashback is booked against the global cashback media number.
                                If args.m_objTransactionResult.m_dCashBackTotal <> Nothing Then
                                    objTrans.AddEFTCashBack(Nothing, objCurrency.CurrencySymbol, args.m_objTransactionResult.m_dCashBackTotal, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cGlobalOptions.GetOption.CashBackMediaNo, 0, String.Empty, objCashMedia, 0, Nothing, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFreeCashBack), 0, String.Empty, lLocationID, cTransItem.eAddSource.eEFTPOS, False, objCurrency.BaseCurrency)
                                End If

                                If args.m_objTransactionResult.m_dCharityDonationValue <> Nothing Then
                                    objTrans.AddEFTCharityDonation(Nothing, objCurrency.CurrencySymbolFormatted, args.m_objTransactionResult.m_dCharityDonationValue, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, 0, cTransItem.eAddSource.eEFTPOS, False, 0)
                                End If

                                If args.m_objTransactionResult.m_dGratuityTotal <> Nothing Then
                                    objTrans.AddEFTGratuity(Nothing, objCurrency.CurrencySymbol, args.m_objTransactionResult.m_dGratuityTotal, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cTransItem.eAddSource.eEFTPOS, szCardToken)
                                End If


                                ' The receipt number and receipt-on flag are computed here, before
                                ' finalisation, and are passed into ProcessMediaFinal.
                                objReceiptResult = cBillManager.GetReceiptStatus(m_szAppPath, objTrans, m_bReceiptAlwaysOn, m_bReceiptOn, m_iBillManagerPrinterNo)

                                Dim objSwapResult As cEFTCardMappings.CheckSwapMediaResult
                                ' The card type may map to a swap media. It is used only if its
                                ' number is positive and the number is found in the media cache;
                                ' otherwise the card or cash media found above is used.
                                objSwapResult = (New cEFTCardMappings).CheckSwapMedia(m_szAppPath, args.m_objTransactionResult.CardType, m_eLogID)


                                lSwapMedia = objSwapResult.m_lSwapMedia
                                szSwapName = objSwapResult.m_szGuestName

                                objSwapMedia = Nothing
                                If lSwapMedia > 0 Then
                                    objSwapMedia = objMedia.FindCache(lSwapMedia)
                                End If

                                objTransItem = Nothing

                                If objSwapMedia Is Nothing Then
                                    m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iButtonPressed, iAccountPressed, iCustomerNo, True, objCashMedia, objClerk, objKeyEventArgs, Nothing, True, Nothing, Nothing, Nothing)
                                    ' In the non-swap branch, the guest name from the mapping is
                                    ' passed with the tender line. The swap branch passes an empty
                                    ' string in that position instead.
                                    objTransItem = objTrans.AddMedia(Nothing, objCurrency.CurrencySymbol, objCashMedia, args.m_objTransactionResult.m_dAuthedValue, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, Nothing, szSwapName, 0, args.m_objTransactionResult.Token, String.Empty, String.Empty, 0, 0, 0, 0, szCardToken, 1, False, lLocationID, 0, cTransItem.eAddSource.eEFTPOS, String.Empty, String.Empty, 0, args.m_objTransactionResult.CardNumberHash, 0, 0, Nothing, args.m_objTransactionResult.AuthCode, objCurrency.BaseCurrency, Nothing, String.Empty, String.Empty, String.Empty, Nothing, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                                Else
                                    m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iButtonPressed, iAccountPressed, iCustomerNo, True, objSwapMedia, objClerk, objKeyEventArgs, Nothing, True, Nothing, Nothing, Nothing)
                                    objTransItem = objTrans.AddMedia(Nothing, objCurrency.CurrencySymbol, objSwapMedia, args.m_objTransactionResult.m_dAuthedValue, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, Nothing, String.Empty, 0, args.m_objTransactionResult.Token, String.Empty, String.Empty, 0, 0, 0, 0, szCardToken, 1, False, lLocationID, 0, cTransItem.eAddSource.eEFTPOS, String.Empty, String.Empty, 0, args.m_objTransactionResult.CardNumberHash, 0, 0, Nothing, args.m_objTransactionResult.AuthCode, objCurrency.BaseCurrency, Nothing, String.Empty, String.Empty, String.Empty, Nothing, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                                End If

                                ' Runs after the tender line exists, and is given that item and
                                ' the authorised value converted to Decimal.
                                m_objEngine.CheckTopupStage2(m_objThisEcr, Nothing, objTrans, objTransItem, objCashMedia, objClerk, objKeyEventArgs, CDec(args.m_objTransactionResult.m_dAuthedValue), Nothing, True, Nothing, Nothing, Nothing, Nothing)


                                ' The debug text is captured before finalisation, so the log shows
                                ' the track description and the tender line as it was added.
                                Dim szDebugMsg As String = String.Empty

                                If Not objTrans Is Nothing Then
                                    szDebugMsg &= " " & objTrans.TrackDescription
                                End If
                                If Not objTransItem Is Nothing Then
                                    szDebugMsg &= " Media: " & objTransItem.Offset & " - " & objTransItem.Description & " Val: " & objTransItem.TotalValue
                                End If

                                If Not objSwapMedia Is Nothing Then
                                    cLog.Log(m_szAppPath, m_eLogID, "Using Swap Media: " & objSwapMedia.m_lMediaNo & " " & objSwapMedia.Description)

                                    ' Finalises with the same media that the tender line was added
                                    ' with, together with the receipt number and flag from
                                    ' GetReceiptStatus.
                                    objMediaResult = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objSwapMedia, False, -1, objTransItem, True, objClerk, 0, objReceiptResult.ReceiptNo, Nothing, False, False, objKeyEventArgs, Nothing, True, False, Nothing, lLocationID, cTransItem.eAddSource.eEFTPOS, Nothing, Nothing, Nothing, False, False, objReceiptResult.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eNone, cPepperRequests.ePrintOption.eNone)
                                Else
                                    cLog.Log(m_szAppPath, m_eLogID, "Using Card Media: " & objCashMedia.m_lMediaNo & " " & objCashMedia.Description)

                                    objMediaResult = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objCashMedia, False, -1, objTransItem, True, objClerk, 0, objReceiptResult.ReceiptNo, Nothing, False, False, objKeyEventArgs, Nothing, True, False, Nothing, lLocationID, cTransItem.eAddSource.eEFTPOS, Nothing, Nothing, Nothing, False, False, objReceiptResult.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eNone, cPepperRequests.ePrintOption.eNone)
                                End If


                                ' Copied back into args so the session that raised the event can
                                ' use the receipt text.
                                args.m_szReceiptText = objMediaResult.m_szReceiptText


                                ' A non-OK return code is only logged. The sale is still saved or
                                ' marked complete below.
                                If objMediaResult.m_iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " **** WARNING  ProcessMediaFinal Returned: " & objMediaResult.m_iRetCode & " " & objMediaResult.m_szText & " ****")
                                Else
                                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " ProcessMediaFinal Returned OK")
                                End If


                                If Not objTrans Is Nothing Then
                                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " **** TRANS NOT YET FINAL ****" & szDebugMsg)

                                    ' Subtotal lines are removed before the pending sales write
                                    ' and before the transaction is serialized back to its track
                                    ' path.
                                    objTrans.RemoveSubTotalLines(m_szAppPath, m_eLogID, Nothing, objCurrency.CurrencySymbol, Nothing, objClerk, m_objThisEcr, Nothing, False, Nothing, Nothing, Nothing)

                                    m_objEngine.WritePendingSales(objTrans, m_szAppPath, m_objThisEcr, m_objThisEcr.BusinessDate, False, m_iSendSalesToTerminal, 0, objClerk, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eIncludeZeroPriceMixMatchTriggers))
                                    ' Writes the updated transaction back to the same track file
                                    ' it was loaded from, tagged "BILLRESULT" with the client IP.
                                    SerializeWithVerify("BILLRESULT", objTrans, objTrackMaster.GetTrackPath(m_szAppPath), args.m_szClientIP)
                                Else
                                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " **** TRANS FINAL ****" & szDebugMsg)
                                    ' Flags the sale as complete for the session that raised the
                                    ' event.
                                    args.m_bSaleComplete = True
                                End If
                            Else
                                cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT ERROR NO CARD MEDIA - CANT PROCESS TRANSACTION")
                            End If
                        Else
                            cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " BILLRESULT ERROR NO CLERK - CANT PROCESS TRANSACTION")
                        End If


                    Else
                        cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " De-Serialize Failed For BILLRESULT Err: " & szError)
                    End If


                Else
                    cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " ProcessBill Result Failed To Find TrackMaster Record ID: " & args.m_objBillRec.m_lID)
                End If
            Else
                cLog.Log(m_szAppPath, m_eLogID, args.m_szClientIP & " Query Failed: Select * From " & objTracking.TableName & " Where ID=" & args.m_objBillRec.m_lID)
            End If
            objTracking.Close()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Does nothing with the packet; it is attached and detached along with the other session
    ''' handlers.
    ''' </summary>
    Private Sub OnPacketRecieved(ByVal sender As Object, ByVal args As cSession.PacketArgs)
    End Sub

    ''' <summary>
    ''' A session that starts from an IP clears that IP's failed entry, so only IPs whose latest
    ''' event was a disconnect error stay listed.
    ''' </summary>
    Private Sub OnSessionStart(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        SyncLock m_objFailedIPLock
            ' The IP is both key and value. The check and the removal happen under the same lock,
            ' so no other handler can change the entry between them.
            If m_arrFailedIPs.ContainsKey(args.m_szClientIP) Then
                m_arrFailedIPs.Remove(args.m_szClientIP)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Records the client IP once; a repeated disconnect error from the same IP adds nothing more.
    ''' </summary>
    Private Sub OnDisconnectError(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        SyncLock m_objFailedIPLock
            If m_arrFailedIPs.ContainsKey(args.m_szClientIP) = False Then
                m_arrFailedIPs.Add(args.m_szClientIP, args.m_szClientIP)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' The sender must be a cSession, or the cast throws before any handler is detached.
    ''' </summary>
    Private Sub OnSessionEnd(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        Dim objSession As cSession = CType(sender, cSession)

        ' All seven session events wired to this instance are detached, so the ended session no
        ' longer calls back into it.
        RemoveHandler objSession.OnSessionEnd, AddressOf OnSessionEnd
        RemoveHandler objSession.OnTransactionResult, AddressOf OnTransactionResult
        RemoveHandler objSession.OnPacketRecieved, AddressOf OnPacketRecieved
        RemoveHandler objSession.OnTransactionLock, AddressOf OnTransactionLock
        RemoveHandler objSession.OnPrepareSubTotal, AddressOf OnPrepareSubTotal
        RemoveHandler objSession.OnSessionStart, AddressOf OnSessionStart
        RemoveHandler objSession.OnDisconnectError, AddressOf OnDisconnectError

        ' The session is dropped from the active table by its key. A key that is already gone is
        ' ignored.
        SyncLock m_objSessionLock
            If m_arrActiveSessions.ContainsKey(objSession.Key) Then
                m_arrActiveSessions.Remove(objSession.Key)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds a display request message from a header and a display body.
    ''' </summary>
    Public Class DisplaySaleToPOIRequest
        Public MessageHeader As New MessageHeader
        Public DisplayRequest As New DisplayRequest

        ''' <summary>
        ''' The header JSON, a comma and the display request JSON are joined and passed as the body
        ''' of the "SaleToPOIRequest" element, and the result is wrapped in outer braces. Each call
        ''' rebuilds the string from the current field values.
        ''' </summary>
        Public ReadOnly Property JSON As String
            Get
                Dim szJSON As String = String.Empty

                szJSON &= "{"

                Dim szJSON2 As String = String.Empty

                szJSON2 &= MessageHeader.JSON & ","
                szJSON2 &= DisplayRequest.JSON

                szJSON &= cUtilities.AddJSONElement("SaleToPOIRequest", szJSON2)

                szJSON &= "}"

                Return szJSON
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Builds an input request message whose input data carries a maximum input time.
    ''' </summary>
    Public Class InputSaleToPOIRequest
        Public MessageHeader As New MessageHeader
        Public InputRequest As New InputRequest

        ''' <summary>
        ''' The maximum input time is set on the request's input data. It is the only value the
        ''' constructor changes, and the field initialisers have already created the body.
        ''' </summary>
        Public Sub New(iMaxInputTime As Integer)
            InputRequest.InputData.MaxInputTime = iMaxInputTime
        End Sub

        ''' <summary>
        ''' Built the same way as the display request, with the input request JSON as the second
        ''' part of the "SaleToPOIRequest" body.
        ''' </summary>
        Public ReadOnly Property JSON As String
            Get
                Dim szJSON As String = String.Empty

                szJSON &= "{"

                Dim szJSON2 As String = String.Empty

                szJSON2 &= MessageHeader.JSON & ","
                szJSON2 &= InputRequest.JSON

                szJSON &= cUtilities.AddJSONElement("SaleToPOIRequest", szJSON2)

                szJSON &= "}"

                Return szJSON
            End Get
        End Property
    End Class

    Partial Public Class MessageHeader
        Public MessageClass As String
        Public ServiceID As String
        Public SaleID As String
        Public MessageCategory As eMessageCategory
        Public MessageType As eMessageType
        Public DeviceID As Integer
        Public POIID As String

        ''' <summary>
        ''' Every string field starts empty, the enums start as NotSet and DeviceID starts at 0, so
        ''' a header built here has no Nothing strings.
        ''' </summary>
        Public Sub New()
            MessageClass = String.Empty
            ServiceID = String.Empty
            SaleID = String.Empty
            MessageCategory = eMessageCategory.NotSet
            MessageType = eMessageType.NotSet
            DeviceID = 0
            POIID = String.Empty
        End Sub

        ''' <summary>
        ''' Maps MessageType to and from its text form. NotSet or any other value reads back as an
        ''' empty string, and any text other than the three names sets NotSet, so "Response"
        ''' round-trips while "Ack" becomes NotSet and then reads as "".
        ''' </summary>
        Public Property MessageTypeString As String
            Get
                Dim szTmp As String

                Select Case MessageType
                    Case eMessageType.Request : szTmp = "Request"
                    Case eMessageType.Notification : szTmp = "Notification"
                    Case eMessageType.Response : szTmp = "Response"
                    Case Else : szTmp = ""
                End Select

                Return szTmp
            End Get
            Set(value As String)
                Select Case value
                    Case "Request" : MessageType = eMessageType.Request
                    Case "Notification" : MessageType = eMessageType.Notification
                    Case "Response" : MessageType = eMessageType.Response
                    Case Else : MessageType = eMessageType.NotSet
                End Select
            End Set
        End Property
    End Class

End Class
