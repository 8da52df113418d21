' Handles two card-terminal bill requests inside cILinkSession: fetching a bill to pay and
' unlocking a bill. VerifoneGetBIll finds a tracking-master row in one of three ways: a forced
' offset lookup, the primary key, or an offset fallback for pay-manager requests. It then
' deserializes and validates the transaction, can lock the row for this ECR, and builds the reply
' string and printed bill text. PaySenseUnlockBill splits a prefixed reference with
' GetPaySenseTrackingInfo, finds the matching row by offset and track type, and passes its ID to
' UnlockTransaction. Both hold m_TrackUpdateLock for the whole lookup and report through a
' cGetBillResult.
Imports System.IO
Imports System.Net.Sockets
Imports Newtonsoft
Imports EposDatabase
Imports System
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Security.Authentication
Imports System.Security.Cryptography
Imports System.Threading


Partial Public Class cILinkSession

    ''' <summary>
    ''' Every failure branch writes non-empty text to DataString, and the final validation stage
    ''' runs only while DataString is still empty. A new failure branch must therefore set
    ''' DataString, or later steps will act on a rejected track. When eForceOnlyTrack is not eNone,
    ''' lOrigBillID is read as a table number (Offset) rather than as a bill ID.
    ''' </summary>
    Private Function VerifoneGetBIll(ByVal szPEDIP As String, ByVal lPKBillID As Long, ByVal bLock As Boolean, ByVal iReceiptPrinterNo As Integer, ByVal iBillPos As Integer, ByVal lOrigBillID As Long, ByVal szCurrentEmployee As String, ByVal bPayManager As Boolean, ByVal bRefastrackOffset As Boolean, ByVal iBillPosFromAlpha As Integer, ByVal szOriginalPosBillID As String, ByVal eTrackType As cTransaction.eTrackType, ByVal eForceOnlyTrack As cTransaction.eTrackType) As cGetBillResult

        ' Used only as the key-event argument handed to PrepareSubTotal further down.
        Dim e As New PosLinkKeyEventArgs
        Dim objGetBillResult As New cGetBillResult
        ' DataString must start as an empty string, not Nothing, because its Length is tested
        ' before the final stage.
        objGetBillResult.m_bError = False
        objGetBillResult.DataString = String.Empty
        objGetBillResult.BillText = String.Empty
        objGetBillResult.BILLRef = String.Empty
        objGetBillResult.Currency = String.Empty

        cLog.Log(m_szAppPath, cLog.eLogType.ilink, "PEDIP=" & szPEDIP & " PKBILLID=" & lPKBillID & " Lock=" & bLock & " BillPos=" & iBillPos & " OrigBillID=" & lOrigBillID & _
                      " BillPosFromAlpha=" & iBillPosFromAlpha & " OriginalPosBillID=" & szOriginalPosBillID & " TrackType=" & eTrackType & " RefastrackOffset=" & bRefastrackOffset & " PayManager=" & bPayManager & " ForceOnlyTrack=" & eForceOnlyTrack)

        ' The lookup, the lock write to EFTLockedByEcr and the reply building all run under this
        ' lock. A bill therefore cannot be checked and locked at the same moment by other code
        ' that takes m_TrackUpdateLock, including PaySenseUnlockBill.
        SyncLock (m_TrackUpdateLock)

            Dim objTrackMasterTable As New cTrackingMaster
            Dim objTrack As cTrackMasterRec = Nothing
            Dim szPath As String
            Dim objTrans As cTransaction
            Dim szError As String

            ' Forced path: only non-local, non-backup rows of the forced track type whose Offset
            ' equals the table number match. The first row by Offset is used.
            If eForceOnlyTrack <> cTransaction.eTrackType.eNone Then
                Dim lTableNo As Long
                lTableNo = lOrigBillID
                If objTrackMasterTable.Open("Select * From " & objTrackMasterTable.TableName & " Where Offset=" & lTableNo & " AND LocalTrack=0 AND TrackType=" & eForceOnlyTrack & " AND IsBackup=0 Order By Offset") = True Then
                    If (objTrackMasterTable.EOF = False) Then
                        objTrack = New cTrackMasterRec
                        objTrack.InitFromDatabase(objTrackMasterTable)
                        szPath = objTrack.GetTrackPath(m_szAppPath)
                        ' This deserialization only checks the training and engineer flags. The
                        ' transaction is read again from the same path in the final stage.
                        objTrans = cTransaction.Deserialize(szPath, False, szError)
                        If objTrans Is Nothing Then
                            cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Table: " & lTableNo & " Failed To Deserialize")
                            objGetBillResult.DataString = "ERR,TRANS ERROR"
                            objGetBillResult.m_bError = True
                            objGetBillResult.m_bNotFound = True
                            objTrack = Nothing
                            objTrackMasterTable.Close()
                        Else

                            ' In this path the bill position comes from iBillPosFromAlpha and
                            ' replaces the iBillPos argument.
                            iBillPos = iBillPosFromAlpha
                            objGetBillResult.DataString = String.Empty
                            objGetBillResult.m_bError = False
                            objGetBillResult.m_bNotFound = False

                            lPKBillID = objTrackMasterTable.LongValue("ID")
                            objGetBillResult.m_lTrackMasterID = objTrackMasterTable.LongValue("ID")
                            objGetBillResult.m_iBillPos = iBillPos
                            Dim szTmp As String
                            ' Concatenates the record ID and position as text, then converts the
                            ' result back to a number. For example, ID 1234 with position 2 gives
                            ' "12342", so lOrigBillID becomes 12342, and that value is later sent
                            ' as m_lBillID.
                            szTmp = lPKBillID & iBillPos
                            lOrigBillID = szTmp

                            cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Got Track From TableNo Offset: " & lTableNo & " lPKBillID: " & lPKBillID & " szTmp: " & szTmp & " BillPOS: " & iBillPos)

                            ' Clearing objTrack and setting DataString both stop the final stage
                            ' from running. If a track is both training and engineer, the second
                            ' check writes the same message again.
                            If objTrans.TrainingTrack = True Then
                                cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Table: " & lTableNo & " Not Allowed Because It is Training File: " & szPath)
                                objGetBillResult.DataString = "ERR,NOT ALLOWED"
                                objGetBillResult.m_bError = True
                                objTrack = Nothing
                                objTrackMasterTable.Close()
                            End If
                            If objTrans.EngineerTrack = True Then
                                cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Table: " & lTableNo & " Not Allowed Because It is Engineer File: " & szPath)
                                objGetBillResult.DataString = "ERR,NOT ALLOWED"
                                objGetBillResult.m_bError = True
                                objTrack = Nothing
                                objTrackMasterTable.Close()
                            End If
                        End If
                    Else
                        objGetBillResult.DataString = "ERR,TABLE " & lOrigBillID & " NOT FOUND"
                        objGetBillResult.m_bError = True
                        objGetBillResult.m_bNotFound = True
                        objTrackMasterTable.Close()
                    End If
                Else
                    objGetBillResult.DataString = "ERR,CANNOT OPEN TRACKMASTER"
                    objGetBillResult.m_bError = True
                    objTrackMasterTable.Close()
                End If
            Else
                ' Primary-key path. A non-positive ID is treated as not found, which can still
                ' lead into the pay-manager offset fallback below.
                If lPKBillID > 0 Then
                    If objTrackMasterTable.Open("Select * From " & objTrackMasterTable.TableName & " Where ID=" & lPKBillID) Then
                        If Not objTrackMasterTable.EOF Then
                            objTrack = New cTrackMasterRec
                            objTrack.InitFromDatabase(objTrackMasterTable)
                            objGetBillResult.m_lTrackMasterID = objTrackMasterTable.LongValue("ID")
                            cLog.Log(m_szAppPath, cLog.eLogType.ilink, "Found Track " & objTrack.TypeString & " Using SQL: Select * From " & objTrackMasterTable.TableName & " Where ID=" & lPKBillID)

                            szPath = objTrack.GetTrackPath(m_szAppPath)
                            objTrans = cTransaction.Deserialize(szPath, False, szError)
                            ' A track row whose file cannot be deserialized is reported as not
                            ' found, so the pay-manager fallback can still try the offset lookup.
                            If objTrans Is Nothing Then
                                objGetBillResult.DataString = "ERR,BILL NOT FOUND"
                                objGetBillResult.m_bError = True
                                objGetBillResult.m_bNotFound = True
                                objTrack = Nothing
                                objTrackMasterTable.Close()
                            Else

                                If objTrans.TrainingTrack = True Then
                                    cLog.Log(m_szAppPath, cLog.eLogType.ilink, "Track: " & objTrans.TrackDescription & " Not Allowed As Its Is Training File: " & szPath)
                                    objGetBillResult.DataString = "ERR,NOT ALLOWED"
                                    objGetBillResult.m_bError = True
                                    objTrack = Nothing
                                    objTrackMasterTable.Close()
                                End If
                                If objTrans.EngineerTrack = True Then
                                    cLog.Log(m_szAppPath, cLog.eLogType.ilink, "Track: " & objTrans.TrackDescription & " Not Allowed As Its Engineer File: " & szPath)
                                    objGetBillResult.DataString = "ERR,NOT ALLOWED"
                                    objGetBillResult.m_bError = True
                                    objTrack = Nothing
                                    objTrackMasterTable.Close()
                                End If

                            End If
                        Else
                            objGetBillResult.DataString = "ERR,BILL NOT FOUND"
                            objGetBillResult.m_bError = True
                            objGetBillResult.m_bNotFound = True
                            objTrackMasterTable.Close()
                        End If
                    Else
                        objGetBillResult.DataString = "ERR,CANNOT OPEN TRACKMASTER"
                        objGetBillResult.m_bError = True
                        objTrackMasterTable.Close()
                    End If
                Else
                    objGetBillResult.DataString = "ERR,BILL NOT FOUND"
                    objGetBillResult.m_bError = True
                    objGetBillResult.m_bNotFound = True
                    objTrackMasterTable.Close()
                End If

                'if barcode not found then find with ocius table no
                If bPayManager Then
                    If bRefastrackOffset Then
                        If objGetBillResult.m_bNotFound Then

                            Dim lTableNo As Long
                            lTableNo = lOrigBillID
                            If objTrackMasterTable.Open("Select * From " & objTrackMasterTable.TableName & " Where Offset=" & lTableNo & " AND LocalTrack=0 AND TrackType=" & eTrackType & " AND IsBackup=0 Order By Offset") = True Then
                                If (objTrackMasterTable.EOF = False) Then
                                    objTrack = New cTrackMasterRec
                                    objTrack.InitFromDatabase(objTrackMasterTable)
                                    szPath = objTrack.GetTrackPath(m_szAppPath)
                                    objTrans = cTransaction.Deserialize(szPath, False, szError)
                                    If objTrans Is Nothing Then
                                        objGetBillResult.DataString = "ERR,TRANS ERROR"
                                        objGetBillResult.m_bError = True
                                        objGetBillResult.m_bNotFound = True
                                        objTrack = Nothing
                                        objTrackMasterTable.Close()
                                    Else

                                        iBillPos = iBillPosFromAlpha
                                        ' A successful fallback clears the error text and flags
                                        ' left by the failed key lookup, so the final stage runs
                                        ' on the track found by offset.
                                        objGetBillResult.DataString = String.Empty
                                        objGetBillResult.m_bError = False
                                        objGetBillResult.m_bNotFound = False

                                        lPKBillID = objTrackMasterTable.LongValue("ID")
                                        objGetBillResult.m_lTrackMasterID = objTrackMasterTable.LongValue("ID")
                                        objGetBillResult.m_iBillPos = iBillPos
                                        Dim szTmp As String
                                        szTmp = lPKBillID & iBillPos
                                        lOrigBillID = szTmp

                                        cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Got Track From TableNo Offset: " & lTableNo & " lPKBillID: " & lPKBillID & " szTmp: " & szTmp & " BillPOS: " & iBillPos)

                                        If objTrans.TrainingTrack = True Then
                                            cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " TableNo Offset: " & lTableNo & " Not Allowed As Training File: " & szPath)
                                            objGetBillResult.DataString = "ERR,NOT ALLOWED"
                                            objGetBillResult.m_bError = True
                                            objTrack = Nothing
                                            objTrackMasterTable.Close()
                                        End If
                                        If objTrans.EngineerTrack = True Then
                                            cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " TableNo Offset: " & lTableNo & " Not Allowed As Engineer File: " & szPath)
                                            objGetBillResult.DataString = "ERR,NOT ALLOWED"
                                            objGetBillResult.m_bError = True
                                            objTrack = Nothing
                                            objTrackMasterTable.Close()
                                        End If

                                    End If
                                Else
                                    objGetBillResult.DataString = "ERR,TABLE " & lTableNo & " NOT FOUND"
                                    objGetBillResult.m_bError = True
                                    objGetBillResult.m_bNotFound = True
                                    objTrackMasterTable.Close()
                                End If
                            Else
                                objGetBillResult.DataString = "ERR,CANNOT OPEN TRACKMASTER"
                                objGetBillResult.m_bError = True
                                objTrackMasterTable.Close()
                            End If

                        End If
                    End If
                End If

            End If

            ' Final stage. It runs only when no earlier branch wrote to DataString. If no track
            ' record was kept, it reports the bill as not found.
            If objGetBillResult.DataString.Length = 0 Then
                If objTrack Is Nothing = False Then
                    ' A bill open on any ECR is rejected. If it is also EFT-locked, the "BILL
                    ' LOCKED" text overwrites the in-use text.
                    If objTrack.m_iOnEcr > 0 Then
                        objGetBillResult.DataString = "ERR,BILL INUSE ON ECR " & objTrack.m_iOnEcr
                        objGetBillResult.m_bError = True
                    End If
                    ' Any non-zero lock value blocks the request, including one written earlier by
                    ' this same ECR.
                    If objTrack.m_iEFTLockedByECR > 0 Then
                        objGetBillResult.DataString = "ERR,BILL LOCKED"
                        objGetBillResult.m_bError = True
                    End If
                    If objGetBillResult.DataString.Length = 0 Then

                        cLog.Log(m_szAppPath, cLog.eLogType.ilink, "Deserialize: " & objTrack.GetTrackPath(m_szAppPath))

                        Dim szTmp As String = String.Empty
                        ' Reads a fresh copy from the track file. On failure, szTmp receives the
                        ' deserializer's error text for the log.
                        objTrans = cTransaction.Deserialize(objTrack.GetTrackPath(m_szAppPath), False, szTmp)

                        If objTrans Is Nothing Then
                            cLog.Log(m_szAppPath, cLog.eLogType.ilink, "Deserialize Error: " & szTmp)
                        End If

                        If objTrans Is Nothing Then
                            cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Failed to deserialize in GetBIll")
                            objGetBillResult.DataString = "ERR,TRACK CORRUPT"
                            objGetBillResult.m_bError = True
                        Else
                            Dim bOK As Boolean = True

                            ' iBillPos is a 1-based customer position; zero or less means the
                            ' whole transaction. For example, iBillPos 3 selects TransactionPos 2.
                            ' The cashed-off and total checks are read after that position is
                            ' selected.
                            If iBillPos > 0 Then
                                If objTrans.TransactionPosExists(iBillPos - 1) Then
                                    objTrans.TransactionPos = iBillPos - 1
                                    If objTrans.SaleCashedOff Then
                                        bOK = False
                                        objGetBillResult.DataString = "ERR,SALE ALREADY CASHED OFF"
                                        objGetBillResult.m_bError = True
                                    Else
                                        If objTrans.TotalToPay = 0 Then
                                            bOK = False
                                            objGetBillResult.DataString = "ERR,NOTHING TO PAY"
                                            objGetBillResult.m_bError = True
                                        End If
                                    End If
                                Else
                                    bOK = False
                                    objGetBillResult.DataString = "ERR,INVALID TRANSACTION AT CUSTOMER " & iBillPos
                                    objGetBillResult.m_bError = True
                                End If
                            Else
                                ' Without a position, only a zero TotalToPay is rejected; no
                                ' cashed-off check is made.
                                If objTrans.TotalToPay = 0 Then
                                    bOK = False
                                    objGetBillResult.DataString = "ERR,NOTHING TO PAY"
                                    objGetBillResult.m_bError = True
                                End If
                            End If

                            If bOK Then
                                ' Ledger, deposit and playlink-deposit credits each reject the
                                ' whole bill. Null items are skipped, and the loop stops at the
                                ' first rejection.
                                For Each objTransItem As cTransItem In objTrans.TransItems.Items
                                    If Not objTransItem Is Nothing Then
                                        Select Case objTransItem.CreditType
                                            Case cTransItem.eCreditType.eDepositLedgerCredit
                                                cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Track: " & objTrans.TrackDescription & " Not Allowed With Ledger")
                                                bOK = False
                                                objGetBillResult.DataString = "ERR,NOT ALLOWED WITH LEDGER"
                                                objGetBillResult.m_bError = True

                                            Case cTransItem.eCreditType.eDepositMoneyCredit
                                                cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Track: " & objTrans.TrackDescription & " Not Allowed With Deposit")
                                                bOK = False
                                                objGetBillResult.DataString = "ERR,NOT ALLOWED WITH DEPOSIT"
                                                objGetBillResult.m_bError = True

                                            Case cTransItem.eCreditType.ePlaylinkCardDepositCredit
                                                cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Track: " & objTrans.TrackDescription & " Not Allowed With playlink Deposit")
                                                bOK = False
                                                objGetBillResult.DataString = "ERR,NOT ALLOWED WITH DEPOSIT"
                                                objGetBillResult.m_bError = True
                                        End Select
                                    End If
                                    If Not bOK Then Exit For
                                Next
                            End If

                            If bOK Then
                                ' A clerk is needed both for subtotal preparation and for
                                ' printing. If none is found, the request fails with "NO ACTIVE
                                ' CLERK".
                                Dim objClerk As cClerkRec = GetClerkForTrans(objTrans, objTrack, cLog.eLogType.ilink)
                                If Not objClerk Is Nothing Then
                                    Dim bEditOK As Boolean = True
                                    ' Writes this ECR's number into the row still current in
                                    ' objTrackMasterTable from the lookup. The lock counts as
                                    ' taken only if Update succeeds.
                                    If bLock Then
                                        cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " Locking Transaction ID: " & lPKBillID)
                                        objTrackMasterTable.Edit()
                                        objTrackMasterTable.SetFields("EFTLockedByEcr", ThisEcrNo)
                                        bEditOK = objTrackMasterTable.Update
                                    End If
                                    If bEditOK Then

                                        ' If the subtotal has not been done, adjustment lines are
                                        ' removed, the subtotal is prepared, and the transaction
                                        ' is saved back to its track file. This happens before
                                        ' TotalToPay is read for the reply, so the value sent
                                        ' matches the stored track.
                                        If objTrans.DoneSubTotal = False Then
                                            Dim objLocale As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eLocaleSettings)
                                            objTrans.RemoveSubTotalAdjustmentLines(gblOptions.szAppPath, cLog.eLogType.All, Nothing, objLocale.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)
                                            m_objEngine.PrepareSubTotal(Nothing, gblOptions.szAppPath, False, objTrans, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, e, True, False, True, True, EposDatabase.cLog.eLogType.ilink)
                                            SerializeWithVerify("GetBIll", objTrans, objTrack.GetTrackPath(m_szAppPath))

                                        End If

                                        Dim objOciusRecord As New cOciusBRecord

                                        ' For pay manager, the account number is the record ID
                                        ' concatenated with the position, the same text later
                                        ' returned as BILLRef. An empty employee is sent as "0".
                                        ' Otherwise the ECR's own Ocius account number is used.
                                        If bPayManager = True Then
                                            objOciusRecord.Integration = cOciusBRecord.enumIntegration.eVerifonePayManager
                                            objOciusRecord.AccountNo = lPKBillID & iBillPos
                                            If szCurrentEmployee.Length = 0 Then szCurrentEmployee = "0"

                                        Else
                                            objOciusRecord.Integration = cOciusBRecord.enumIntegration.eVerifone
                                            objOciusRecord.AccountNo = m_objThisEcr.OciusAccountNo
                                        End If

                                        objOciusRecord.m_eModifierHexbitmap = cOciusBRecord.eModifier.eNoSpecialHandling
                                        objOciusRecord.AccountID = m_objThisEcr.OciusAccountID
                                        ' TotalToPay is read after position selection and subtotal
                                        ' preparation, so it is the amount for the selected
                                        ' customer when a position was given.
                                        objOciusRecord.m_dTransactionValue = objTrans.TotalToPay
                                        objOciusRecord.m_lBillID = lOrigBillID
                                        objOciusRecord.CurrentEmployee = szCurrentEmployee
                                        objOciusRecord.PayManager = bPayManager

                                        If bLock Then
                                            ' A sequence number is generated only when locking. It
                                            ' is recorded per client IP under m_objTransLock, and
                                            ' removing any earlier entry first leaves exactly one
                                            ' latest reference per client.
                                            objOciusRecord.MerchantReferenceNumberInvoice = objTrans.GenerateVerifoneSeqNo(Me.m_dtBusDate, Me.m_szLocation, Me.ThisEcrNo)

                                            'lock the value incase two bill transactions are going in the other thread.
                                            SyncLock m_objTransLock

                                                If m_arrLastTransRef.ContainsKey(Me.ClientIP) Then
                                                    m_arrLastTransRef.Remove(Me.ClientIP)

                                                End If

                                                m_arrLastTransRef.Add(Me.ClientIP, objOciusRecord.MerchantReferenceNumberInvoice)

                                            End SyncLock
                                        Else
                                            ' An unlocked read sends an empty merchant reference
                                            ' and leaves m_arrLastTransRef unchanged.
                                            objOciusRecord.MerchantReferenceNumberInvoice = ""
                                        End If


                                        ' The reply string is built here. It may be replaced below
                                        ' when FromPayMgrBillLodge is set.
                                        objGetBillResult.DataString = objOciusRecord.SendStringiLink
                                        objGetBillResult.BILLRef = lPKBillID & iBillPos

                                        ' BillText stays empty when printing returns no document.
                                        ' Otherwise it holds the bill formatted for the IER200
                                        ' layout with CR line endings.
                                        Dim objPrintResult As cPrinting.cPrintResult = cPrinting.PrintBill(Nothing, objTrans, 1, False, objTrans.LastActiveClerk, True, 0, True, iReceiptPrinterNo, 0, Nothing, True, False, m_objThisEcr, cPrinting.eNumSendType.ePrinter, m_bInternetOK, Nothing, Nothing, Nothing, True, True)

                                        If Not objPrintResult Is Nothing Then
                                            If Not objPrintResult.PrintDocument Is Nothing Then
                                                objGetBillResult.BillText = objPrintResult.PrintDocument.PrintText(Nothing, cPrinters.eNumPrinterModels.IER200, False, cPrintDocument.eFormatLineEndMarker.eCr)
                                            End If
                                        End If

                                        ' In this mode the reply is rebuilt in the pay-manager
                                        ' format, carrying the checked bill text.
                                        ' szOriginalPosBillID replaces the generated sequence
                                        ' number as merchant reference, while m_arrLastTransRef
                                        ' keeps the generated one.
                                        If FromPayMgrBillLodge Then
                                            cLog.Log(Me.m_szAppPath, cLog.eLogType.ilink, "GETBill Function - FromPayMgrBillLodge")
                                            objOciusRecord.BillText = CheckPrintText(objGetBillResult.BillText)
                                            objOciusRecord.MerchantReferenceNumberInvoice = szOriginalPosBillID
                                            objGetBillResult.DataString = objOciusRecord.SendStringiLinkVerifonePayMgr()
                                        End If

                                    Else
                                        objGetBillResult.DataString = "ERR,FAILED TO LOCK RECORD"
                                        objGetBillResult.m_bError = True
                                    End If
                                Else
                                    objGetBillResult.DataString = "ERR,NO ACTIVE CLERK"
                                    objGetBillResult.m_bError = True
                                End If
                            Else
                                ' Logs the rejection text left by the position, total or
                                ' credit-type checks.
                                cLog.Log(m_szAppPath, cLog.eLogType.ilink, ClientIP & " " & objGetBillResult.DataString)
                            End If

                        End If
                    End If
                Else
                    objGetBillResult.DataString = "ERR,BILL NOT FOUND"
                    objGetBillResult.m_bError = True
                    objGetBillResult.m_bNotFound = True
                End If
            End If

            ' Close runs on every path before the lock is released, even where a branch already
            ' closed the table.
            objTrackMasterTable.Close()

        End SyncLock

        Return objGetBillResult

    End Function


    ''' <summary>
    ''' Unlocks the bill named by a PaySense reference. The reference can start with a track-type
    ''' letter and end with "/position". Unlike VerifoneGetBIll, error texts here have no "ERR,"
    ''' prefix. UnlockTransaction is called only when a matching row was found.
    ''' </summary>
    Private Function PaySenseUnlockBill(ByVal szPTID As String, ByVal szBillRef As String) As cGetBillResult

        Dim objGetBillResult As New cGetBillResult
        objGetBillResult.m_bError = False
        objGetBillResult.DataString = String.Empty
        objGetBillResult.BillText = String.Empty
        objGetBillResult.BILLRef = String.Empty
        objGetBillResult.m_dValue = 0
        objGetBillResult.Currency = String.Empty


        SyncLock (m_TrackUpdateLock)

            Dim objTrackMasterTable As New cTrackingMaster
            Dim iBillPos As Integer

            ' Only a starting value; GetPaySenseTrackingInfo always sets the track type.
            Dim iTrackType As Integer = cTransaction.eTrackType.ePayZoneTransaction
            Dim lTableNo As Long = 0
            ' szBillRef is passed ByRef, so after this call it holds only the text left once the
            ' prefix and position are removed. The length test below checks that remainder.
            GetPaySenseTrackingInfo(szBillRef, lTableNo, iTrackType, iBillPos)
            If szBillRef.Length > 0 Then
                ' Only rows not in use on any ECR match. A bill currently open on an ECR is
                ' reported as not found and stays locked.
                If objTrackMasterTable.Open("Select * From " & objTrackMasterTable.TableName & " Where Offset=" & lTableNo & " AND TrackType=" & iTrackType & " AND IsBackup=0 And OnEcr=0 Order By Offset") = True Then
                    If Not objTrackMasterTable.EOF Then
                        Dim objTrack As New cTrackMasterRec
                        objTrack.InitFromDatabase(objTrackMasterTable)
                        objGetBillResult.m_lTrackMasterID = objTrackMasterTable.LongValue("ID")
                    Else
                        objGetBillResult.DataString = "BILL NOT FOUND"
                        objGetBillResult.m_bError = True
                        objGetBillResult.m_bNotFound = True
                    End If
                Else
                    objGetBillResult.DataString = "CANNOT OPEN TRACKMASTER"
                    objGetBillResult.m_bError = True
                End If
                objTrackMasterTable.Close()
            Else
                objGetBillResult.DataString = "BILL NOT FOUND"
                objGetBillResult.m_bError = True
                objGetBillResult.m_bNotFound = True
            End If
            If Not objGetBillResult.m_bError Then

                ' Runs still inside m_TrackUpdateLock, so the unlock cannot interleave with a
                ' VerifoneGetBIll lookup and lock.
                UnlockTransaction(objGetBillResult.m_lTrackMasterID)

            End If

        End SyncLock

        Return objGetBillResult

    End Function

    ''' <summary>
    ''' Splits a reference such as "B1234/2" into track type ePayZoneBilled, table number 1234 and
    ''' position 2, and leaves "1234" in szBillRef. The three prefix tests run one after another,
    ''' not as alternatives. So "TB12" strips "T" and then "B", ending as ePayZoneBilled with "12".
    ''' Without a prefix the type stays ePayZoneTransaction.
    ''' </summary>
    Private Sub GetPaySenseTrackingInfo(ByRef szBillRef As String, ByRef lTableNo As Long, ByRef eTrackType As Integer, ByRef iBillPos As Integer)

        eTrackType = cTransaction.eTrackType.ePayZoneTransaction
        If szBillRef.StartsWith("T") Then
            eTrackType = cTransaction.eTrackType.ePayZoneTransaction
            szBillRef = Mid(szBillRef, 2)
        End If
        If szBillRef.StartsWith("B") Then
            eTrackType = cTransaction.eTrackType.ePayZoneBilled
            szBillRef = Mid(szBillRef, 2)
        End If
        If szBillRef.StartsWith("C") Then
            eTrackType = cTransaction.eTrackType.eCachedBill
            szBillRef = Mid(szBillRef, 2)
        End If

        'parse out the bill position
        Dim iIndex As Integer
        ' IndexOf is 0-based while Mid is 1-based. For "1234/2", iIndex is 4, Mid(s, 6) gives "2"
        ' and Mid(s, 1, 4) gives "1234". With no slash, iBillPos keeps the caller's value.
        iIndex = szBillRef.IndexOf("/")
        If iIndex > -1 Then
            Dim szTmp As String
            szTmp = Mid(szBillRef, iIndex + 2)
            Try
                ' The implicit string-to-Integer conversion throws on text that is not numeric,
                ' and the catch turns that into position 0.
                iBillPos = szTmp
            Catch ex As Exception
                iBillPos = 0
            End Try
            szBillRef = Mid(szBillRef, 1, iIndex)

        End If

        Try
            ' The table number also falls back to 0 when the remaining text cannot be converted to
            ' Long.
            lTableNo = szBillRef
        Catch ex As Exception
            lTableNo = 0
        End Try

    End Sub

End Class
