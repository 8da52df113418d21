' Holds the header state of a kitchen-video document, reorders its lines and turns the header into
' text records. ConsolidateItems and SortKPItems each take a shallow clone of m_arrLines, clear it
' and refill it, so each one works on whatever order the other, or AddLine, left behind.
' PosLinkKVLine and PosLinkKVLineV2 flatten the header fields into one record: an "H" marker,
' fields split by Chr(31), a trailing separator and then Chr(2). FinalByteArray builds a separate
' fixed-width record from the till number, order number and clerk name. GetDOCID supplies 64-bit
' document ids under a shared lock.
Partial Public Class cKVDocument

    Private m_bPriorityOrder As Boolean
    Private m_dtDocDate As Date
    Private m_eOrderStatus As cKVDocument.eOrderStatus
    Private m_dtBusDate As Date
    Private m_szPosLinkVer As String
    Private m_bWantKpCats As Boolean
    Private m_bWantKVConsolidate As Boolean
    Private m_bShowTableDescription As Boolean
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szTrackName As String
    Private m_lTransOffset As Long
    Private m_eTransType As EposDatabase.cTransaction.eTrackType
    Private m_bIsTraining As Boolean
    Private m_bIsEngineer As Boolean
    Private m_bIsWastage As Boolean
    Private m_objTestPrintRec As EposDatabase.cKitchenVideoRec
    Private m_iLocationNo As Integer
    Private m_iCovers As Integer

    Private m_objKVRec As EposDatabase.cKitchenVideoRec
    Private m_bRouteTo1 As Boolean
    Private m_eSaleType As cKVDocument.eSalesType
    Private m_eWebOrderType As cKVDocument.eNumWebOrderType

    Private m_iSeatingArea As Integer
    Private m_szSeatingAreaDesc As String
    Private m_szWebOrderName As String
    Private m_szWebOrderDisplayNo As String
    Private m_szWebOrderPhone As String
    Private m_szTableDescription As String
    Private m_lWebOrderNo As Long
    Private m_lPagerNo As Long
    Private m_szPagerOrderGUID As String
    Private m_szMobileNo As String

    Private m_lRCount As Long

    Private m_lQSRCheckNo As Long
    Private m_iQsrCourseNo As Integer
    Private m_bNewQSRCheck As Boolean
    Private m_lTrackNumber As Long
    Private m_dtWebOrderTimeFrom As DateTime
    Private m_dtWebOrderTimeTo As DateTime
    Private m_szQSRCourseName As String

    Private m_bRealTime As Boolean
    Private m_bDontMerge As Boolean
    Private m_iKVDocTicketType As Integer
    Private m_szLoyaltyCustomerName As String
    Private m_szTillDescription As String
    Private m_iWebOrderNamePrintFlags As Integer
    Private m_bHasAllergen As Boolean
    Private m_szDeliveryLocation As String
    Private m_lStartLineSequence As Long

    Private Shared m_objSendLock As New Object
    ''' <summary>
    ''' Shared fields, so one lock object covers every instance; GetDOCID serialises on m_objIDLock.
    ''' </summary>
    Private Shared m_objIDLock As New Object
    Private Shared m_objLock As New Object
    Private m_eStatus As cKVDocument.cKVDocHeadRec.eOrderStatus

    ''' <summary>
    ''' Takes the first 8 of the 16 bytes of a new GUID as a signed 64-bit id, so the result can be
    ''' negative. The ECR record argument plays no part in the value.
    ''' </summary>
    Public Shared Function GetDOCID(ByVal objEcrRec As EposDatabase.cECRRec) As Long
        SyncLock m_objIDLock
            Return BitConverter.ToInt64(System.Guid.NewGuid.ToByteArray, 0)
        End SyncLock
    End Function

    ''' <summary>
    ''' Builds a fixed-width ASCII record: a 2-digit till number, a 4-digit order number, constant
    ''' fields, a 12-character clerk name and CR LF. For example, till 3, order 57 and clerk "ANN"
    ''' give "03", "0057", the constants, "ANN" padded with 9 spaces, then CR LF.
    ''' </summary>
    Private Function FinalByteArray() As Byte()
        Dim szFinal As String = ""
        Dim szTill As String
        Dim szOrderNo As String

        ' PadLeft only widens a value, so a till number of 100 or more stays 3 or more digits and
        ' shifts every later field to the right.
        szTill = m_iTillNo.ToString
        szTill = szTill.PadLeft(2, "0"c)
        szFinal &= szTill

        szOrderNo = m_lOrderNo.ToString
        ' Keeps the leading characters, so order 123456 becomes "1234", not "3456". A shorter
        ' number is zero-padded on the left, so 57 becomes "0057".
        If szOrderNo.Length > 4 Then
            szOrderNo = Mid(szOrderNo, 1, 4)
        End If

        szOrderNo = szOrderNo.PadLeft(4, "0"c)
        szFinal &= szOrderNo
        szFinal &= "000000000000000"
        szFinal &= "4"
        szFinal &= "000000"
        szFinal &= "2100"
        szFinal &= "+"

        ' This writes back to the m_szClerkName field itself, not to a local copy. After a call,
        ' the stored name is cut to 12 characters and padded with trailing spaces, and any later
        ' use of the field sees that value.
        If m_szClerkName.Length > 12 Then
            m_szClerkName = Mid(m_szClerkName, 1, 12)
        End If
        m_szClerkName = m_szClerkName.PadRight(12, " "c)

        szFinal &= m_szClerkName
        szFinal &= Chr(13)
        szFinal &= Chr(10)

        Return ConvertStringToByteArray(szFinal)


    End Function

    Public Property WantKPCats() As Boolean
        Get
            Return m_bWantKpCats
        End Get
        Set(ByVal value As Boolean)
            m_bWantKpCats = value
        End Set
    End Property

    Public Property WantKVConsolidate() As Boolean
        Get
            Return m_bWantKVConsolidate
        End Get
        Set(ByVal value As Boolean)
            m_bWantKVConsolidate = value
        End Set
    End Property

    Public Property ShowTableDescription() As Boolean
        Get
            Return m_bShowTableDescription
        End Get
        Set(ByVal value As Boolean)
            m_bShowTableDescription = value
        End Set
    End Property

    Public Property LastError() As String
        Get
            Return m_szLastError
        End Get
        Set(ByVal value As String)
            m_szLastError = value
        End Set
    End Property

    Public Property KVSeatsInSeatingNumberOrder() As Boolean
        Get
            Return m_bKVSeatsInSeatingNumberOrder
        End Get
        Set(ByVal value As Boolean)
            m_bKVSeatsInSeatingNumberOrder = value
        End Set
    End Property


    ''' <summary>
    ''' Merges KP item lines only when WantKVConsolidate is set and there is at least one line;
    ''' otherwise the list is left untouched. Lines that are not KP item lines go back first, in
    ''' their original order. The merged items follow, each main item and then its condiments, as
    ''' rebuilt by AddLine.
    ''' </summary>
    Public Sub ConsolidateItems()
        Dim objLine As cKVDocument.cKVLine
        Dim objItemSold As EposDatabase.cPluConsolidator.cPluConsolidatedRec
        Dim lBillNo As Long
        Dim eRefund As EposDatabase.cTransItem.eRefundType
        Dim arrItems As ArrayList

        If m_arrLines IsNot Nothing Then
            If m_arrLines.Count > 0 Then

                Dim arrClone As ArrayList
                lBillNo = 0

                If Me.WantKVConsolidate = True Then
                    ' Clone gives a shallow copy of the ArrayList, so the line objects are shared
                    ' with the clone. Clearing m_arrLines afterwards does not lose them.
                    arrClone = m_arrLines.Clone
                    m_arrLines.Clear()

                    ' The consolidator is given the seat-order and KP-category settings of this
                    ' document, plus two global display options read at the time of the call.
                    Dim objConsolidator As New EposDatabase.cPluConsolidator(True, Me.KVSeatsInSeatingNumberOrder, Me.WantKPCats, _
                        EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KvShowCustomerOccupancy), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KvShowWebOrderPhone), True)
                    For Each objLine In arrClone
                        If objLine.IsKPItemLine = True Then
                            ' A refunded line goes to the consolidator as TreatAsRefundNoLinkText;
                            ' every other line goes as NoRefund.
                            If objLine.m_bRefund = True Then
                                eRefund = EposDatabase.cTransItem.eRefundType.TreatAsRefundNoLinkText
                            Else
                                eRefund = EposDatabase.cTransItem.eRefundType.NoRefund
                            End If
                            objConsolidator.ProcessItem(objLine.m_lPluNo, objLine.m_iQty, objLine.m_szDesc, objLine.m_lModifierNo, objLine.m_bSoldAsCondiment, objLine.m_bHasCondiments, _
                                eRefund, objLine.m_bErrorCorrected, False, _
                                objLine.m_lPrintGroup, objLine.m_dValue, objLine.m_bDBLHeight, _
                                objLine.m_bDBLWidth, objLine.m_bBold, objLine.m_bRed, Me.ShowQty, _
                                Me.ShowCondQty, objLine.m_iTillNo, objLine.m_szClerkName, objLine.m_bAddToStats, _
                                objLine.m_szDateSold, objLine.m_szTimeSold, objLine.m_lPriceLevel, objLine.m_lClerkID, objLine.TransItemGUID, objLine.m_dWeight, objLine.m_iSeatNo, objLine.m_bAdHocCondiment, _
                                objLine.m_dCompValue, objLine.m_dTotalValueExcludingComps)

                            If lBillNo = 0 Then
                                lBillNo = objLine.m_lBillNo
                            End If
                        Else
                            m_arrLines.Add(objLine)
                        End If
                    Next

                    ' Must run before Items is read, so that the basket is complete when the
                    ' merged results are taken.
                    objConsolidator.CompleteItemBasket()

                    arrItems = objConsolidator.Items

                    If arrItems IsNot Nothing Then
                        For Each objItemSold In arrItems
                            Dim objMainPlu As EposDatabase.cPluConsolidator.cPluRec = objItemSold.MainPlu
                            Dim lCondiments As Long = objItemSold.CondimentPlus.Count
                            Dim lItemNo As Integer

                            ' An item with no main PLU adds no parent line, but its condiments are
                            ' still added below.
                            If objMainPlu IsNot Nothing Then
                                ' Quantity and value come from the merged item, not from the main
                                ' PLU, so two identical sales of quantity 1 come back as one line
                                ' with quantity 2. CInt rounds a fractional quantity and raises an
                                ' error for one outside the Integer range.
                                Me.AddLine(CInt(objMainPlu.SoldOnEcr), objMainPlu.SoldClerkName, objMainPlu.PluNo, objMainPlu.Description, CInt(objItemSold.Quantity), objItemSold.Value, _
                                     objMainPlu.IsCondiment, objMainPlu.ErrorCorrected, objMainPlu.PrinterGroup, objMainPlu.DoubleWidth, _
                                     objMainPlu.DoubleHeight, objMainPlu.Bold, objMainPlu.Red, objMainPlu.HasCondiments, _
                                     objMainPlu.ModifierNo, objMainPlu.AddToStats, objMainPlu.PriceLevel, objMainPlu.TimeSold, objMainPlu.DateSold, objMainPlu.SoldClerkID, objMainPlu.Refunded, objMainPlu.TransItemKey)
                            End If

                            lItemNo = 1
                            For Each objCondimentPlu As EposDatabase.cPluConsolidator.cPluRec In objItemSold.CondimentPlus
                                ' Each condiment line is given the main item's TransItemKey, when
                                ' there is one, rather than its own, which ties it to its parent item.
                                Me.AddLine(CInt(objCondimentPlu.SoldOnEcr), objCondimentPlu.SoldClerkName, objCondimentPlu.PluNo, objCondimentPlu.Description, CInt(objCondimentPlu.Quantity), objCondimentPlu.Value, _
                                     objCondimentPlu.IsCondiment, objCondimentPlu.ErrorCorrected, objCondimentPlu.PrinterGroup, objCondimentPlu.DoubleWidth, _
                                     objCondimentPlu.DoubleHeight, objCondimentPlu.Bold, objCondimentPlu.Red, objCondimentPlu.HasCondiments, _
                                     objCondimentPlu.ModifierNo, objCondimentPlu.AddToStats, objCondimentPlu.PriceLevel, objCondimentPlu.TimeSold, objCondimentPlu.DateSold, objCondimentPlu.SoldClerkID, objCondimentPlu.Refunded, If(objMainPlu IsNot Nothing, objMainPlu.TransItemKey, objCondimentPlu.TransItemKey))
                                lItemNo += 1
                            Next
                        Next
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds m_arrLines in print-group order when WantKPCats is set; otherwise it keeps the same
    ''' order. In both cases AddCorrectionLine is called right after each error-corrected item is
    ''' put back.
    ''' </summary>
    Public Sub SortKPItems(ByVal objcollGroups As Microsoft.VisualBasic.Collection)
        Dim objLine As cKVDocument.cKVLine
        Dim objPrintGrpRec As EposDatabase.cPrintGroupRec
        Dim bFirstTime As Boolean
        Dim arrClone As ArrayList

        If m_arrLines IsNot Nothing Then
            If m_arrLines.Count > 0 Then

                bFirstTime = True
                arrClone = New ArrayList
                arrClone = m_arrLines.Clone

                m_arrLines.Clear()

                ' Lines that are not item lines are put back first. Next come item lines whose
                ' print group is not a key of objcollGroups, under one "-- Unknown Group --"
                ' heading. Last, for each group record in collection order, come that group's
                ' items under a heading with the group's description and red flag.
                If WantKPCats = True Then

                    For Each objLine In arrClone
                        If objLine.m_eLineType <> cKVDocument.cKVLine.eKVLineType.eItemLine Then
                            m_arrLines.Add(objLine)
                        End If
                    Next

                    For Each objLine In arrClone
                        If objLine.m_eLineType = cKVDocument.cKVLine.eKVLineType.eItemLine Then
                            ' Contains tests the collection's keys, so the collection has to be
                            ' keyed by the print group number as a string. A group whose number is
                            ' keyed any other way is treated as unknown.
                            If objcollGroups.Contains(objLine.m_lPrintGroup.ToString) = False Then
                                ' bFirstTime makes sure the unknown heading is added once, and
                                ' only when such an item exists.
                                If bFirstTime = True Then
                                    Me.AddKPGroupLine("-- Unknown Group --", 0, False)
                                    bFirstTime = False
                                End If
                                m_arrLines.Add(objLine)
                                If objLine.m_bErrorCorrected = True Then
                                    Me.AddCorrectionLine()
                                End If

                            End If
                        End If
                    Next


                    ' For Each over a VB Collection yields its values, which are cast to
                    ' cPrintGroupRec. Each group gets a heading only if at least one item matches
                    ' it, so empty groups leave no trace.
                    For Each objPrintGrpRec In objcollGroups
                        bFirstTime = True
                        For Each objLine In arrClone
                            If objLine.m_eLineType = cKVDocument.cKVLine.eKVLineType.eItemLine Then
                                If objLine.m_lPrintGroup = objPrintGrpRec.m_lPrintGroupNo Then
                                    If bFirstTime = True Then
                                        Me.AddKPGroupLine(objPrintGrpRec.Description, objPrintGrpRec.m_lPrintGroupNo, objPrintGrpRec.m_bPrintRed)
                                        bFirstTime = False
                                    End If
                                    m_arrLines.Add(objLine)

                                    If objLine.m_bErrorCorrected = True Then
                                        Me.AddCorrectionLine()
                                    End If

                                End If
                            End If
                        Next
                    Next
                Else
                    ' Without categories, every line, item or not, goes back in its original
                    ' position. The only change is the correction line after each error-corrected
                    ' line.
                    For Each objLine In arrClone
                        m_arrLines.Add(objLine)


                        If objLine.m_bErrorCorrected = True Then
                            Me.AddCorrectionLine()
                        End If

                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' First record layout. Booleans are concatenated in their text form ("True"/"False"). The
    ''' reader splits fields by position, so the order and count of fields must stay exactly as
    ''' written.
    ''' </summary>
    Public ReadOnly Property PosLinkKVLine() As String
        Get
            Dim szLine As String
            Dim szTab As String

            ' Chr(31) is the ASCII unit separator. It is used instead of a tab so that field text
            ' containing tabs does not shift the positions.
            szTab = Chr(31)

            szLine = String.Empty
            szLine &= "H" & szTab               'Record type
            szLine &= m_lDocID & szTab          'DocID
            szLine &= m_lKVNo & szTab           'KVNo
            szLine &= m_iTillNo & szTab         'Till No
            szLine &= m_bShowQty & szTab         'Show Quantity
            szLine &= m_bShowCondQty & szTab      'Show conditions quantity
            szLine &= Me.ClerkName & szTab     'Clerk name
            szLine &= Me.ClerkID & szTab       'Clerk ID
            szLine &= m_bRefund & szTab       'Is Refund
            szLine &= m_lOrderNo & szTab      'Order no
            szLine &= m_bWantKpCats & szTab   'Want KP cats
            szLine &= m_bWantKVConsolidate & szTab
            szLine &= m_bShowPrice & szTab
            szLine &= m_lBillNo & szTab
            szLine &= m_szTrackName & szTab
            szLine &= m_lTransOffset & szTab
            szLine &= m_eTransType & szTab
            szLine &= m_bIsTraining & szTab
            szLine &= m_szTillDesc & szTab
            szLine &= m_szLocationDesc & szTab
            ' m_bShowPrice appears a second time here. Both copies fill a field position, so
            ' removing either one shifts every later field.
            szLine &= m_bShowPrice & szTab

            szLine &= m_bIsEngineer & szTab
            szLine &= m_iLocationNo & szTab
            ' The document date is split into separate day, month, year, hour, minute and second
            ' fields. No date format string is used, so the output does not depend on culture.
            szLine &= m_dtDocDate.Day & szTab
            szLine &= m_dtDocDate.Month & szTab
            szLine &= m_dtDocDate.Year & szTab
            szLine &= m_dtDocDate.Hour & szTab
            szLine &= m_dtDocDate.Minute & szTab
            szLine &= m_dtDocDate.Second & szTab

            szLine &= m_szPosLinkVer & szTab

            ' Chr(2) comes after the final separator and marks the end of the record.
            szLine &= Chr(2)

            Return szLine
        End Get
    End Property

    Public Property OrderStatusTime() As EposDatabase.cDateClass
        Get
            Return m_dtOrderStatusTime
        End Get
        Set(value As EposDatabase.cDateClass)
            m_dtOrderStatusTime = value
        End Set
    End Property
    ''' <summary>
    ''' Second record layout. The display flags are packed into one number with
    ''' ConvertFlagToDecimal, and the refund, priority and real-time flags go out as numbers through
    ''' BoolToNumber. Fields are read by position, so new data must go in place of a placeholder or
    ''' at the end, before Chr(2).
    ''' </summary>
    Public ReadOnly Property PosLinkKVLineV2() As String
        Get

            Dim szLine As String
            Dim szTab As String

            szTab = Chr(31)
            szLine = String.Empty
            szLine &= "H" & szTab               'Record type
            szLine &= m_lDocID & szTab          'DocID
            szLine &= m_lKVNo & szTab           'KVNo
            szLine &= m_iTillNo & szTab         'Till No
            ' The flag order given to ConvertFlagToDecimal sets each flag's place in the packed
            ' value; reordering the arguments changes the meaning of the number sent.
            szLine &= EposDatabase.cRecordset.ConvertFlagToDecimal(m_bShowQty, m_bShowCondQty, m_bShowPrice, m_bWantKpCats, m_bWantKVConsolidate, m_bShowTableDescription) & szTab
            szLine &= Me.ClerkID & szTab       'Clerk ID
            szLine &= EposDatabase.cUtilities.BoolToNumber(m_bRefund) & szTab
            szLine &= m_lOrderNo & szTab      'Order no
            szLine &= m_lBillNo & szTab
            szLine &= m_szTrackName & szTab
            szLine &= m_lTransOffset & szTab
            szLine &= m_eTransType & szTab
            szLine &= m_eSaleType & szTab
            szLine &= m_iLocationNo & szTab
            szLine &= m_dtDocDate.Day & szTab
            szLine &= m_dtDocDate.Month & szTab
            szLine &= m_dtDocDate.Year & szTab
            szLine &= m_dtDocDate.Hour & szTab
            szLine &= m_dtDocDate.Minute & szTab
            szLine &= m_dtDocDate.Second & szTab
            szLine &= m_szPosLinkVer & szTab
            ' The literal zeros here and below are fixed placeholder fields that keep the later
            ' fields at their positions.
            szLine &= 0 & szTab


            'All Trans types have leading bit set just to make sure that data in old versions cannot
            'clash with data in new versions of KVDOC list
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 1 & szTab


            ' Covers and seating area are taken from this document's state, while the zeros after
            ' them hold positions.
            szLine &= m_iCovers & szTab
            szLine &= SeatingArea & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= SeatingAreaDesc & szTab
            szLine &= ClerkName & szTab
            szLine &= EposDatabase.cUtilities.BoolToNumber(PriorityOrder) & szTab
            szLine &= EposDatabase.cUtilities.BoolToNumber(False) & szTab
            szLine &= WebOrderNo & szTab
            szLine &= WebOrderName & szTab
            szLine &= WebOrderPhone & szTab
            ' The web order time window is written as two six-part dates, with from before to, in
            ' the same day-to-second order as the document date.
            szLine &= WebOrderTimeFrom.Day & szTab
            szLine &= WebOrderTimeFrom.Month & szTab
            szLine &= WebOrderTimeFrom.Year & szTab
            szLine &= WebOrderTimeFrom.Hour & szTab
            szLine &= WebOrderTimeFrom.Minute & szTab
            szLine &= WebOrderTimeFrom.Second & szTab
            szLine &= WebOrderTimeTo.Day & szTab
            szLine &= WebOrderTimeTo.Month & szTab
            szLine &= WebOrderTimeTo.Year & szTab
            szLine &= WebOrderTimeTo.Hour & szTab
            szLine &= WebOrderTimeTo.Minute & szTab
            szLine &= WebOrderTimeTo.Second & szTab
            szLine &= WebOrderType & szTab
            ' The business date gives only day, month and year, with no time parts.
            szLine &= m_dtBusDate.Day & szTab
            szLine &= m_dtBusDate.Month & szTab
            szLine &= m_dtBusDate.Year & szTab
            szLine &= m_lTrackNumber & szTab
            szLine &= PagerNo & szTab
            szLine &= String.Empty & szTab
            szLine &= 0 & szTab
            szLine &= 0 & szTab
            szLine &= TableDescription & szTab
            szLine &= WebOrderDisplayNo & szTab
            szLine &= MobileNo & szTab
            szLine &= EposDatabase.cUtilities.BoolToNumber(RealTime) & szTab
            szLine &= m_eOrderStatus & szTab
            ' OrderStatusTime is a cDateClass and is read through its own Day-to-Second
            ' properties. It has to be set before this property is read.
            szLine &= OrderStatusTime.Day & szTab
            szLine &= OrderStatusTime.Month & szTab
            szLine &= OrderStatusTime.Year & szTab
            szLine &= OrderStatusTime.Hour & szTab
            szLine &= OrderStatusTime.Minute & szTab
            szLine &= OrderStatusTime.Second & szTab
            szLine &= PagerOrderGUID & szTab
            ' Unlike the flags above, IsWastage, DontMerge and HasAllergen are appended as Boolean
            ' text ("True"/"False"), not through BoolToNumber.
            szLine &= Me.IsWastage & szTab
            szLine &= Me.DeliveryLocation & szTab
            szLine &= DontMerge & szTab
            szLine &= HasAllergen & szTab
            szLine &= KVDocTicketType & szTab
            szLine &= WebOrderNamePrintFlags & szTab
            szLine &= Me.LoyaltyCustomerName & szTab
            szLine &= Me.TillDescription & szTab
            ' The record ends with the final field's separator followed by Chr(2), the same ending
            ' as the first layout.
            szLine &= Chr(2)
            Return szLine
        End Get
    End Property
End Class
