' Sends kitchen video status updates for one transaction to up to two kitchen video units on the
' register: the one returned for the KV model and the one returned for the KVWithName model. For
' each unit it first collects the transaction's distinct document IDs from its items. It then
' creates one document through CreateKVPrintDoc, adds one status record per ID, and sends the
' document once with SendToKV. The KV unit takes its values in numbered item-data fields. The
' KVWithName unit takes them in a string array that carries a line key shared by the whole call.
' CreateKVPrintDoc must run before records are added and before SendToKV, because objDoc stays
' Nothing until then.
Imports System
Imports System.Drawing.Image
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Imports EposDatabase
Imports EposDatabase.cTransaction
Imports EposDatabase.cTransItem
Imports EposDatabase.cECRRec
Imports EposDatabase.cLFRRec
Imports EposDatabase.cReportRec
Imports EposDatabase.cReportTaxRec
Imports EposDatabase.cTrackingDepartment
Imports EposDatabase.cTrackingDriver
Imports EposComms.cTCPServer
Imports EposWebComms

Partial Public Class cPrinting

    ''' <summary>
    ''' The status kind picks the payload for each unit. Any kind that a unit's Select does not list
    ''' sends nothing to that unit. arrData is used only by the KVWithName unit, for bill printed,
    ''' course away, cancel check, closed, order status and move table. When bCorrection is True,
    ''' the pager and mobile lookups are skipped, so those updates carry zero or empty values
    ''' instead of the entered ones. objCurrentClerk is only passed on to CreateKVPrintDoc.
    ''' </summary>
    Public Shared Sub UpdateKVStatus(ByVal szAppPath As String, ByVal objTransaction As EposDatabase.cTransaction, ByVal eQSRStatus As cKVDocument.enumQSRStatus, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal arrData() As String, ByVal bCorrection As Boolean)
        Dim objThisKV As EposDatabase.cKitchenVideoRec = Nothing
        Dim objKVWithName As EposDatabase.cKitchenVideoRec = Nothing
        Dim objTransItem As EposDatabase.cTransItem = Nothing
        Dim lKVDocID As Long = 0
        ' Used as a set: each ID is both key and value, so an ID that appears on several items
        ' yields one status record. A fresh Hashtable is created for each unit, so IDs from the
        ' first unit never leak into the second.
        Dim hsDocIDs As Hashtable = Nothing
        Dim objDoc As cKVDocument = Nothing
        Dim szOffset As String = String.Empty
        Dim idx As Integer = 0
        Dim objQSRStatus As cKVDocument.cQSRStatus
        Dim dTotals As EposDatabase.cGetTotalsResult

        ' A missing transaction ends the call before any unit is looked up, so neither unit is
        ' told anything.
        If objTransaction Is Nothing Then Exit Sub

        ' If no KV-model unit is returned, the whole first block is skipped and only the
        ' KVWithName unit is considered.
        objThisKV = GetKVForType(cKitchenVideo.eNumKVModels.KV, objThisEcr)

        If Not objThisKV Is Nothing Then
            hsDocIDs = New Hashtable
            objDoc = Nothing

            ' Only items with a QSR check number above zero count. For example, items with check
            ' numbers 5, 5, 7 and 0 give the set {5, 7}, which means two status records. Hashtable
            ' enumeration order is not insertion order, so records may reach the document in any
            ' order.
            For idx = 0 To (objTransaction.TransItems.Items.Count - 1)
                objTransItem = DirectCast(objTransaction.TransItems.Item(idx), cTransItem)
                If (Not objTransItem Is Nothing) AndAlso (objTransItem.QSRCheckNo > 0) Then
                    If hsDocIDs.ContainsKey(objTransItem.QSRCheckNo) = False Then
                        hsDocIDs.Add(objTransItem.QSRCheckNo, objTransItem.QSRCheckNo)
                    End If
                End If
            Next idx

            ' Builds the table label sent with name, bill and close updates. A global table sends
            ' an empty label, and a local table or any other track type sends the offset as it is.
            ' A named tab sends the offset with a "Tab" prefix, so offset 12 becomes "Tab12".
            szOffset = String.Empty
            Select Case objTransaction.TrackType
                Case Is = cTransaction.eTrackType.eta_GlobalTable
                    szOffset = String.Empty

                Case Is = cTransaction.eTrackType.eta_LocalTable
                    szOffset = objTransaction.Offset

                Case Is = cTransaction.eTrackType.eta_NamedTab
                    szOffset = "Tab" & objTransaction.Offset

                Case Else
                    szOffset = objTransaction.Offset
            End Select

            ' Each case except open-table sends nothing when no item carries a check number, so
            ' transactions not yet sent to the kitchen produce no traffic.
            Select Case eQSRStatus
                Case Is = cKVDocument.enumQSRStatus.eSetCheckDestinationEx
                    If hsDocIDs.Count > 0 Then
                        ' The seating area is resolved from the cache. If it is not found, no
                        ' document is created and nothing is sent for this status.
                        Dim objArea As cSeatingAreasRec = New cSeatingAreas().FindCache(objTransaction.SeatingArea)

                        If Not objArea Is Nothing Then
                            ' objDoc is Nothing before this call and is used straight after it, so
                            ' this call is what supplies the document that the records go into.
                            CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                            ' One record per check number, each carrying the area number and
                            ' description, so every check on the transaction moves to the same
                            ' destination.
                            For Each entry As DictionaryEntry In hsDocIDs
                                lKVDocID = entry.Value
                                objQSRStatus = New cKVDocument.cQSRStatus
                                objQSRStatus.m_eStatusType = eQSRStatus
                                objQSRStatus.m_szItemData1 = lKVDocID
                                objQSRStatus.m_szItemData2 = objArea.AreaNo
                                objQSRStatus.m_szItemData3 = objArea.Description
                                objDoc.AddQSRStatus(objQSRStatus)
                            Next

                            ' A single send carries all the records built above, rather than one
                            ' send per check.
                            objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                        End If
                    End If

                ' Renames each check to the current table label computed from the track type.
                Case Is = cKVDocument.enumQSRStatus.eSetCheckTableName
                    If hsDocIDs.Count > 0 Then

                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = eQSRStatus
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = szOffset
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                ' Moving a table is reported to this unit as a table-name change, using the label
                ' for the transaction's current offset. The unit therefore sees a move as a rename
                ' of every check.
                Case Is = cKVDocument.enumQSRStatus.eMoveTable
                    If hsDocIDs.Count > 0 Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = cKVDocument.enumQSRStatus.eSetCheckTableName
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = szOffset
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                Case Is = cKVDocument.enumQSRStatus.eSetPagerNo
                    Dim lPagerNo As Long = 0
                    Dim szPagerDescription As String = String.Empty

                    ' A correction leaves the pager number at zero, so the records clear the pager
                    ' shown on the unit instead of repeating the old one.
                    If bCorrection = False Then
                        objTransItem = objTransaction.GetLineItem(cTransItem.eLineTypes.ltPagerNo)
                        ' A pager line that has been error-corrected is treated as absent, so its
                        ' number is not sent.
                        If (Not objTransItem Is Nothing) AndAlso (objTransItem.ErrorCorrected = False) Then
                            ' The pager number is held in the line item's Offset, and only that
                            ' number goes to this unit.
                            lPagerNo = objTransItem.Offset
                            szPagerDescription = objTransItem.StringData1
                        End If
                    End If

                    If hsDocIDs.Count > 0 Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = eQSRStatus
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = lPagerNo
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                Case Is = cKVDocument.enumQSRStatus.eSetMobileNumber
                    Dim szMobileNumber As String = String.Empty

                    ' As with the pager, a correction sends an empty mobile number. Otherwise the
                    ' most recently entered mobile line is used, so a later entry replaces an
                    ' earlier one.
                    If bCorrection = False Then
                        objTransItem = objTransaction.GetLastLineItem(cTransItem.eLineTypes.ltMobileNumEntered)
                        If Not objTransItem Is Nothing Then
                            szMobileNumber = objTransItem.Description
                        End If
                    End If

                    If hsDocIDs.Count > 0 Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = eQSRStatus
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = szMobileNumber
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                ' Sends the transaction's track name as the customer name for every check.
                Case Is = cKVDocument.enumQSRStatus.eSetCustomerName
                    If hsDocIDs.Count > 0 Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = eQSRStatus
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = objTransaction.TrackName
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                ' A web order name goes out as a customer-name status, so this unit shows it in
                ' the same place as a typed customer name.
                Case Is = cKVDocument.enumQSRStatus.eSetWebOrderName
                    If hsDocIDs.Count > 0 Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = cKVDocument.enumQSRStatus.eSetCustomerName
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = objTransaction.WebOrderName
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                ' A printed bill is reported per check together with the table label.
                Case Is = cKVDocument.enumQSRStatus.eBillPrinted
                    If hsDocIDs.Count > 0 Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = eQSRStatus
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = szOffset
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                ' Unlike the other cases, this does not depend on check numbers. ResBookingRef
                ' acts as a marker: after sending, it is set to the offset text. A repeat call for
                ' the same offset then sends nothing. For offset 12, a first call where
                ' ResBookingRef is not "12" sends and stores "12", and a second call is skipped.
                Case Is = cKVDocument.enumQSRStatus.eOpenTable
                    If Not objTransaction.ResBookingRef = objTransaction.Offset.ToString Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        objQSRStatus = New cKVDocument.cQSRStatus
                        objQSRStatus.m_eStatusType = eQSRStatus
                        ' Here the first item-data field holds the table label rather than a check
                        ' number, and the second holds the cover count from Covers(False).
                        objQSRStatus.m_szItemData1 = szOffset
                        objQSRStatus.m_szItemData2 = objTransaction.Covers(False)
                        objDoc.AddQSRStatus(objQSRStatus)
                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                        objTransaction.ResBookingRef = objTransaction.Offset.ToString
                    End If

                ' A cancel record carries only the check number, with no further data.
                Case Is = cKVDocument.enumQSRStatus.eCancelCheck
                    If hsDocIDs.Count > 0 Then
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = eQSRStatus
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                Case Is = cKVDocument.enumQSRStatus.eTendered
                    If hsDocIDs.Count > 0 Then
                        ' Totals are calculated once, before the loop, so every check record
                        ' carries the same figures for the whole transaction, not per-check
                        ' amounts. The sale total is written to both the second and the fourth
                        ' data fields.
                        dTotals = objTransaction.GetTotals(False)
                        CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            objQSRStatus = New cKVDocument.cQSRStatus
                            objQSRStatus.m_eStatusType = eQSRStatus
                            objQSRStatus.m_szItemData1 = lKVDocID
                            objQSRStatus.m_szItemData2 = dTotals.m_dSaleTotal
                            objQSRStatus.m_szItemData3 = dTotals.m_dPlusTax
                            objQSRStatus.m_szItemData4 = dTotals.m_dSaleTotal
                            objQSRStatus.m_szItemData5 = dTotals.m_dTotalTakings
                            objQSRStatus.m_szItemData6 = dTotals.m_dChange
                            objDoc.AddQSRStatus(objQSRStatus)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                    End If

                Case Is = cKVDocument.enumQSRStatus.eClosed
                    ' Telephone pickup sales never send a closed status to this unit, even when
                    ' they have check numbers.
                    If objTransaction.TransactionSaleType <> cTransItem.eLineSaleType.ltPickupTelephone Then
                        If hsDocIDs.Count > 0 Then
                            CreateKVPrintDoc(objDoc, objThisKV.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                            For Each entry As DictionaryEntry In hsDocIDs
                                lKVDocID = entry.Value
                                objQSRStatus = New cKVDocument.cQSRStatus
                                objQSRStatus.m_eStatusType = eQSRStatus
                                objQSRStatus.m_szItemData1 = lKVDocID
                                objQSRStatus.m_szItemData2 = szOffset
                                objDoc.AddQSRStatus(objQSRStatus)
                            Next

                            objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                        End If
                    End If
            End Select

        End If

        ' The KVWithName unit is handled independently of the KV unit, so one call can update
        ' both, one or neither.
        objKVWithName = GetKVForType(cKitchenVideo.eNumKVModels.KVWithName, objThisEcr)

        If Not objKVWithName Is Nothing Then
            hsDocIDs = New Hashtable
            Dim lKeySeq As Long = 0
            objDoc = Nothing
            ' The line key is the first eight bytes of a new GUID read as a 64-bit integer, which
            ' can be negative. It is shared by every record in this call and differs from call to
            ' call, so the unit can group the records of one update.
            lKeySeq = BitConverter.ToInt64(Guid.NewGuid().ToByteArray(), 0)

            For idx = 0 To (objTransaction.TransItems.Items.Count - 1)
                objTransItem = DirectCast(objTransaction.TransItems.Item(idx), cTransItem)
                ' This unit is keyed by the item's KV document ID rather than by its QSR check
                ' number; items with zero or negative IDs are skipped.
                If (Not objTransItem Is Nothing) AndAlso (objTransItem.KVDocID > 0) Then
                    If hsDocIDs.ContainsKey(objTransItem.KVDocID) = False Then
                        hsDocIDs.Add(objTransItem.KVDocID, objTransItem.KVDocID)
                    End If
                End If
            Next idx

            ' Nothing is sent to this unit when no item has a document ID. There is no open-table
            ' case here, so opening a table only reaches the KV unit.
            If hsDocIDs.Count > 0 Then
                Select Case eQSRStatus
                    Case Is = cKVDocument.enumQSRStatus.eSetCheckDestinationEx
                        ' As for the KV unit, an area missing from the cache means nothing is sent
                        ' for this status.
                        Dim objArea As cSeatingAreasRec = New cSeatingAreas().FindCache(objTransaction.SeatingArea)

                        If Not objArea Is Nothing Then
                            CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                            For Each entry As DictionaryEntry In hsDocIDs
                                lKVDocID = entry.Value
                                Dim objKVM2 As New cKVDocument.cKVM2Status
                                objKVM2.m_eStatusType = eQSRStatus
                                objKVM2.m_lKVDocID = lKVDocID
                                ' The area number and description travel as a two-element array
                                ' instead of separate fields.
                                objKVM2.m_arrData = New String() {objArea.AreaNo, objArea.Description}
                                objKVM2.m_lLineKey = lKeySeq
                                objDoc.AddKVM2Status(objKVM2)
                            Next

                            objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                        End If

                    Case Is = cKVDocument.enumQSRStatus.eSetMobileNumber
                        Dim szMobileNumber As String = String.Empty

                        ' A correction sends an empty mobile number; otherwise the last mobile
                        ' line entered on the transaction is used.
                        If bCorrection = False Then
                            objTransItem = objTransaction.GetLastLineItem(cTransItem.eLineTypes.ltMobileNumEntered)
                            If Not objTransItem Is Nothing Then
                                szMobileNumber = objTransItem.Description
                            End If
                        End If

                        ' Unlike the KV branch, these cases have no per-case count check, because
                        ' the count was already tested once above.
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            objKVM2.m_arrData = New String() {szMobileNumber}
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    Case Is = cKVDocument.enumQSRStatus.eSetPagerNo
                        Dim lPagerNo As Long = 0
                        Dim szPagerDescription As String = String.Empty

                        ' With a correction, the array becomes a zero pager number and an empty
                        ' description; otherwise the values come from the first pager line, unless
                        ' that line is error-corrected.
                        If bCorrection = False Then
                            objTransItem = objTransaction.GetLineItem(cTransItem.eLineTypes.ltPagerNo)
                            If (Not objTransItem Is Nothing) AndAlso (objTransItem.ErrorCorrected = False) Then
                                lPagerNo = objTransItem.Offset
                                szPagerDescription = objTransItem.StringData1
                            End If
                        End If

                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            ' Unlike the KV unit, this one receives the pager description as well
                            ' as the number. Both are placed in a string array, so the number is
                            ' sent as text.
                            objKVM2.m_arrData = New String() {lPagerNo, szPagerDescription}
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    Case Is = cKVDocument.enumQSRStatus.eSetCustomerName
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            ' The track name is the only array element.
                            objKVM2.m_arrData = New String() {objTransaction.TrackName}
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    Case Is = cKVDocument.enumQSRStatus.eSetWebOrderName
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            ' Unlike the KV branch, the web order name keeps its own status type
                            ' here instead of being sent as a customer-name update.
                            objKVM2.m_arrData = New String() {objTransaction.WebOrderName}
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    Case Is = cKVDocument.enumQSRStatus.eBillPrinted
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            ' The caller's arrData array is assigned directly. Every record in
                            ' this document therefore refers to the same array instance, and the
                            ' caller decides its contents.
                            objKVM2.m_arrData = arrData
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    ' Course-away exists only for this unit, and its content comes entirely from
                    ' arrData.
                    Case Is = cKVDocument.enumQSRStatus.eCourseAway
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            objKVM2.m_arrData = arrData
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    ' Unlike the KV unit, a cancel record here also carries the caller's arrData.
                    Case Is = cKVDocument.enumQSRStatus.eCancelCheck
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            objKVM2.m_arrData = arrData
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    Case Is = cKVDocument.enumQSRStatus.eTendered
                        ' Totals are calculated once and shared by every record, just as in the KV
                        ' branch.
                        Dim dTotal As EposDatabase.cGetTotalsResult = objTransaction.GetTotals(False)
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            ' The order is sale total, plus tax, sale total again, total takings
                            ' and change. The sale total appears twice to keep the same positions
                            ' as the numbered fields sent to the KV unit.
                            objKVM2.m_arrData = New String() {dTotal.m_dSaleTotal, dTotal.m_dPlusTax, dTotal.m_dSaleTotal, dTotal.m_dTotalTakings, dTotal.m_dChange}
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    Case Is = cKVDocument.enumQSRStatus.eClosed
                        ' Telephone pickup sales are excluded from the closed status here as well.
                        If objTransaction.TransactionSaleType <> cTransItem.eLineSaleType.ltPickupTelephone Then
                            CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                            For Each entry As DictionaryEntry In hsDocIDs
                                lKVDocID = entry.Value
                                Dim objKVM2 As New cKVDocument.cKVM2Status
                                objKVM2.m_eStatusType = eQSRStatus
                                objKVM2.m_lKVDocID = lKVDocID
                                objKVM2.m_arrData = arrData
                                objKVM2.m_lLineKey = lKeySeq
                                objDoc.AddKVM2Status(objKVM2)
                            Next

                            objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                        End If

                    ' Order status updates exist only for this unit and are passed through from
                    ' arrData.
                    Case Is = cKVDocument.enumQSRStatus.eSetOrderStatus
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            objKVM2.m_arrData = arrData
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)

                    ' Unlike the KV unit, a move keeps its own status type and uses the caller's
                    ' arrData instead of the computed table label.
                    Case Is = cKVDocument.enumQSRStatus.eMoveTable
                        CreateKVPrintDoc(objDoc, objKVWithName.m_lKVNo, objThisEcr, 0, 0, Date.Now, objCurrentClerk, objTransaction, False, False, String.Empty, 0, Nothing, 1, Nothing, String.Empty, False, 0)

                        For Each entry As DictionaryEntry In hsDocIDs
                            lKVDocID = entry.Value
                            Dim objKVM2 As New cKVDocument.cKVM2Status
                            objKVM2.m_eStatusType = eQSRStatus
                            objKVM2.m_lKVDocID = lKVDocID
                            objKVM2.m_arrData = arrData
                            objKVM2.m_lLineKey = lKeySeq
                            objDoc.AddKVM2Status(objKVM2)
                        Next

                        objDoc.SendToKV(szAppPath, objThisEcr, False, True, True)
                End Select
            End If
        End If
    End Sub

End Class
