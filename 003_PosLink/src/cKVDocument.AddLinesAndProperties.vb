' Collects the lines of a kitchen document into lists and serialises the document header as one
' delimited record. AddCorrectionLine, AddKPGroupLine, AddTextLine and AddLine append simple lines
' to m_arrLines and number them by position. AddKV2Line and AddQSRLine share two dictionaries.
' m_arrKV2Courses makes sure one course-header line exists per print group, placed in
' m_arrKV2Lines ahead of that group's first item. m_arrKV2Keys rejects item line numbers that were
' already added. Footers and status objects go to their own lists, and the properties mostly wrap
' backing fields that the header record and AddLine read at call time.
Imports EposDatabase

Partial Public Class cKVDocument


    ''' <summary>
    ''' Builds a header record that starts with "H", ends each field with the separator and ends
    ''' with character 2 after the final separator. Fields carry no names, so a value is identified
    ''' only by its position. Inserting, removing or reordering a field shifts every later field for
    ''' whatever parses the record.
    ''' </summary>
    Public ReadOnly Property PosLinkQSRLine() As String
        Get
            ' Text values such as ClerkName, WebOrderName or TrackName are inserted as they are,
            ' so none may contain this character or character 2 without splitting or ending the
            ' record early.
            Dim szFieldTerminator As String = Char.ConvertFromUtf32(31) 'ASCII Unit Separator

            ' Each date is split into six numeric fields with no zero padding. For example, an
            ' unset WebOrderTimeFrom (Date's default) emits 1, 1, 1, 0, 0, 0. Booleans passed
            ' through BoolToNumber appear as numbers. m_bNewQSRCheck, IsWastage, DontMerge and
            ' HasAllergen are concatenated directly and so appear as True or False text. The
            ' literal "0" and "1" fields are constant whatever the document holds.
            Return "H" & szFieldTerminator _
            & Me.m_lDocID & szFieldTerminator _
            & Me.m_lKVNo & szFieldTerminator _
            & Me.m_iTillNo & szFieldTerminator _
            & EposDatabase.cRecordset.ConvertFlagToDecimal(Me.m_bShowQty, Me.m_bShowCondQty, Me.m_bShowPrice, Me.m_bWantKpCats, Me.m_bWantKVConsolidate) & szFieldTerminator _
            & Me.ClerkID & szFieldTerminator _
            & EposDatabase.cUtilities.BoolToNumber(Me.m_bRefund) & szFieldTerminator _
            & Me.m_lOrderNo & szFieldTerminator _
            & Me.m_lBillNo & szFieldTerminator _
            & Me.m_szTrackName & szFieldTerminator _
            & Me.m_lTransOffset & szFieldTerminator _
            & Me.m_eTransType & szFieldTerminator _
            & Me.m_eSaleType & szFieldTerminator _
            & Me.m_iLocationNo & szFieldTerminator _
            & Me.m_dtDocDate.Day & szFieldTerminator _
            & Me.m_dtDocDate.Month & szFieldTerminator _
            & Me.m_dtDocDate.Year & szFieldTerminator _
            & Me.m_dtDocDate.Hour & szFieldTerminator _
            & Me.m_dtDocDate.Minute & szFieldTerminator _
            & Me.m_dtDocDate.Second & szFieldTerminator _
            & Me.m_szPosLinkVer & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "1" & szFieldTerminator _
            & Me.m_iCovers & szFieldTerminator _
            & Me.SeatingArea & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & "0" & szFieldTerminator _
            & Me.SeatingAreaDesc & szFieldTerminator _
            & Me.ClerkName & szFieldTerminator _
            & EposDatabase.cUtilities.BoolToNumber(Me.PriorityOrder) & szFieldTerminator _
            & EposDatabase.cUtilities.BoolToNumber(False) & szFieldTerminator _
            & Me.WebOrderNo & szFieldTerminator _
            & Me.WebOrderName & szFieldTerminator _
            & Me.WebOrderPhone & szFieldTerminator _
            & Me.WebOrderTimeFrom.Day & szFieldTerminator _
            & Me.WebOrderTimeFrom.Month & szFieldTerminator _
            & Me.WebOrderTimeFrom.Year & szFieldTerminator _
            & Me.WebOrderTimeFrom.Hour & szFieldTerminator _
            & Me.WebOrderTimeFrom.Minute & szFieldTerminator _
            & Me.WebOrderTimeFrom.Second & szFieldTerminator _
            & Me.WebOrderTimeTo.Day & szFieldTerminator _
            & Me.WebOrderTimeTo.Month & szFieldTerminator _
            & Me.WebOrderTimeTo.Year & szFieldTerminator _
            & Me.WebOrderTimeTo.Hour & szFieldTerminator _
            & Me.WebOrderTimeTo.Minute & szFieldTerminator _
            & Me.WebOrderTimeTo.Second & szFieldTerminator _
            & Me.WebOrderType & szFieldTerminator _
            & Me.m_dtBusDate.Day & szFieldTerminator _
            & Me.m_dtBusDate.Month & szFieldTerminator _
            & Me.m_dtBusDate.Year & szFieldTerminator _
            & Me.m_lTrackNumber & szFieldTerminator _
            & Me.PagerNo & szFieldTerminator _
            & Me.m_lRCount & szFieldTerminator _
            & Me.m_lQSRCheckNo & szFieldTerminator _
            & Me.m_bNewQSRCheck & szFieldTerminator _
            & Me.m_iQsrCourseNo & szFieldTerminator _
            & Me.m_dSubTotal & szFieldTerminator _
            & Me.m_dTaxTotal & szFieldTerminator _
            & Me.m_dTotal & szFieldTerminator _
            & Me.QSRCourseName & szFieldTerminator _
            & Me.TableDescription & szFieldTerminator _
            & Me.WebOrderDisplayNo & szFieldTerminator _
            & Me.MobileNo & szFieldTerminator _
            & EposDatabase.cUtilities.BoolToNumber(Me.RealTime) & szFieldTerminator _
            & Me.m_eOrderStatus & szFieldTerminator _
            & Me.OrderStatusTime.Day & szFieldTerminator _
            & Me.OrderStatusTime.Month & szFieldTerminator _
            & Me.OrderStatusTime.Year & szFieldTerminator _
            & Me.OrderStatusTime.Hour & szFieldTerminator _
            & Me.OrderStatusTime.Minute & szFieldTerminator _
            & Me.OrderStatusTime.Second & szFieldTerminator _
            & Me.PagerOrderGUID & szFieldTerminator _
            & Me.IsWastage & szFieldTerminator _
            & Me.DeliveryLocation & szFieldTerminator _
            & Me.DontMerge & szFieldTerminator _
            & Me.HasAllergen & szFieldTerminator _
            & Me.KVDocTicketType & szFieldTerminator _
            & Me.WebOrderNamePrintFlags & szFieldTerminator _
            & Me.LoyaltyCustomerName & szFieldTerminator _
            & Me.TillDescription & szFieldTerminator _
            & Char.ConvertFromUtf32(2)

        End Get
    End Property

    ''' <summary>
    ''' Appends a marker line whose numeric fields are all zero. It sets no DocumentGUID or
    ''' TransItemGUID, unlike the group, text and item lines.
    ''' </summary>
    Public Sub AddCorrectionLine()
        Dim objLine As New cKVLine

        objLine.m_lPluNo = 0
        objLine.m_iQty = 0
        objLine.m_szDesc = "^^^^ CORRECTED ^^^^"
        objLine.m_iTillNo = 0
        objLine.m_szClerkName = String.Empty
        objLine.m_lClerkID = 0
        objLine.m_bRefund = False
        ' Line numbers are 1-based and come from the list size at call time. With three lines
        ' already present this line gets 4, which holds only while lines are appended and never
        ' removed.
        objLine.m_iLineNo = m_arrLines.Count + 1
        objLine.m_lTransactionNo = 0
        objLine.m_dValue = 0
        objLine.m_lBillNo = 0
        objLine.m_lTransOffset = 0
        objLine.m_eTrackType = 0
        objLine.m_bTraining = False
        objLine.m_bSoldAsCondiment = False
        objLine.m_bErrorCorrected = False
        objLine.m_szLocation = 0
        objLine.m_lPrintGroup = 0
        objLine.m_eLineType = cKVLine.eKVLineType.eErrorCorrectMarker

        m_arrLines.Add(objLine)

    End Sub

    ''' <summary>
    ''' Appends a print-group heading to m_arrLines, always double width, double height and bold,
    ''' with red chosen by the caller.
    ''' </summary>
    Public Sub AddKPGroupLine(ByVal szGroupDesc As String, ByVal lPrintGroup As Long, bRed As Boolean)
        Dim objLine As New cKVLine

        objLine.m_lPluNo = 0
        objLine.m_iQty = 0
        objLine.m_szDesc = szGroupDesc
        objLine.m_iTillNo = 0
        objLine.m_szClerkName = String.Empty
        objLine.m_lClerkID = 0
        objLine.m_bRefund = False
        objLine.m_iLineNo = m_arrLines.Count + 1
        objLine.m_lTransactionNo = 0
        objLine.m_dValue = 0
        objLine.m_lBillNo = 0
        objLine.m_lTransOffset = 0
        objLine.m_eTrackType = 0
        objLine.m_bTraining = False
        objLine.m_bSoldAsCondiment = False
        objLine.m_bErrorCorrected = False
        objLine.m_szLocation = 0
        ' This zero is overwritten further down by lPrintGroup, so only the later assignment takes
        ' effect.
        objLine.m_lPrintGroup = 0
        objLine.m_eLineType = cKVLine.eKVLineType.eGroupLine
        objLine.m_bDBLWidth = True
        objLine.m_bDBLHeight = True
        objLine.m_bBold = True
        objLine.m_bRed = bRed
        objLine.m_lPrintGroup = lPrintGroup
        ' Builds the key from the document GUID and the group number; for group 7 the key ends in
        ' "-7". Adding the same group twice in one document gives two lines with the same key.
        objLine.TransItemGUID = Me.DocumentGUID & "-" & lPrintGroup
        objLine.DocumentGUID = Me.DocumentGUID

        m_arrLines.Add(objLine)
    End Sub

    ''' <summary>
    ''' Appends a free-text line that is always double width and height, with bold and red set by
    ''' the caller. It gets the document GUID but no TransItemGUID.
    ''' </summary>
    Public Sub AddTextLine(ByVal szText As String, ByVal bBold As Boolean, bRed As Boolean)
        Dim objLine As New cKVLine

        objLine.m_lPluNo = 0
        objLine.m_iQty = 0
        objLine.m_szDesc = szText
        objLine.m_iTillNo = 0
        objLine.m_szClerkName = String.Empty
        objLine.m_lClerkID = 0
        objLine.m_bRefund = False
        objLine.m_iLineNo = m_arrLines.Count + 1
        objLine.m_lTransactionNo = 0
        objLine.m_dValue = 0
        objLine.m_lBillNo = 0
        objLine.m_lTransOffset = 0
        objLine.m_eTrackType = 0
        objLine.m_bTraining = False
        objLine.m_bSoldAsCondiment = False
        objLine.m_bErrorCorrected = False
        objLine.m_szLocation = 0
        objLine.m_lPrintGroup = 0
        objLine.m_eLineType = cKVLine.eKVLineType.eTextLine
        objLine.m_bDBLWidth = True
        objLine.m_bDBLHeight = True
        objLine.m_bBold = bBold
        objLine.m_bRed = bRed
        objLine.DocumentGUID = Me.DocumentGUID

        m_arrLines.Add(objLine)
    End Sub

    ''' <summary>
    ''' Appends an item line that mixes the per-item arguments with document values (OrderNo,
    ''' BillNo, TransOffset, TransType, IsTraining, LocationDesc, till description, KV number, show
    ''' flags). The document values are copied at call time, so they must be set before lines are
    ''' added. Changing them afterwards does not update lines already in the list.
    ''' </summary>
    Public Sub AddLine(ByVal iTillNo As Integer, _
                       ByVal szClerkName As String, _
                       ByVal lPluNo As Long, _
                       ByVal szPluDesc As String, _
                       ByVal iQty As Integer, _
                       ByVal dValue As Double, _
                       ByVal bSoldAsCondiment As Boolean, _
                       ByVal bErrorCorrected As Boolean, _
                       ByVal lPrintGroup As Long, _
                       ByVal bDBLWidth As Boolean, _
                       ByVal bDBLHeight As Boolean, _
                       ByVal bBold As Boolean, _
                       ByVal bRed As Boolean, _
                       ByVal bHasCondiments As Boolean, _
                       ByVal lModifierNo As Long, _
                       ByVal bAddToStats As Boolean, _
                       ByVal lPriceLevel As Long, _
                       ByVal szTimeSold As String, _
                       ByVal szDateSold As String, _
                       ByVal lClerkID As Long, _
                       ByVal bRefund As Boolean, _
                       ByVal szTransItemKey As String)
        Dim objLine As New cKVLine

        objLine.m_lPluNo = lPluNo
        objLine.m_iQty = iQty
        objLine.m_szDesc = szPluDesc
        objLine.m_iTillNo = iTillNo
        objLine.m_szClerkName = szClerkName
        objLine.m_lClerkID = lClerkID
        objLine.m_bRefund = bRefund
        objLine.m_iLineNo = m_arrLines.Count + 1
        ' The line's transaction number is the document's order number.
        objLine.m_lTransactionNo = Me.OrderNo
        objLine.m_dValue = dValue
        objLine.m_lBillNo = Me.BillNo
        objLine.m_lTransOffset = Me.TransOffset
        objLine.m_eTrackType = Me.TransType
        objLine.m_bTraining = Me.IsTraining
        objLine.m_bSoldAsCondiment = bSoldAsCondiment
        objLine.m_bErrorCorrected = bErrorCorrected
        objLine.m_szLocation = Me.LocationDesc
        objLine.m_lPrintGroup = lPrintGroup
        objLine.m_eLineType = cKVLine.eKVLineType.eItemLine
        objLine.m_bDBLWidth = bDBLWidth
        objLine.m_bDBLHeight = bDBLHeight
        objLine.m_bBold = bBold
        objLine.m_bRed = bRed
        objLine.m_bHasCondiments = bHasCondiments
        objLine.m_lModifierNo = lModifierNo
        objLine.m_szTillDesc = Me.m_szTillDesc
        objLine.m_bAddToStats = bAddToStats
        ' The line's flag takes the document's m_bShowQty value directly; the next similar
        ' assignment does the same with m_bShowCondQty.
        objLine.m_bDontShowQtyLessThan1 = m_bShowQty
        objLine.m_lPriceLevel = lPriceLevel
        objLine.m_bShowPrice = Me.m_bShowPrice
        objLine.m_lKvNumber = Me.m_lKVNo
        objLine.m_szTimeSold = szTimeSold
        objLine.m_szDateSold = szDateSold
        objLine.m_bDontShowCondQtyLessThan1 = Me.m_bShowCondQty
        objLine.TransItemGUID = szTransItemKey
        objLine.DocumentGUID = Me.DocumentGUID

        m_arrLines.Add(objLine)
    End Sub

    ''' <summary>
    ''' Works in two steps. First it finds or creates the course-header line for lPrintGroup. Then
    ''' it appends the item, unless lLineNo was already added by this method or by AddQSRLine, in
    ''' which case it returns Nothing. The header step runs before the duplicate check, so a
    ''' rejected item can still leave a new header behind. The RealTime and non-RealTime branches
    ''' differ only in how the header's line number is chosen.
    ''' </summary>
    Public Function AddKV2Line( _
                                        ByVal lLineNo As Long, _
                                        ByVal lPluNo As Long, _
                                        ByVal szDesc As String, _
                                        ByVal iQty As Integer, _
                                        ByVal dValue As Double, _
                                        ByVal bSoldAsCondiment As Boolean, _
                                        ByVal bErrorCorrected As Boolean, _
                                        ByVal lPrintGroup As Long, _
                                        ByVal eLineType As cKVLine2.eNumKV2LineType, _
                                        bDBLWidth As Boolean, _
                                        ByVal bDBLHeight As Boolean, _
                                        ByVal bBold As Boolean, _
                                        ByVal bRed As Boolean, _
                                        ByVal bHasCondiments As Boolean, _
                                        ByVal lModifierNo As Long, _
                                        ByVal bAddToStats As Boolean, _
                                        ByVal lPriceLevel As Long, _
                                        ByVal dWeight As Double, _
                                        ByVal dtDateTimeSold As Date, _
                                        ByVal dCookingTimeMins As Double, _
                                        ByVal lLinkedLineKey As Long, _
                                        ByVal iSeatNo As Integer, _
                                        ByVal arrSendToKP() As Boolean, _
                                        ByVal arrKVNos() As Integer, _
                                        ByVal dtOrderDate As DateTime, _
                                        ByVal szPluModGUID As String, _
                                        ByVal szLinkedPluModGUID As String, _
                                        ByVal bManualMessage As Boolean, _
                                        ByVal iPriorityPrinter As Integer, _
                                        ByVal bAdHocCondiment As Boolean, _
                                        ByVal arrIgnorePriority() As Boolean, _
                                        ByRef lPrintGroupKVLineNo As Long _
                                        ) As cKVLine2

        Dim objLine As cKVLine2 = Nothing

        ' Outside real-time mode a header's line number is random per call, so the same print
        ' group gets a different header number in each document.
        If Me.RealTime = False Then
            ' Only the first item of a print group creates a header. Later items reuse it, so each
            ' group has exactly one header in m_arrKV2Lines, positioned before that group's first
            ' item.
            If m_arrKV2Courses.ContainsKey(lPrintGroup) = False Then
                Dim objPrintGroup As New cPrintGroup
                Dim objPrintGroupRec As cPrintGroupRec = Nothing
                Dim szGroupDesc As String = String.Empty

                ' A print group of zero or less gets an empty description and no lookup, so the
                ' header keeps cKVLine2's default formatting. For a positive group with no cached
                ' record, group 5 is described as "Printer Group 5".
                If lPrintGroup > 0 Then
                    szGroupDesc = "Printer Group " & lPrintGroup
                    objPrintGroupRec = objPrintGroup.FindCache(lPrintGroup)
                    If objPrintGroupRec Is Nothing = False Then
                        szGroupDesc = objPrintGroupRec.Description
                    End If
                End If

                objLine = New cKVLine2(m_lDocID, dtOrderDate)

                objLine.m_lPluNo = lPrintGroup
                objLine.Description = szGroupDesc
                ' Takes the first eight bytes of a new GUID as the line number. The value can be
                ' negative, and it is not registered in m_arrKV2Keys.
                objLine.m_lLineNo = BitConverter.ToInt64(System.Guid.NewGuid.ToByteArray(), 0)
                objLine.m_lPrintGroup = lPrintGroup
                ' Arrays are assigned by reference, so the header and the items share the caller's
                ' array instances; changing an array later changes what every holder sees.
                objLine.m_arrApplyToKV = arrSendToKP
                objLine.m_arrIgnorePriority = arrIgnorePriority
                objLine.m_arrKVNos = arrKVNos
                objLine.m_eLineType = cKVLine2.eNumKV2LineType.eCourseItem
                ' A header links to itself, matching the way its items link to it further down.
                objLine.m_lKPCatLinkedLineNo = objLine.m_lLineNo

                If Not objPrintGroupRec Is Nothing Then
                    objLine.m_bDBLWidth = objPrintGroupRec.m_bPrintDblWidth
                    objLine.m_bDBLHeight = objPrintGroupRec.m_bPrintDblHeight
                    objLine.m_bBold = objPrintGroupRec.m_bPrintBold
                    objLine.m_bRed = objPrintGroupRec.m_bPrintRed
                End If

                m_arrKV2Lines.Add(objLine)
                m_arrKV2Courses.Add(lPrintGroup, objLine)
            Else
                ' A reused header keeps the arrays and formatting it was created with; this call's
                ' arrSendToKP, arrKVNos and arrIgnorePriority do not update it.
                objLine = m_arrKV2Courses(lPrintGroup)
            End If
        Else
            ' In real-time mode the header number comes from the caller through
            ' lPrintGroupKVLineNo, so a caller that keeps that value can give the same group the
            ' same header number across calls.
            If m_arrKV2Courses.ContainsKey(lPrintGroup) = False Then
                Dim objPrintGroup As New cPrintGroup
                Dim objPrintGroupRec As cPrintGroupRec = Nothing
                Dim szGroupDesc As String = String.Empty

                If lPrintGroup > 0 Then
                    szGroupDesc = "Printer Group " & lPrintGroup
                    objPrintGroupRec = objPrintGroup.FindCache(lPrintGroup)
                    If Not objPrintGroupRec Is Nothing Then
                        szGroupDesc = objPrintGroupRec.Description
                    End If
                End If

                objLine = New cKVLine2(m_lDocID, dtOrderDate)

                objLine.m_lPluNo = lPrintGroup
                objLine.Description = szGroupDesc

                ' Generates a number only when the caller passes less than 1. The mask clears the
                ' sign bit, so each draw is zero or positive, and the loop repeats until it gets
                ' at least 1. If the caller passes 42, the header gets 42 and nothing is
                ' generated. If it passes 0, a new positive number is chosen and written back
                ' through the ByRef parameter.
                Do While lPrintGroupKVLineNo < 1
                    lPrintGroupKVLineNo = BitConverter.ToInt64(System.Guid.NewGuid.ToByteArray(), 0) And Long.MaxValue
                Loop

                objLine.m_lLineNo = lPrintGroupKVLineNo

                objLine.m_lPrintGroup = lPrintGroup
                objLine.m_arrApplyToKV = arrSendToKP
                objLine.m_arrIgnorePriority = arrIgnorePriority
                objLine.m_arrKVNos = arrKVNos
                objLine.m_eLineType = cKVLine2.eNumKV2LineType.eCourseItem
                objLine.m_lKPCatLinkedLineNo = objLine.m_lLineNo

                If Not objPrintGroupRec Is Nothing Then
                    objLine.m_bDBLWidth = objPrintGroupRec.m_bPrintDblWidth
                    objLine.m_bDBLHeight = objPrintGroupRec.m_bPrintDblHeight
                    objLine.m_bBold = objPrintGroupRec.m_bPrintBold
                    objLine.m_bRed = objPrintGroupRec.m_bPrintRed
                End If

                m_arrKV2Lines.Add(objLine)
                m_arrKV2Courses.Add(lPrintGroup, objLine)
            Else
                objLine = m_arrKV2Courses(lPrintGroup)
            End If
        End If

        ' The result stays Nothing when the line number is a duplicate, so callers must check
        ' before using the returned line.
        AddKV2Line = Nothing

        ' m_arrKV2Keys works as a set keyed by caller line numbers, with Nothing as every value.
        ' Only item lines are registered here, never headers.
        If m_arrKV2Keys.ContainsKey(lLineNo) = False Then
            AddKV2Line = New cKVLine2(m_lDocID, dtOrderDate)
            AddKV2Line.m_lPluNo = lPluNo
            AddKV2Line.Description = szDesc
            AddKV2Line.m_iQty = iQty
            AddKV2Line.m_lLineNo = lLineNo
            AddKV2Line.m_dValue = dValue
            AddKV2Line.m_bSoldAsCondiment = bSoldAsCondiment
            AddKV2Line.m_bErrorCorrected = bErrorCorrected
            AddKV2Line.m_lPrintGroup = lPrintGroup
            AddKV2Line.m_eLineType = eLineType
            AddKV2Line.m_bDBLWidth = bDBLWidth
            AddKV2Line.m_bDBLHeight = bDBLHeight
            AddKV2Line.m_bBold = bBold
            AddKV2Line.m_bRed = bRed
            AddKV2Line.m_bHasCondiments = bHasCondiments
            AddKV2Line.m_lModifierNo = lModifierNo
            AddKV2Line.m_bAddToStats = bAddToStats
            AddKV2Line.m_lPriceLevel = lPriceLevel
            AddKV2Line.m_dWeight = dWeight
            AddKV2Line.m_iSeatNo = iSeatNo
            AddKV2Line.m_dtDateTimeSold = dtDateTimeSold
            AddKV2Line.m_dCookingTimeMins = dCookingTimeMins
            AddKV2Line.m_arrApplyToKV = arrSendToKP
            AddKV2Line.m_arrKVNos = arrKVNos
            AddKV2Line.m_arrIgnorePriority = arrIgnorePriority

            AddKV2Line.m_lLinkedLineNo = lLinkedLineKey
            If objLine Is Nothing = False Then
                ' Links the item to its print group's header by the header's line number, which is
                ' how items are tied to their course.
                AddKV2Line.m_lKPCatLinkedLineNo = objLine.m_lLineNo
            End If
            AddKV2Line.m_szLinkedPluModGUID = szLinkedPluModGUID
            AddKV2Line.m_szPluModGUID = szPluModGUID
            AddKV2Line.m_bManualMessage = bManualMessage
            AddKV2Line.m_iPriorityPrinter = iPriorityPrinter
            AddKV2Line.m_bAdHocCondiment = bAdHocCondiment

            m_arrKV2Lines.Add(AddKV2Line)
            m_arrKV2Keys.Add(lLineNo, Nothing)
        End If

        Return AddKV2Line

    End Function

    ''' <summary>
    ''' Creates a footer line with every item-specific field zeroed and appends it to
    ''' m_arrKV2Footers. Footers are kept apart from m_arrKV2Lines, are not counted by LineCount and
    ''' are not checked for duplicate line numbers.
    ''' </summary>
    Public Function AddKV2Footer( _
                                        ByVal lLineNo As Long, _
                                        ByVal szDesc As String, _
                                        ByVal bErrorCorrected As Boolean, _
                                        ByVal bDBLWidth As Boolean, _
                                        ByVal bDBLHeight As Boolean, _
                                        ByVal bBold As Boolean, _
                                        ByVal bRed As Boolean, _
                                        ByVal arrSendToKP() As Boolean, _
                                        ByVal arrKVNos() As Integer, _
                                        ByVal arrIgnorePriority() As Boolean, _
                                        ByVal eJustIfy As StringAlignment, _
                                        ByVal dtOrderDate As Date _
                                    ) As cKVLine2

        AddKV2Footer = New cKVLine2(m_lDocID, dtOrderDate)
        AddKV2Footer.m_lPluNo = 0
        AddKV2Footer.Description = szDesc
        AddKV2Footer.m_iQty = 0
        AddKV2Footer.m_lLineNo = lLineNo
        AddKV2Footer.m_dValue = 0
        AddKV2Footer.m_bSoldAsCondiment = False
        AddKV2Footer.m_bErrorCorrected = bErrorCorrected
        AddKV2Footer.m_lPrintGroup = 0
        AddKV2Footer.m_eLineType = cKVLine2.eNumKV2LineType.eFooter
        AddKV2Footer.m_bDBLWidth = bDBLWidth
        AddKV2Footer.m_bDBLHeight = bDBLHeight
        AddKV2Footer.m_bBold = bBold
        AddKV2Footer.m_bRed = bRed
        AddKV2Footer.m_bHasCondiments = False
        AddKV2Footer.m_lModifierNo = 0
        AddKV2Footer.m_bAddToStats = False
        AddKV2Footer.m_lPriceLevel = 0
        AddKV2Footer.m_dWeight = 0
        AddKV2Footer.m_iSeatNo = 0
        ' The sold time is the moment the footer is created, not a value from the caller.
        AddKV2Footer.m_dtDateTimeSold = Now
        AddKV2Footer.m_dCookingTimeMins = 0
        AddKV2Footer.m_arrApplyToKV = arrSendToKP
        AddKV2Footer.m_arrKVNos = arrKVNos
        AddKV2Footer.m_arrIgnorePriority = arrIgnorePriority
        m_arrKV2Footers.Add(AddKV2Footer)

    End Function

    ''' <summary>
    ''' Appends the status object with no duplicate or Nothing check; order of calls is the order
    ''' kept.
    ''' </summary>
    Public Sub AddQSRStatus(objStatus As cQSRStatus)
        m_arrQSRStatus.Add(objStatus)
    End Sub

    ''' <summary>
    ''' Same append-only behaviour as AddQSRStatus, into the separate KVM2 list.
    ''' </summary>
    Public Sub AddKVM2Status(objStatus As cKVM2Status)
        m_arrKVM2Status.Add(objStatus)
    End Sub

    ''' <summary>
    ''' Follows the same two steps as AddKV2Line outside real-time mode and shares its
    ''' m_arrKV2Courses and m_arrKV2Keys, so a line number or print group used by one method affects
    ''' the other. Headers created here get no KP arrays. Items get the QSR numbering, course,
    ''' check, price and correction fields but no display formatting flags. It returns Nothing for a
    ''' duplicate line number.
    ''' </summary>
    Public Function AddQSRLine(
                                    ByVal lLineNo As Long,
                                    ByVal lPluNo As Long,
                                    ByVal szDesc As String,
                                    ByVal iQty As Integer,
                                    ByVal dValue As Double,
                                    ByVal bSoldAsCondiment As Boolean,
                                    ByVal bErrorCorrected As Boolean,
                                    ByVal lPrintGroup As Long,
                                    ByVal eLineType As cKVLine2.eNumKV2LineType,
                                    ByVal lModifierNo As Long,
                                    ByVal lPriceLevel As Long,
                                    ByVal dWeight As Double,
                                    ByVal dtDateTimeSold As Date,
                                    ByVal dCookingTimeMins As Double,
                                    ByVal iSeatNo As Integer,
                                    ByVal dtOrderDate As DateTime,
                                    ByVal szPluModGUID As String,
                                    ByVal szLinkedPluModGUID As String,
                                    ByVal iQSRSendSequence As Integer,
                                    ByVal iSalesGroup As Integer,
                                    ByVal lMajorGroup As Long,
                                    iQSRItemNumber As Integer,
                                    iQSRParentItemNumber As Integer,
                                    iQSRCourseNo As Integer,
                                    iQSRCheckNo As Integer,
                                    iQSRItemType As Integer,
                                    dItemPrice As Double,
                                    eCorrectionType As EposDatabase.cTransItem.eCorrectionType
                        ) As cKVLine2

        Dim objLine As cKVLine2 = Nothing

        ' A header already created by AddKV2Line for this print group is reused here, keeping that
        ' call's arrays and formatting.
        If Not m_arrKV2Courses.ContainsKey(lPrintGroup) Then
            Dim objPrintGroup As New cPrintGroup
            Dim objPrintGroupRec As cPrintGroupRec = Nothing
            Dim szGroupDesc As String = String.Empty

            If lPrintGroup > 0 Then
                szGroupDesc = "Printer Group " & lPrintGroup
                objPrintGroupRec = objPrintGroup.FindCache(lPrintGroup)
                If Not objPrintGroupRec Is Nothing Then
                    szGroupDesc = objPrintGroupRec.Description
                End If
            End If

            objLine = New cKVLine2(m_lDocID, dtOrderDate)

            objLine.m_lPluNo = lPrintGroup
            objLine.Description = szGroupDesc
            objLine.m_lLineNo = BitConverter.ToInt64(System.Guid.NewGuid.ToByteArray(), 0)
            objLine.m_lPrintGroup = lPrintGroup
            objLine.m_eLineType = cKVLine2.eNumKV2LineType.eCourseItem
            objLine.m_lKPCatLinkedLineNo = objLine.m_lLineNo

            If Not objPrintGroupRec Is Nothing Then
                objLine.m_bDBLWidth = objPrintGroupRec.m_bPrintDblWidth
                objLine.m_bDBLHeight = objPrintGroupRec.m_bPrintDblHeight
                objLine.m_bBold = objPrintGroupRec.m_bPrintBold
                objLine.m_bRed = objPrintGroupRec.m_bPrintRed
            End If

            m_arrKV2Lines.Add(objLine)
            m_arrKV2Courses.Add(lPrintGroup, objLine)
        Else
            objLine = m_arrKV2Courses(lPrintGroup)
        End If

        AddQSRLine = Nothing

        If Not m_arrKV2Keys.ContainsKey(lLineNo) Then
            AddQSRLine = New cKVLine2(m_lDocID, dtOrderDate)
            AddQSRLine.m_lPluNo = lPluNo
            AddQSRLine.m_iSalesGroup = iSalesGroup
            AddQSRLine.m_lMajorGroup = lMajorGroup
            AddQSRLine.Description = szDesc
            AddQSRLine.m_iQty = iQty
            AddQSRLine.m_lLineNo = lLineNo
            AddQSRLine.m_dValue = dValue
            AddQSRLine.m_bSoldAsCondiment = bSoldAsCondiment
            AddQSRLine.m_bErrorCorrected = bErrorCorrected
            AddQSRLine.m_eCorrectionType = eCorrectionType
            AddQSRLine.m_iQSRItemNumber = iQSRItemNumber
            AddQSRLine.m_iQSRParentItemNumber = iQSRParentItemNumber
            AddQSRLine.m_lPrintGroup = lPrintGroup
            AddQSRLine.m_eLineType = eLineType
            AddQSRLine.m_lModifierNo = lModifierNo
            AddQSRLine.m_lPriceLevel = lPriceLevel
            AddQSRLine.m_dWeight = dWeight
            AddQSRLine.m_dItemPrice = dItemPrice
            AddQSRLine.m_iSeatNo = iSeatNo
            AddQSRLine.m_dtDateTimeSold = dtDateTimeSold
            AddQSRLine.m_dCookingTimeMins = dCookingTimeMins
            ' objLine is never Nothing here, because both branches above assign it.
            AddQSRLine.m_lKPCatLinkedLineNo = objLine.m_lLineNo
            AddQSRLine.m_szLinkedPluModGUID = szLinkedPluModGUID
            AddQSRLine.m_szPluModGUID = szPluModGUID
            AddQSRLine.m_iQSRSendSequence = iQSRSendSequence
            AddQSRLine.m_iQSRCourseNo = iQSRCourseNo
            AddQSRLine.m_iQSRCheckNo = iQSRCheckNo
            AddQSRLine.m_iQSRItemType = iQSRItemType

            m_arrKV2Lines.Add(AddQSRLine)
            m_arrKV2Keys.Add(lLineNo, Nothing)
        End If

        Return AddQSRLine

    End Function

    ''' <summary>
    ''' Counts everything in m_arrKV2Lines, including course headers. Two items in one print group
    ''' give 3. Lines in m_arrLines and footers are not counted.
    ''' </summary>
    Public ReadOnly Property LineCount() As Integer
        Get
            Return m_arrKV2Lines.Count
        End Get
    End Property

    Public Property MoveTable As Boolean
        Get
            Return m_bMoveTable
        End Get
        Set(value As Boolean)
            m_bMoveTable = value
        End Set
    End Property

    ''' <summary>
    ''' The same value goes into the header record and into each line that AddLine adds afterwards.
    ''' </summary>
    Public Property KVNo() As Long
        Get
            Return m_lKVNo
        End Get
        Set(ByVal Value As Long)
            m_lKVNo = Value
        End Set
    End Property

    ''' <summary>
    ''' AddLine copies this into each new line, so set it before adding lines.
    ''' </summary>
    Public Property BillNo() As Long
        Get
            Return m_lBillNo
        End Get
        Set(ByVal Value As Long)
            m_lBillNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string instead of Nothing. The header record reads the backing field
    ''' directly rather than this property.
    ''' </summary>
    Public Property TrackName() As String
        Get
            If m_szTrackName Is Nothing Then
                Return String.Empty
            Else
                Return m_szTrackName
            End If
        End Get
        Set(ByVal Value As String)
            m_szTrackName = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into each line by AddLine at the moment the line is added.
    ''' </summary>
    Public Property TransOffset() As Long
        Get
            Return m_lTransOffset
        End Get
        Set(ByVal Value As Long)
            m_lTransOffset = Value
        End Set
    End Property

    ''' <summary>
    ''' AddLine copies this into each new line's track type; the header record emits the backing
    ''' field.
    ''' </summary>
    Public Property TransType() As cTransaction.eTrackType
        Get
            Return m_eTransType
        End Get
        Set(ByVal Value As cTransaction.eTrackType)
            m_eTransType = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into each AddLine line as its training flag; existing lines keep the value they were
    ''' given.
    ''' </summary>
    Public Property IsTraining() As Boolean
        Get
            Return m_bIsTraining
        End Get
        Set(ByVal Value As Boolean)
            m_bIsTraining = Value
        End Set
    End Property

    Public Property IsEngineer() As Boolean
        Get
            Return m_bIsEngineer
        End Get
        Set(ByVal Value As Boolean)
            m_bIsEngineer = Value
        End Set
    End Property

    ''' <summary>
    ''' Emitted in the header record as True or False text rather than through BoolToNumber.
    ''' </summary>
    Public Property IsWastage() As Boolean
        Get
            Return m_bIsWastage
        End Get
        Set(ByVal Value As Boolean)
            m_bIsWastage = Value
        End Set
    End Property

    ''' <summary>
    ''' AddLine copies the backing field into each new line's till description.
    ''' </summary>
    Public Property TillDesc() As String
        Get
            Return m_szTillDesc
        End Get
        Set(value As String)
            m_szTillDesc = value
        End Set
    End Property

    ''' <summary>
    ''' AddKPGroupLine, AddTextLine and AddLine copy this at call time, and the group line also
    ''' builds its key from it, so it must be set before those calls.
    ''' </summary>
    Public Property DocumentGUID() As String
        Get
            Return m_szDocumentGUID
        End Get
        Set(ByVal Value As String)
            m_szDocumentGUID = Value
        End Set
    End Property

    Public Property LocationNo() As Integer
        Get
            Return m_iLocationNo
        End Get
        Set(ByVal Value As Integer)
            m_iLocationNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Emitted in the header record after the constant fields.
    ''' </summary>
    Public Property Covers() As Integer
        Get
            Return m_iCovers
        End Get
        Set(ByVal Value As Integer)
            m_iCovers = Value
        End Set
    End Property

    Public Property SaleType() As eSalesType
        Get
            Return m_eSaleType
        End Get
        Set(ByVal Value As eSalesType)
            m_eSaleType = Value
        End Set
    End Property

    Public Property WebOrderType() As eNumWebOrderType
        Get
            Return m_eWebOrderType
        End Get
        Set(ByVal Value As eNumWebOrderType)
            m_eWebOrderType = Value
        End Set
    End Property

    ''' <summary>
    ''' Emitted as a number in the header record, with SeatingAreaDesc emitted later in the same
    ''' record.
    ''' </summary>
    Public Property SeatingArea() As Integer
        Get
            Return m_iSeatingArea
        End Get
        Set(ByVal Value As Integer)
            m_iSeatingArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string instead of Nothing.
    ''' </summary>
    Public Property WebOrderName() As String
        Get
            If m_szWebOrderName Is Nothing Then
                Return String.Empty
            Else
                Return m_szWebOrderName
            End If
        End Get
        Set(value As String)
            m_szWebOrderName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string instead of Nothing.
    ''' </summary>
    Public Property WebOrderDisplayNo() As String
        Get
            If m_szWebOrderDisplayNo Is Nothing Then
                Return String.Empty
            Else
                Return m_szWebOrderDisplayNo
            End If
        End Get
        Set(value As String)
            m_szWebOrderDisplayNo = value
        End Set
    End Property

    Public Property WebOrderNo() As Long
        Get
            Return m_lWebOrderNo
        End Get
        Set(value As Long)
            m_lWebOrderNo = value
        End Set
    End Property

    Public Property TrackNumber() As Long
        Get
            Return m_lTrackNumber
        End Get
        Set(value As Long)
            m_lTrackNumber = value
        End Set
    End Property

    Public Property PagerNo() As Long
        Get
            Return m_lPagerNo
        End Get
        Set(value As Long)
            m_lPagerNo = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string instead of Nothing.
    ''' </summary>
    Public Property PagerOrderGUID() As String
        Get
            If m_szPagerOrderGUID Is Nothing Then
                Return String.Empty
            Else
                Return m_szPagerOrderGUID
            End If
        End Get
        Set(value As String)
            m_szPagerOrderGUID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string instead of Nothing.
    ''' </summary>
    Public Property MobileNo() As String
        Get
            If m_szMobileNo Is Nothing Then
                Return String.Empty
            Else
                Return m_szMobileNo
            End If
        End Get
        Set(value As String)
            m_szMobileNo = value
        End Set
    End Property

    ''' <summary>
    ''' Emitted in the header record between PagerNo and the QSR check number.
    ''' </summary>
    Public Property RCount() As Long
        Get
            Return m_lRCount
        End Get
        Set(ByVal Value As Long)
            m_lRCount = Value
        End Set
    End Property

    Public Property QSRCheckNo() As Long
        Get
            Return m_lQSRCheckNo
        End Get
        Set(ByVal Value As Long)
            m_lQSRCheckNo = Value
        End Set
    End Property

    Public Property QsrCourseNo() As Integer
        Get
            Return m_iQsrCourseNo
        End Get
        Set(ByVal Value As Integer)
            m_iQsrCourseNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Emitted in the header record as True or False text rather than as a number.
    ''' </summary>
    Public Property NewQSRCheck() As Boolean
        Get
            Return m_bNewQSRCheck
        End Get
        Set(ByVal Value As Boolean)
            m_bNewQSRCheck = Value
        End Set
    End Property

    ''' <summary>
    ''' The header record splits this into day, month, year, hour, minute and second; an unset value
    ''' emits 1, 1, 1, 0, 0, 0.
    ''' </summary>
    Public Property WebOrderTimeFrom() As Date
        Get
            Return m_dtWebOrderTimeFrom
        End Get
        Set(ByVal value As Date)
            m_dtWebOrderTimeFrom = value
        End Set
    End Property

    ''' <summary>
    ''' Split into six fields the same way as WebOrderTimeFrom, immediately after it in the header
    ''' record.
    ''' </summary>
    Public Property WebOrderTimeTo() As Date
        Get
            Return m_dtWebOrderTimeTo
        End Get
        Set(ByVal value As Date)
            m_dtWebOrderTimeTo = value
        End Set
    End Property

End Class
