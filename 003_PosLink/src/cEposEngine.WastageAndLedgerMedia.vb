' Posts ledger top-ups and routes ledger sale tenders to a stock ledger handler. It records
' wastage either in the local wastage book tables or by submitting it to a web service. It also
' works out how much of a basket a cashless fund may cover, and captures a cashless card number
' before showing that card's totals. HandleWastageMedia picks the wastage path from the
' transaction's wastage method: SendWastageBookArray writes the local book, and SubmitWastageProc
' sends rows to the service with retries. Every handler starts from a result object, lets the
' training/engineer guard mark it as an error, and then fills in a reference or error text for the
' caller.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Windows.Forms
Imports PosLink.cPurchaseOrder
Imports System.Drawing.Printing
Imports System.Threading
Imports System.EventArgs
Imports EposDatabase
Imports EposComms
Imports PosLink.cMementoCashLessFunds
Imports PosLink.cEposEngine.sAlertTriggerResult
Imports PosLink.KeyEnums
Imports PosLink.EngineEnums
Imports Microsoft.Win32

Partial Public Class cEposEngine
    Inherits PosLink.cEngineBase


    ''' <summary>
    ''' Posts the item's TotalValue as a top-up deposit only when it differs from LastTopUpValue,
    ''' and then records that value so the same total is not posted twice. The whole TotalValue is
    ''' sent, not the difference: with TotalValue 30.00 and LastTopUpValue 25.00, the deposit sent
    ''' is 30.00.
    ''' </summary>
    Private Function HandleLedgerSettlement(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objItem As cTransItem, ByVal objMediaRec As cMediaRec, ByRef objTrans As cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As PosLink.KEYRETURN_STRUCT
        Dim objReturn As PosLink.KEYRETURN_STRUCT

        objReturn = New PosLink.KEYRETURN_STRUCT
        objReturn.iRetCode = eNumRetCode.ResultOK
        objReturn.szText = String.Empty

        ' With no transaction the deposit is sent as a non-refund.
        Dim bIsRefund As Boolean = False
        If objTrans IsNot Nothing Then
            bIsRefund = objTrans.RefundFlags.IsRefund
        End If

        Dim szCurrencyCode As String = GetCurrencyCode(objMediaRec)

        ' Rounding to 2 places stops a tiny floating leftover, such as 25.0000001 against 25.00,
        ' from counting as a change and posting a second deposit.
        If Math.Round(objItem.TotalValue - objItem.LastTopUpValue, 2) <> 0 Then

            Dim objLedgerDeposits As cPosLinkLedgerDepositRequests

            objLedgerDeposits = New cPosLinkLedgerDepositRequests(objThisEcr, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            Dim objDepRec As SoapApis.LedgerReference.cLedgerDepositListRec = New SoapApis.LedgerReference.cLedgerDepositListRec
            objDepRec.m_lRef = objItem.SchemeNoUsed
            ' The business date is rebuilt from its day, month and year parts, and the time of the
            ' deposit comes from the current clock.
            Dim dtBusdate As Date = EposDatabase.cUtilities.MakeDate(objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year)
            Dim objResult As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerDeposits.AddNewLedgerDeposit(dtBusdate.Day, dtBusdate.Month, dtBusdate.Year, Date.Now.Hour, Date.Now.Minute, objCurrentClerk.ClerkID, objCurrentClerk.Description, objItem.TotalValue, objDepRec, SoapApis.LedgerReference.eLedgerDepositTakeUseType.eTopUp, objMediaRec.m_lMediaNo, bIsRefund, szCurrencyCode)
            ' A null result means the call produced no reply, so the error text comes from the
            ' request object's LastException instead of a service message.
            If objResult IsNot Nothing Then
                ' A nonzero error code is a rejection by the service; its message goes back to the
                ' caller and the function bar page is kept.
                If objResult.m_eErrorCode <> 0 Then
                    objReturn.bResetFunctionBarPage = False
                    objReturn.iRetCode = eNumRetCode.ResultError
                    objReturn.szText = objResult.m_szMessage
                Else
                    ' Only a successful post moves LastTopUpValue, so after a failure the next
                    ' call tries the same deposit again.
                    objItem.LastTopUpValue = objItem.TotalValue
                    objReturn.szReference = objResult.m_lRef
                End If
            Else
                objReturn.bResetFunctionBarPage = False
                objReturn.iRetCode = eNumRetCode.ResultError
                objReturn.szText = objLedgerDeposits.LastException
            End If

            ' The request object is disposed on both the success and the failure path.
            objLedgerDeposits.Dispose()
            objLedgerDeposits = Nothing

        End If

        HandleLedgerSettlement = objReturn

    End Function

    ''' <summary>
    ''' Writes wastage rows to the local WastageBookHead and WastageBookDet tables under one header
    ''' row. A null array returns an error with text, and a cancelled comment prompt returns an
    ''' error with empty text. When bConsolidate is true, rows go under an existing header for the
    ''' same business date, clerk and reason code if one is found.
    ''' </summary>
    Private Function SendWastageBookArray(ByVal arrRecs() As cWastageBookDet.cWastageBookDetRec, ByVal bPromptForComments As Boolean, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal lReasonCode As Long, ByVal szReasonDesc As String, ByVal bConsolidate As Boolean) As PosLink.cMediaCardResult

        Dim objReturn As PosLink.cMediaCardResult
        objReturn = New PosLink.cMediaCardResult

        If arrRecs IsNot Nothing Then

            Dim szDetails As String = String.Empty
            Dim bCancelled As Boolean = False


            ' Comments are asked for only when prompting is on and someone is at the till;
            ' unattended runs keep an empty comment.
            If bPromptForComments AndAlso bUnattended = False Then

                Dim objKeyboard As CustomControl.frmPopupKeyboard
                objKeyboard = New CustomControl.frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, objThisEcr.ButtonTheme, objThisEcr.GetFlag1(cECRRec.eFlags1.UseTouchScreen), 0, False, "Enter Details", cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)

                objKeyboard.Showdialog(m_ObjBaseForm)
                If objKeyboard.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    If objKeyboard.Text.Length > 0 Then
                        szDetails = objKeyboard.Text
                    End If
                Else
                    ' Cancelling the keyboard stops the whole posting, while OK with no text only
                    ' leaves the comment empty.
                    bCancelled = True
                End If
                objKeyboard.Dispose()
                objKeyboard = Nothing

            End If

            If bCancelled = False Then
                Dim objHead As cWastageBookHead

                objHead = New cWastageBookHead
                Dim lID As Long

                lID = 0
                ' Without consolidation the query looks for ID -1, and a new header is added
                ' whenever no row matches.
                Dim szSql As String = "Select * From WastageBookHead Where ID=-1"
                If bConsolidate Then
                    ' With consolidation the header is matched on business date, clerk and reason,
                    ' so repeated postings for the same reason on the same day share one header.
                    szSql = "Select * From WastageBookHead Where Busdate=" & cRecordset.MakeSqlDate(objThisEcr.BusinessDate, True) & " AND ClerkID=" & objCurrentClerk.ClerkID & " AND ReasonCode = " & lReasonCode
                End If

                If objHead.Open(szSql, False) Then
                    ' Only a new header takes the comments and reason description; when an
                    ' existing header is reused, the new comments are not written to it.
                    If objHead.EOF Then
                        objHead.AddNew()
                        objHead.SetFields("Busdate", objThisEcr.BusinessDate)
                        objHead.SetFields("ClerkID", objCurrentClerk.ClerkID)
                        objHead.SetFields("ReasonCode", lReasonCode)
                        objHead.SetFields("Comments", szDetails)
                        objHead.SetFields("ReasonDesc", szReasonDesc)
                        If objHead.Update() Then
                            lID = objHead.GetID()
                        Else
                            objReturn.m_iRetCode = eNumRetCode.ResultError
                            objReturn.m_szText = "Failed To Update " & objHead.TableName & " Error: " & objHead.GetLastError.Description
                        End If
                    Else
                        lID = objHead.GetLongValue("ID")
                    End If
                Else
                    objReturn.m_iRetCode = eNumRetCode.ResultError
                    objReturn.m_szText = "Failed To Open " & objHead.TableName & " Error: " & objHead.GetLastError.Description
                End If
                ' The header recordset is closed whether the open or the update worked.
                objHead.Close()

                If objReturn.m_iRetCode = eNumRetCode.ResultOK Then
                    ' A header ID of 0 or less writes no detail rows, and the result is not
                    ' changed here.
                    If lID > 0 Then
                        Dim objDet As cWastageBookDet
                        objDet = New cWastageBookDet

                        For Each Rec As cWastageBookDet.cWastageBookDetRec In arrRecs
                            ' Each detail row is tied to the header ID before it is added; the
                            ' consolidate flag is passed through to AddRecord.
                            Rec.m_lHeaderID = lID
                            If Rec.AddRecord(objDet, bConsolidate) = False Then

                                If bUnattended = False Then
                                    SafeShowMsgBox("Error", "Failed To Add To Wastage Book", _
                                        30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                End If

                                objReturn.m_iRetCode = eNumRetCode.ResultError
                                objReturn.m_szText = String.Empty

                                ' Posting stops at the first failed row, and rows already added
                                ' stay in the book.
                                Exit For

                            End If
                        Next


                    End If
                End If

            Else
                objReturn.m_iRetCode = eNumRetCode.ResultError
                objReturn.m_szText = String.Empty
            End If

        Else
            objReturn.m_iRetCode = eNumRetCode.ResultError
            objReturn.m_szText = cUsrTxt.Txt("No Items To Post To The Wastage Book")
        End If

        SendWastageBookArray = objReturn

    End Function

    ''' <summary>
    ''' Marks the key result as an error when there is no transaction or it is in training or
    ''' engineer mode, and otherwise leaves it untouched, so the caller must set it to OK first.
    ''' Training is checked before engineer, so a transaction with both flags reports training.
    ''' </summary>
    Private Sub IsTrainingOrEngineerCheck(ByVal objTrans As cTransaction, ByRef objRetValue As KEYRETURN_STRUCT)
        If (objTrans IsNot Nothing) Then
            If objTrans.TrainingTrack Then
                objRetValue.iRetCode = eNumRetCode.ResultError
                objRetValue.szText = cUsrTxt.NotAllowedInTrainingMode
            ElseIf (objTrans.EngineerTrack) Then
                objRetValue.iRetCode = eNumRetCode.ResultError
                objRetValue.szText = cUsrTxt.Txt("Not Allowed In Engineer")
            End If
        Else
            objRetValue.iRetCode = eNumRetCode.ResultError
            objRetValue.szText = cUsrTxt.NoTransaction
        End If
    End Sub

    ''' <summary>
    ''' Submits wastage rows through a new comms form on each attempt, and disposes that form after
    ''' each call. Every attempt sends the same request GUID and POS reference. On success the
    ''' result returns at once.
    ''' </summary>
    Private Function SubmitWastageProc(ByVal arrRecs() As SoapApis.EposDataImport.cPosLinkWastageRow, ByVal lClerkID As Long, _
                               ByVal szDetails As String, ByVal bUnattended As Boolean, _
                               ByVal dtDate As Date, ByVal lPosReference As Long, ByVal szRequestGuid As String) As SoapApis.EposDataImport.cPosLinkWastageResult
        Dim objWastageResult As SoapApis.EposDataImport.cPosLinkWastageResult = Nothing
        Dim blnSkipOut As Boolean = False
        Dim intRetries As Integer = 0
        While blnSkipOut = False
            Dim objComms As frmWebServiceComms = New frmWebServiceComms
            objWastageResult = objComms.SubmitWastage(arrRecs, lClerkID, szDetails, bUnattended, dtDate, lPosReference, szRequestGuid)
            objComms.Dispose()

            If objWastageResult.m_bError Then

                ' An already-processing reply ends the loop; if it also carries a wastage number
                ' above 0, the error is cleared so the caller treats it as a success.
                If objWastageResult.m_bAlreadyProcessing Then
                    blnSkipOut = True
                    If objWastageResult.m_lWastageNo > 0 Then
                        objWastageResult.m_bError = False
                        objWastageResult.m_szError = ""
                    End If
                Else

                    Dim blnRetry As Boolean = False
                    ' Any error text containing "timeout", in any case, is retried automatically.
                    ' The counter reaches 1 and 2 on the first two timeouts and so retries, and at
                    ' 3 it stops, which allows three timed-out attempts before the user is asked.
                    ' The counter is never reset, so after a user retry a further timeout goes
                    ' straight to the prompt.
                    If objWastageResult.m_szError.ToLower.IndexOf("timeout") > -1 Then
                        intRetries += 1
                        If intRetries < 3 Then
                            blnRetry = True
                        End If
                    End If

                    If blnRetry = False Then
                        If bUnattended = False Then
                            ' Cancel returns the error result. Retry, and any other value the box
                            ' returns, leaves the loop flag false, so another attempt is made.
                            Select Case SafeShowMsgBox("Wastage Error", objWastageResult.m_szError, 30, "Cancel", "Retry", "", "", frmPopupBase.eButtonSelected.eButton2)
                                Case frmPopupBase.eButtonSelected.eButton1
                                    Return objWastageResult
                                Case frmPopupBase.eButtonSelected.eButton2
                                    blnSkipOut = False
                            End Select
                        Else
                            ' Unattended runs never prompt and return the first error that is not
                            ' retried.
                            Return objWastageResult
                        End If ' bUnattended = false
                    End If
                End If

            Else
                Return objWastageResult
            End If '.m_bError

        End While
        Return objWastageResult

    End Function

    ''' <summary>
    ''' Does the same as the key-result check above, but sets the media card result fields: no
    ''' transaction, training (checked first) or engineer mode each become an error.
    ''' </summary>
    Private Sub IsTrainingOrEngineerCheck(ByVal objTrans As cTransaction, ByRef objRetValue As cMediaCardResult)
        If (objTrans IsNot Nothing) Then
            If objTrans.TrainingTrack Then
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = cUsrTxt.NotAllowedInTrainingMode
            ElseIf (objTrans.EngineerTrack) Then
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = cUsrTxt.Txt("Not Allowed In Engineer")
            End If
        Else
            objRetValue.m_iRetCode = eNumRetCode.ResultError
            objRetValue.m_szText = cUsrTxt.NoTransaction
        End If
    End Sub

    ''' <summary>
    ''' Records the transaction's sale lines as wastage. The individual method writes per-unit rows
    ''' to the local wastage book, and every other method sends whole-line rows to the web service.
    ''' The result is set to OK first so that only the training/engineer guard, a posting failure or
    ''' a cancelled prompt makes it an error.
    ''' </summary>
    Private Function HandleWastageMedia(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean) As PosLink.cMediaCardResult

        Dim objReturn As PosLink.cMediaCardResult
        objReturn = New PosLink.cMediaCardResult
        objReturn.m_iRetCode = eNumRetCode.ResultOK
        objReturn.m_szText = String.Empty

        IsTrainingOrEngineerCheck(objTrans, objReturn)

        If objReturn.m_iRetCode = eNumRetCode.ResultOK Then
            Dim eWastageMethod As EposDatabase.FunctionFlags.cWastage.eWastageMethod = objTrans.WastageFlags.m_iMethod

            Dim objItem As cTransItem

            Select Case eWastageMethod

                Case EposDatabase.FunctionFlags.cWastage.eWastageMethod.eIndividual

                    Dim arrRecs() As cWastageBookDet.cWastageBookDetRec = Nothing
                    Dim iCount As Integer = 0
                    For Each objItem In objTrans.TransItems.Items

                        ' Only sale lines with a positive stock quantity and quantity that are not
                        ' error corrected are counted; the quantity test also keeps the divisions
                        ' below away from zero.
                        If (objItem.LineType = cTransItem.eLineTypes.eSaleItem) AndAlso
                        objItem.StockQuantity > 0 AndAlso objItem.Quantity > 0 AndAlso
                        Not objItem.ErrorCorrected Then

                            If (arrRecs Is Nothing) Then
                                iCount = 0
                            Else
                                iCount = arrRecs.Length
                            End If
                            ' The array grows by one slot per matching line, starting at index 0
                            ' while it is still Nothing.
                            ReDim Preserve arrRecs(iCount)

                            Dim dQuantity As Double = objItem.StockQuantity / objItem.Quantity
                            arrRecs(iCount) = New cWastageBookDet.cWastageBookDetRec

                            ' Values are stored per unit. A line with Quantity 4, TotalValue 10.00
                            ' and StockQuantity 4 gives a row value of 2.50, a stock quantity of 1
                            ' and m_iQuantity 4.
                            arrRecs(iCount).m_dTotalValue = objItem.TotalValue / objItem.Quantity
                            arrRecs(iCount).m_dWeight = objItem.PluWeight / objItem.Quantity
                            arrRecs(iCount).m_lPluNo = objItem.Offset
                            arrRecs(iCount).m_dStockQty = objItem.StockQuantity / objItem.Quantity
                            arrRecs(iCount).m_iQuantity = objItem.Quantity
                            arrRecs(iCount).m_szDescription = objItem.Description
                            arrRecs(iCount).m_iPriceLevel = objItem.PriceLevel
                            ' Weighed items store price per weight unit: ItemPrice 6.00 at
                            ' PluWeight 1.5 gives 4.00. An item with zero weight keeps the item
                            ' price.
                            If (objItem.PluWeight) <> 0 Then
                                arrRecs(iCount).m_dRetailPrice = objItem.ItemPrice / objItem.PluWeight
                            Else
                                arrRecs(iCount).m_dRetailPrice = objItem.ItemPrice
                            End If

                            arrRecs(iCount).m_iModifierNo = objItem.ModifierNo
                            arrRecs(iCount).m_dModifierFactor = objItem.StockModifier

                        End If

                    Next

                    ' If no line matched, the array is still Nothing and the result is the "No
                    ' Items To Post" error. Consolidation is off here, so each call gets its own
                    ' header.
                    objReturn = SendWastageBookArray(arrRecs, objTrans.WastageFlags.m_bPromptForComments, _
                                                     bUnattended, _
                                                     objThisEcr, objCurrentClerk, objTrans.WastageFlags.m_lSelectedReason, objTrans.WastageFlags.m_szReasonDesc, _
                                                     False)
                ' Every method other than individual sends rows to the web service with whole-line
                ' values; the stock quantity is the row quantity and there is no Quantity test on
                ' this path.
                Case Else
                    Dim arrRecs() As SoapApis.EposDataImport.cPosLinkWastageRow = Nothing

                    Dim iNumberRecs As Integer = 0
                    For Each objItem In objTrans.TransItems.Items

                        If (objItem.LineType = cTransItem.eLineTypes.eSaleItem) AndAlso
                                objItem.StockQuantity > 0 AndAlso
                                Not objItem.ErrorCorrected Then

                            If (iNumberRecs = 0) Then
                                ReDim arrRecs(iNumberRecs)
                            Else
                                ReDim Preserve arrRecs(iNumberRecs)
                            End If

                            Dim dQuantity As Double = 1 / objItem.StockQuantity
                            arrRecs(iNumberRecs) = New SoapApis.EposDataImport.cPosLinkWastageRow

                            arrRecs(iNumberRecs).m_dTotalVal = objItem.TotalValue
                            arrRecs(iNumberRecs).m_dWeight = objItem.PluWeight


                            arrRecs(iNumberRecs).m_lCategory = 0
                            arrRecs(iNumberRecs).m_lOffset = objItem.Offset
                            arrRecs(iNumberRecs).m_lQty = objItem.StockQuantity
                            arrRecs(iNumberRecs).m_szDesc = objItem.Description
                            ' Each row is sent with type "L", category 0, the current clerk's
                            ' description as manager and the selected reason code.
                            arrRecs(iNumberRecs).m_szType = "L"
                            arrRecs(iNumberRecs).m_szManager = objCurrentClerk.Description
                            arrRecs(iNumberRecs).m_lReasonCode = objTrans.WastageFlags.m_lSelectedReason
                            arrRecs(iNumberRecs).m_lPriceLevel = objItem.PriceLevel
                            If (objItem.PluWeight) <> 0 Then
                                arrRecs(iNumberRecs).m_dRetailPrice = objItem.ItemPrice / objItem.PluWeight
                            Else
                                arrRecs(iNumberRecs).m_dRetailPrice = objItem.ItemPrice
                            End If

                            arrRecs(iNumberRecs).m_iModifierNo = objItem.ModifierNo
                            arrRecs(iNumberRecs).m_dModifierFactor = objItem.StockModifier

                            iNumberRecs += 1
                        End If

                    Next

                    ' When no line matched, nothing is submitted and the result stays OK with no
                    ' reference.
                    If iNumberRecs > 0 Then


                        Dim szDetails As String = String.Empty
                        Dim bCancelled As Boolean = False


                        If objTrans.WastageFlags.m_bPromptForComments AndAlso bUnattended = False Then

                            Dim objKeyboard As CustomControl.frmPopupKeyboard
                            objKeyboard = New CustomControl.frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, objThisEcr.ButtonTheme, objThisEcr.GetFlag1(cECRRec.eFlags1.UseTouchScreen), 0, False, "Enter Details", cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)

                            objKeyboard.Showdialog(m_ObjBaseForm)
                            If objKeyboard.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                If objKeyboard.Text.Length > 0 Then
                                    szDetails = objKeyboard.Text
                                End If
                            Else
                                bCancelled = True
                            End If
                            objKeyboard.Dispose()
                            objKeyboard = Nothing

                        End If

                        If bCancelled = False Then

                            ' The submission is dated with the global current ECR's business date,
                            ' and it carries the transaction's POS reference and request GUID.
                            Dim objResult As SoapApis.EposDataImport.cPosLinkWastageResult = SubmitWastageProc(arrRecs, objCurrentClerk.ClerkID,
                        szDetails, bUnattended, gblOptions.cThisECR.BusinessDate, objTrans.WastageFlags.m_lPosReference, objTrans.WastageFlags.RequestGuid)

                            If objResult.m_bError Then
                                objReturn.m_iRetCode = eNumRetCode.ResultError
                                objReturn.m_szText = objResult.m_szError
                            Else
                                ' A successful wastage number is returned as the reference and
                                ' also kept on the transaction's wastage flags.
                                objReturn.m_szReference = objResult.m_lWastageNo
                                objTrans.WastageFlags.m_lWastageNo = objResult.m_lWastageNo
                            End If

                        Else
                            ' A cancelled comment prompt returns an error with empty text and
                            ' nothing is sent.
                            objReturn.m_iRetCode = eNumRetCode.ResultError
                            objReturn.m_szText = String.Empty
                        End If

                    End If

            End Select


        End If

        HandleWastageMedia = objReturn

    End Function

    ''' <summary>
    ''' Checks the transaction and then hands the ledger sale to the StockLink handler when a
    ''' StockLink database path is set, or to the StockNet handler otherwise. The chosen handler's
    ''' result replaces the one built here.
    ''' </summary>
    Private Function HandleLedgerSaleMedia(ByRef objTrans As cTransaction, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal szSwipeNo As String, ByVal bUnattended As Boolean) As PosLink.cMediaCardResult

        Dim objReturn As PosLink.cMediaCardResult
        objReturn = New PosLink.cMediaCardResult
        objReturn.m_iRetCode = eNumRetCode.ResultOK
        objReturn.m_szText = String.Empty
        objReturn.m_dValue = dValue
        objReturn.m_szJournalText = String.Empty
        objReturn.m_szEmailAddress = String.Empty

        If objTrans IsNot Nothing Then
            If objTrans.TrainingTrack Then
                objReturn.m_iRetCode = eNumRetCode.ResultError
                objReturn.m_szText = cUsrTxt.NotAllowedInTrainingMode
            End If
        Else
            objReturn.m_iRetCode = eNumRetCode.ResultError
            objReturn.m_szText = cUsrTxt.NoTransaction
        End If
        ' This second check runs after the training check, so when both flags are set the engineer
        ' text replaces the training text.
        If objTrans IsNot Nothing Then
            If objTrans.EngineerTrack Then
                objReturn.m_iRetCode = eNumRetCode.ResultError
                objReturn.m_szText = cUsrTxt.Txt("Not Allowed In Engineer")
            End If
        Else
            objReturn.m_iRetCode = eNumRetCode.ResultError
            objReturn.m_szText = cUsrTxt.NoTransaction
        End If

        If objReturn.m_iRetCode = eNumRetCode.ResultOK Then
            If cGlobalOptions.GetOption.StockLinkDataBasePath.Length > 0 Then
                objReturn = HandleStockLinkLedger(dValue, objCurrentClerk)
            Else
                ' Only the StockNet path needs the media's currency code and media number; the
                ' StockLink path gets just the value and the clerk.
                Dim szCurrencyCode As String = GetCurrencyCode(objMediaRec)
                objReturn = HandleStockNetLedger(dValue, objMediaRec.m_lMediaNo, objTrans, objCurrentClerk, szSwipeNo, szCurrencyCode, bUnattended)
            End If

        End If

        HandleLedgerSaleMedia = objReturn

    End Function

    ''' <summary>
    ''' Returns how much of the basket the cashless fund may be used against. With no restrictions,
    ''' or an empty list, this is the whole TotalToPay.
    ''' </summary>
    Private Function GetAllowedUseTotal(ByRef objTrans As cTransaction, ByVal objFund As SoapApis.CashLessReference.cCashLessFundRec) As Decimal

        Dim ldAllowedUseTotal As Decimal = 0

        If objFund.m_arrRedemptionRestrictions IsNot Nothing Then
            If objFund.m_arrRedemptionRestrictions.Length > 0 Then

                For Each objRestrictions As SoapApis.CashLessReference.cCashlessFundsReceiptionRec In objFund.m_arrRedemptionRestrictions

                    ' A restriction with a group above 0 adds that group's basket total. The
                    ' percentage only decides whether the group counts, from just above 0 up to
                    ' 100, and the whole group total is added.
                    If objRestrictions.m_iAdjustmentGroup > 0 Then

                        If objRestrictions.m_dSalePerc > 0 And objRestrictions.m_dSalePerc <= 100 Then
                            Dim objGroupResult As cTransaction.cBasketTotalResult = objTrans.BasketTotal(objRestrictions.m_iAdjustmentGroup, True, False)
                            ldAllowedUseTotal = ldAllowedUseTotal + objGroupResult.m_dTotal
                        End If

                    Else
                        ' A restriction with no group sets the running total to the full
                        ' TotalToPay, replacing anything added so far; groups later in the list
                        ' still add on top of it.
                        ldAllowedUseTotal = CDec(objTrans.TotalToPay)
                    End If

                Next

                ' Amounts already tendered with location-type media are taken off. For example,
                ' groups totalling 12.00 and 8.00 with 5.00 already tendered by location media
                ' give 15.00.
                Dim ldDeposit As Decimal = objTrans.TenderedAmount(cMediaRec.eNumMediaTypes.eNumLocation)

                ldAllowedUseTotal = ldAllowedUseTotal - ldDeposit
            Else
                ldAllowedUseTotal = CDec(objTrans.TotalToPay)
            End If
        Else
            ldAllowedUseTotal = CDec(objTrans.TotalToPay)
        End If

        Return ldAllowedUseTotal
    End Function

    ''' <summary>
    ''' Gets a cashless card number from the swipe, or from the keyboard when no swipe was given and
    ''' someone is present, and then returns that card's totals. The result starts as an error, so a
    ''' cancelled or empty entry returns an error with empty text.
    ''' </summary>
    Private Function HandleStockNetCashLessMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByVal dValue As Double, ByVal objMediaRec As cMediaRec,
                                                 ByRef objTrans As cTransaction, ByVal szSwipeNo As String, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                                 ByVal bUnattended As Boolean) As PosLink.cMediaCardResult

        Dim objReturn As PosLink.cMediaCardResult
        Dim szInputcardNumber As String = String.Empty
        objReturn = New PosLink.cMediaCardResult
        objReturn.m_iRetCode = eNumRetCode.ResultError
        objReturn.m_szText = String.Empty
        objReturn.m_dValue = dValue
        objReturn.m_szJournalText = String.Empty
        objReturn.m_szGuestName = String.Empty

        If (szSwipeNo.Length = 0) Then
            If (bUnattended = False) Then
                Dim objCardNoEntry As frmEntry
                objCardNoEntry = New frmEntry("Enter Card Number", EposDatabase.cMagCardConfig.eNumCardTypes.eNumCardNumber,
                                              30, False, False, String.Empty)
                objCardNoEntry.ShowDialog(m_ObjBaseForm)
                If objCardNoEntry.DialogResult = DialogResult.OK Then
                    szInputcardNumber = objCardNoEntry.ReturnString
                End If
                objCardNoEntry.Dispose()
                objCardNoEntry = Nothing
            Else
                objReturn.m_iRetCode = eNumRetCode.ResultError
                objReturn.m_szText = "Card Number Not Supplied"
            End If
        Else
            szInputcardNumber = szSwipeNo
        End If

        If szInputcardNumber.Length > 0 Then
            ' When a card number was obtained, the card totals call supplies the whole result,
            ' replacing the default error.
            objReturn = ShowCashLessTotals(objThisEcr, szInputcardNumber, dValue, objTrans, False, bUnattended)
        End If

        Return (objReturn)
    End Function
 End Class
