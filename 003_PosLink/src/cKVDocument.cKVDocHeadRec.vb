' Holds a document header record together with its lists of detail lines, sorted cooking items,
' all-item lines and allergen lines, and moves the header to and from a text packet. DecodePacket
' splits an incoming packet on the 0x1F character and acts on its first field: "H" fills header
' fields by position, "D" builds a detail line and merges it through AddLine, and "A" builds an
' allergen line. TcpSendString writes the header fields back in the same positional order, so the
' two methods must change together. Consolidate rewrites m_arrLines by hanging linked lines under
' their main line and merging repeated main lines, while RemoveLine and ClearLines take lines back
' out.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports EposDatabase.DataAccess
Imports PosLink.IO
Imports System.Threading
Imports System.xml
Imports System.data.OleDb
Imports SoapApis.SoapApis
Imports System.Data.SqlClient


Partial Public Class cKVDocument

#Region "Class - cKVDocHeadRec"

    Partial Public Class cKVDocHeadRec
        Implements Collections.IComparer


        ''' <summary>
        ''' Works in three passes over m_arrLines. First it attaches each line that has a
        ''' LinkedLineKey to every main line (empty LinkedLineKey) whose LineKey equals it, and
        ''' drops the attached lines from the list. Next it merges main lines that share a
        ''' ConsolidateKey. Last it rebuilds the list as each kept line followed by its
        ''' GetCondiments. Example: A (qty 2), C linked to A, D (qty 1, same ConsolidateKey as A)
        ''' ends as A (qty 3) followed by A's condiments. Condiments held by a line that was merged
        ''' away are not re-added.
        ''' </summary>
        Public Sub Consolidate()


            ' lkeys gathers every linked line. arrLkeysMaster gathers only the linked lines that
            ' found a main line, so a linked line whose key matches no LineKey stays in m_arrLines
            ' and is consolidated like an ordinary line.
            Dim lkeys As System.Collections.ArrayList = New System.Collections.ArrayList
            Dim arrLkeysMaster As System.Collections.ArrayList = New System.Collections.ArrayList
            For Each oLine As cKVDocDetRec In m_arrLines

                If oLine.LinkedLineKey.Length > 0 Then
                    lkeys.Add(oLine)
                End If

            Next

            ' Nested search: each main line scans all linked lines, so the cost grows with main
            ' lines times linked lines.
            If lkeys.Count > 0 Then
                For Each oMainLine As cKVDocDetRec In m_arrLines
                    If oMainLine.LinkedLineKey.Length = 0 Then
                        'get the linked items
                        For Each oLinkLine As cKVDocDetRec In lkeys
                            If oLinkLine.LinkedLineKey = oMainLine.LineKey Then
                                'ok add the item to the collection
                                oMainLine.AddCondimentItem(oLinkLine)

                                'this is so that we can remove them later
                                arrLkeysMaster.Add(oLinkLine)

                            End If
                        Next
                    End If
                Next
            End If


            ' Removal happens after the loops because removing from m_arrLines while a For Each
            ' runs over it would make the enumerator throw InvalidOperationException.
            If arrLkeysMaster.Count > 0 Then

                ' ArrayList.Remove takes out only the first matching occurrence. A linked line
                ' that matched two main lines is listed twice here, and its second Remove finds
                ' nothing more to take out.
                For Each lkLine As cKVDocDetRec In arrLkeysMaster
                    m_arrLines.Remove(lkLine)
                Next

            End If

            'Now consolidate items bought more than once
            Dim arrConsolidated_MAIN As System.Collections.ArrayList = New System.Collections.ArrayList
            ' The first line seen with a given ConsolidateKey becomes the survivor. Later lines
            ' with the same key add their m_dQty to it and are then dropped, so the survivor
            ' object itself is changed: quantities 2 and 1 give one line of 3.
            For Each oItem As cKVDocDetRec In m_arrLines

                Dim oExistingMatch As cKVDocDetRec = Nothing
                For Each oMatchingItem As cKVDocDetRec In arrConsolidated_MAIN
                    If oMatchingItem.ConsolidateKey = oItem.ConsolidateKey Then
                        oExistingMatch = oMatchingItem
                        Exit For
                    End If
                Next

                ' Reads as "a match was found"; only then is the quantity folded in instead of
                ' adding a new entry.
                If oExistingMatch Is Nothing = False Then
                    oExistingMatch.m_dQty += oItem.m_dQty
                Else
                    arrConsolidated_MAIN.Add(oItem)
                End If

            Next


            ' The list is rebuilt in first-seen order of the surviving lines, with each line's
            ' condiments placed directly after it.
            m_arrLines.Clear()
            'now re-add the main lines and their condiments
            For Each oMainLine As cKVDocDetRec In arrConsolidated_MAIN
                m_arrLines.Add(oMainLine)
                'Now the condiments
                For Each oCondLine As cKVDocDetRec In oMainLine.GetCondiments
                    m_arrLines.Add(oCondLine)
                Next
            Next

        End Sub
        ''' <summary>
        ''' Empties all four line lists and leaves every header field as it was.
        ''' </summary>
        Public Sub ClearLines()
            m_arrLines.Clear()
            m_arrAllItemLines.Clear()
            m_arrSortedCookingItems.Clear()
            m_arrAllergens.Clear()
        End Sub
        ''' <summary>
        ''' Builds the header packet: "H", then each header field followed by a 0x1F separator, then
        ''' 0x02. The position of each field must match the Case index that DecodePacket uses. Each
        ''' date is sent as six fields: day, month, year, hour, minute, second. Values are turned
        ''' into text by VB concatenation, which follows the current culture, as CDbl and CLng do on
        ''' the decoding side. A text field that contains 0x1F would shift every later index.
        ''' </summary>
        Public Function TcpSendString() As String

            ' Despite its name, sPrefix is written after every field, including the last one.
            Dim sPrefix As String = Chr(&H1F)
            Dim sString As String = String.Empty
            ' Index 0 is the packet ident that DecodePacket switches on.
            sString &= "H" & sPrefix
            ' Index 1. From here on each line adds one index; m_lKVDocID is read back with CLng.
            sString &= m_lKVDocID & sPrefix
            sString &= m_iApplyToKV & sPrefix
            sString &= m_lFromEcr & sPrefix
            sString &= m_lFlags1 & sPrefix
            sString &= m_lFromClerk & sPrefix
            sString &= EposDatabase.cUtilities.BoolToNumber(m_bRefund) & sPrefix
            sString &= m_lOrderNo & sPrefix
            sString &= m_lBillNo & sPrefix
            sString &= m_szTrackName & sPrefix
            sString &= m_lTransOffset & sPrefix
            ' Enums are sent as their integer values, and the decoding side turns the numeric text
            ' back into the enum with CType.
            sString &= CInt(m_eTransType) & sPrefix
            sString &= CInt(m_eSaleType) & sPrefix
            sString &= m_lLocationNo & sPrefix
            ' Indexes 14 to 19 carry the ticket arrival time, one field for each date part.
            sString &= m_objTicketArivalTime.Day & sPrefix
            sString &= m_objTicketArivalTime.Month & sPrefix
            sString &= m_objTicketArivalTime.Year & sPrefix
            sString &= m_objTicketArivalTime.Hour & sPrefix
            sString &= m_objTicketArivalTime.Minute & sPrefix
            sString &= m_objTicketArivalTime.Second & sPrefix
            sString &= m_szPosLinkVersion & sPrefix
            sString &= m_objCompleteDate.Day & sPrefix
            sString &= m_objCompleteDate.Month & sPrefix
            sString &= m_objCompleteDate.Year & sPrefix
            sString &= m_objCompleteDate.Hour & sPrefix
            sString &= m_objCompleteDate.Minute & sPrefix
            sString &= m_objCompleteDate.Second & sPrefix
            sString &= CInt(m_ePacketSource) & sPrefix
            sString &= m_iCovers & sPrefix
            sString &= m_iSeatingArea & sPrefix
            ' Index 30 is a Double, so its decimal separator depends on the culture of the machine
            ' building the packet.
            sString &= m_dTotalOrderCookMins & sPrefix
            sString &= m_objCookingStartDate.Day & sPrefix
            sString &= m_objCookingStartDate.Month & sPrefix
            sString &= m_objCookingStartDate.Year & sPrefix
            sString &= m_objCookingStartDate.Hour & sPrefix
            sString &= m_objCookingStartDate.Minute & sPrefix
            sString &= m_objCookingStartDate.Second & sPrefix
            sString &= SeatingAreaDescription & sPrefix
            sString &= ClerkDescription & sPrefix
            ' Booleans sent through BoolToNumber go as numbers, and DecodePacket reads indexes 39
            ' and 40 back with StringToBool.
            sString &= EposDatabase.cUtilities.BoolToNumber(PriorityOrder) & sPrefix
            sString &= EposDatabase.cUtilities.BoolToNumber(StatusChanged) & sPrefix
            sString &= m_lWebOrderNo & sPrefix
            sString &= WebOrderName & sPrefix
            sString &= WebOrderPhone & sPrefix
            ' Indexes 44 to 55 are the web order time-from and time-to, six fields each.
            sString &= m_objWebOrderTimeFrom.Day & sPrefix
            sString &= m_objWebOrderTimeFrom.Month & sPrefix
            sString &= m_objWebOrderTimeFrom.Year & sPrefix
            sString &= m_objWebOrderTimeFrom.Hour & sPrefix
            sString &= m_objWebOrderTimeFrom.Minute & sPrefix
            sString &= m_objWebOrderTimeFrom.Second & sPrefix
            sString &= m_objWebOrderTimeTo.Day & sPrefix
            sString &= m_objWebOrderTimeTo.Month & sPrefix
            sString &= m_objWebOrderTimeTo.Year & sPrefix
            sString &= m_objWebOrderTimeTo.Hour & sPrefix
            sString &= m_objWebOrderTimeTo.Minute & sPrefix
            sString &= m_objWebOrderTimeTo.Second & sPrefix
            sString &= m_eWebOrderType & sPrefix
            ' Indexes 57 to 59 carry only the day, month and year of the business date.
            sString &= m_objBusDate.Day & sPrefix
            sString &= m_objBusDate.Month & sPrefix
            sString &= m_objBusDate.Year & sPrefix
            ' Indexes 60 to 64 (ticket colours) and 67 to 69 are sent as empty fields.
            sString &= sPrefix & sPrefix & sPrefix & sPrefix & sPrefix
            ' With the five empty colour fields in place, the track number lands at index 65, and
            ' DecodePacket reads it with StringToLong.
            sString &= m_lTrackNumber & sPrefix
            ' Index 66 is the PagerNo property, and on decoding it is stored into m_lPagerNo.
            sString &= PagerNo & sPrefix
            sString &= sPrefix & sPrefix & sPrefix
            ' Index 70, which follows the three empty fields at 67 to 69.
            sString &= TableDescription & sPrefix
            sString &= WebOrderDisplayNo & sPrefix
            sString &= MobileNo & sPrefix
            sString &= EposDatabase.cUtilities.BoolToNumber(m_bRealTime) & sPrefix
            ' Index 74 is the order status as an integer. The status time follows at 75 to 80.
            sString &= CInt(m_eOrderStatus) & sPrefix
            sString &= m_objOrderStatusTime.Day & sPrefix
            sString &= m_objOrderStatusTime.Month & sPrefix
            sString &= m_objOrderStatusTime.Year & sPrefix
            sString &= m_objOrderStatusTime.Hour & sPrefix
            sString &= m_objOrderStatusTime.Minute & sPrefix
            sString &= m_objOrderStatusTime.Second & sPrefix
            sString &= m_szPagerOrderGUID & sPrefix
            ' Index 82 goes through BoolToNumber. DontMerge and HasAllergen at 84 and 85 are
            ' concatenated directly, so they go as Boolean text instead.
            sString &= EposDatabase.cUtilities.BoolToNumber(m_bIsWastage) & sPrefix
            sString &= DeliveryLocation & sPrefix
            sString &= DontMerge & sPrefix
            sString &= HasAllergen & sPrefix
            ' Indexes 86 to 89 end the field list; DecodePacket reads no index beyond 89.
            sString &= KVDocTicketType & sPrefix
            sString &= WebOrderNamePrintFlags & sPrefix
            sString &= LoyaltyCustomerName & sPrefix
            sString &= TillDescription & sPrefix
            ' Because a separator precedes it, 0x02 becomes its own last element when DecodePacket
            ' splits the packet, and that element is skipped.
            sString &= Chr(&H2)

            Return sString

        End Function

        ''' <summary>
        ''' True only when at least one line in m_arrLines reports IsItemLine. A Nothing or empty
        ''' list, or a list with no item lines, gives False.
        ''' </summary>
        Public ReadOnly Property HasDetails() As Boolean
            Get
                If Not m_arrLines Is Nothing Then
                    If m_arrLines.Count > 0 Then
                        For Each oDoclin As cKVDocDetRec In m_arrLines
                            If oDoclin.IsItemLine = True Then
                                Return True
                            End If
                        Next
                    End If
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns a sum, not a maximum. It adds TotalCookingTimeWithCondiments for item lines in
        ''' m_arrSortedCookingItems that have no LinkedLineKey, so linked lines add nothing on their
        ''' own. Example: main items of 5 and 7.5 give 12.5.
        ''' </summary>
        Public ReadOnly Property MaxCookingTimeThisKV() As Double
            Get
                Dim dTime As Double = 0
                For Each oLine As cKVDocDetRec In m_arrSortedCookingItems
                    If oLine.m_eLineType = cKVDocDetRec.eLineType.eItem Then
                        If oLine.LinkedLineKey.Length = 0 Then
                            dTime += CDbl(oLine.TotalCookingTimeWithCondiments)
                        End If
                    End If
                Next
                Return dTime
            End Get


        End Property

        ''' <summary>
        ''' Returns the first course line in m_arrLines whose m_lKPCat equals lKPCat, or Nothing
        ''' when there is none.
        ''' </summary>
        Public Function FindCourseLine(ByVal lKPCat As Long) As cKVDocDetRec
            For Each oLine As cKVDocDetRec In m_arrLines
                If oLine.m_eLineType = cKVDocDetRec.eLineType.eCourseItem Then
                    If oLine.m_lKPCat = lKPCat Then
                        Return oLine
                    End If
                End If
            Next
            Return Nothing
        End Function

        'This only works if the item exists already, as it is only for 
        'amending old items or deleting/voiding
        Private Function RemoveArrayItem(ByRef arrItems As System.Collections.ArrayList, _
         ByVal objDocLine As cKVDocDetRec) As Integer
            ' Returns the index that was removed, or -1 when the list is Nothing, empty, or holds
            ' no line with the same m_lLineNum.
            Dim iIndex As Integer = -1
            If arrItems Is Nothing = False Then
                If arrItems.Count > 0 Then
                    'already added, so update existing
                    For n As Integer = 0 To arrItems.Count - 1
                        Dim oExistingLine As cKVDocDetRec = _
                         CType(arrItems.Item(n), cKVDocDetRec)
                        ' Lines are matched by m_lLineNum, not by object identity, and only the
                        ' first match is removed.
                        If oExistingLine.m_lLineNum = objDocLine.m_lLineNum Then
                            ' Thread.Sleep(0) only gives up the rest of the time slice and does
                            ' not affect which index is found.
                            Thread.Sleep(0)
                            iIndex = n
                            Exit For
                        End If
                    Next
                    If iIndex <> -1 Then
                        arrItems.RemoveAt(iIndex)
                    End If
                End If
            End If
            Return iIndex
        End Function

        ''' <summary>
        ''' Removes the line by line number from m_arrLines and m_arrSortedCookingItems.
        ''' m_arrAllItemLines and the allergen list are left unchanged, and the returned indexes are
        ''' not used.
        ''' </summary>
        Public Sub RemoveLine(ByVal objDocLine As cKVDocDetRec)
            Dim iInd As Integer
            iInd = RemoveArrayItem(m_arrLines, objDocLine)
            iInd = RemoveArrayItem(m_arrSortedCookingItems, objDocLine)
        End Sub

        ''' <summary>
        ''' Appends with no duplicate check and no Nothing check, unlike AddLine.
        ''' </summary>
        Public Sub AddAllItemsArray(ByVal objDocLine As cKVDocDetRec)
            m_arrAllItemLines.Add(objDocLine)
        End Sub

        ''' <summary>
        ''' Ignores Nothing. It does not check for duplicates, so the same allergen line decoded
        ''' twice is stored twice.
        ''' </summary>
        Public Sub AddAllergenLine(ByVal objDocLine As cKVDocAllergenRec)

            If Not objDocLine Is Nothing Then
                m_arrAllergens.Add(objDocLine)
            End If


        End Sub
        ''' <summary>
        ''' Merges a line by m_lLineNum. A match is replaced in place and keeps its position,
        ''' otherwise the line is appended. Example: with line numbers 1, 2, 3, a new line numbered
        ''' 2 replaces slot 1. Nothing is ignored.
        ''' </summary>
        Public Sub AddLine(ByVal objDocLine As cKVDocDetRec)

            If Not objDocLine Is Nothing Then
                Dim iIndex As Integer = -1
                'Overwrite an existing line if the serial no. matches

                For n As Integer = 0 To m_arrLines.Count - 1
                    Dim oExistingLine As cKVDocDetRec = _
                        CType(m_arrLines.Item(n), cKVDocDetRec)
                    If oExistingLine.m_lLineNum = objDocLine.m_lLineNum Then
                        Thread.Sleep(0)
                        iIndex = n
                        Exit For
                    End If
                Next

                If iIndex <> -1 Then
                    m_arrLines.Item(iIndex) = objDocLine
                Else
                    'not found, just add to list
                    m_arrLines.Add(objDocLine)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Nothing or an empty string does nothing. Otherwise the first field chooses the record
        ''' type, and "A" and "D" records pass the whole string to their own DecodePacket.
        ''' </summary>
        Public Sub DecodePacket(ByVal szData As String)


            If Not szData Is Nothing Then
                If szData.Length > 0 Then

                    ' Split always returns at least one element, so arrIn(0) exists whenever the
                    ' string is non-empty.
                    Dim arrIn() As String = szData.Split(Chr(&H1F))
                    If arrIn Is Nothing = False AndAlso arrIn.Length > 0 Then

                        ' ToUpper lets a lowercase ident match. Idents other than A, H and D are
                        ' ignored.
                        Select Case arrIn(0).ToUpper

                            Case "A"
                                ' The allergen line takes whatever m_lKVDocID holds at this
                                ' moment, so it carries the header's id only if an H packet was
                                ' decoded first.
                                Dim objAllergenLine As cKVDocAllergenRec = New cKVDocAllergenRec(m_lKVDocID)
                                objAllergenLine.DecodePacket(szData)
                                Me.AddAllergenLine(objAllergenLine)

                            Case "H"

                                ' Fields are read by position, so this list must follow the field
                                ' order in TcpSendString.
                                For iLoopVar As Integer = 0 To arrIn.Length - 1

                                    ' The Try is inside the loop, so a field that fails to convert
                                    ' is skipped and keeps its old value while later fields still
                                    ' decode. For example, CLng("") at index 7 throws and leaves
                                    ' m_lOrderNo unchanged.
                                    Try
                                        ' Skips the trailing 0x02 element that TcpSendString's
                                        ' terminator produces.
                                        If arrIn(iLoopVar) <> Chr(&H2) Then

                                            Select Case iLoopVar
                                                Case 0 'ident

                                                Case 1
                                                    m_lKVDocID = CLng(arrIn(iLoopVar))
                                                Case 2
                                                    m_iApplyToKV = CInt(arrIn(iLoopVar))
                                                Case 3
                                                    m_lFromEcr = CLng(arrIn(iLoopVar))
                                                Case 4
                                                    m_lFlags1 = CLng(arrIn(iLoopVar))
                                                Case 5
                                                    m_lFromClerk = CLng(arrIn(iLoopVar))
                                                Case 6
                                                    m_bRefund = EposDatabase.cUtilities.TrueFalse(arrIn(iLoopVar))
                                                Case 7
                                                    m_lOrderNo = CLng(arrIn(iLoopVar))
                                                Case 8
                                                    m_lBillNo = CLng(arrIn(iLoopVar))
                                                Case 9
                                                    m_szTrackName = arrIn(iLoopVar)
                                                Case 10
                                                    m_lTransOffset = CLng(arrIn(iLoopVar))
                                                Case 11
                                                    ' CType turns the numeric text into the enum value.
                                                    m_eTransType = CType(arrIn(iLoopVar), cKVDocument.cKVDocHeadRec.eTrackType)
                                                Case 12
                                                    m_eSaleType = CType(arrIn(iLoopVar), cKVDocument.cKVDocHeadRec.eSalesType)
                                                Case 13
                                                    m_lLocationNo = CLng(arrIn(iLoopVar))
                                                Case 14
                                                    ' Each date part is assigned on its own, in the
                                                    ' order day, month, year, hour, minute, second,
                                                    ' following the packet order.
                                                    m_objTicketArivalTime.Day = CInt(arrIn(iLoopVar))
                                                Case 15
                                                    m_objTicketArivalTime.Month = CInt(arrIn(iLoopVar))
                                                Case 16
                                                    m_objTicketArivalTime.Year = CInt(arrIn(iLoopVar))
                                                Case 17
                                                    m_objTicketArivalTime.Hour = CInt(arrIn(iLoopVar))
                                                Case 18
                                                    m_objTicketArivalTime.Minute = CInt(arrIn(iLoopVar))
                                                Case 19
                                                    m_objTicketArivalTime.Second = CInt(arrIn(iLoopVar))
                                                Case 20
                                                    m_szPosLinkVersion = CStr(arrIn(iLoopVar))
                                                Case 21
                                                    m_objCompleteDate.Day = CInt(arrIn(iLoopVar))
                                                Case 22
                                                    m_objCompleteDate.Month = CInt(arrIn(iLoopVar))
                                                Case 23
                                                    m_objCompleteDate.Year = CInt(arrIn(iLoopVar))
                                                Case 24
                                                    m_objCompleteDate.Hour = CInt(arrIn(iLoopVar))
                                                Case 25
                                                    m_objCompleteDate.Minute = CInt(arrIn(iLoopVar))
                                                Case 26
                                                    m_objCompleteDate.Second = CInt(arrIn(iLoopVar))
                                                Case 27
                                                    m_ePacketSource = CType(arrIn(iLoopVar), cKVDocument.cKVDocHeadRec.ePacketSource)
                                                Case 28
                                                    m_iCovers = CInt(arrIn(iLoopVar))
                                                Case 29
                                                    m_iSeatingArea = CInt(arrIn(iLoopVar))
                                                Case 30
                                                    ' CDbl parses with the current culture, so the
                                                    ' decimal separator must match the one used when the
                                                    ' packet was built.
                                                    m_dTotalOrderCookMins = CDbl(arrIn(iLoopVar))
                                                Case 31
                                                    m_objCookingStartDate.Day = CInt(arrIn(iLoopVar))
                                                Case 32
                                                    m_objCookingStartDate.Month = CInt(arrIn(iLoopVar))
                                                Case 33
                                                    m_objCookingStartDate.Year = CInt(arrIn(iLoopVar))
                                                Case 34
                                                    m_objCookingStartDate.Hour = CInt(arrIn(iLoopVar))
                                                Case 35
                                                    m_objCookingStartDate.Minute = CInt(arrIn(iLoopVar))
                                                Case 36
                                                    m_objCookingStartDate.Second = CInt(arrIn(iLoopVar))
                                                Case 37
                                                    SeatingAreaDescription = arrIn(iLoopVar)
                                                Case 38
                                                    ClerkDescription = arrIn(iLoopVar)
                                                Case 39
                                                    PriorityOrder = EposDatabase.cUtilities.StringToBool(arrIn(iLoopVar))
                                                Case 40
                                                    StatusChanged = EposDatabase.cUtilities.StringToBool(arrIn(iLoopVar))
                                                Case 41 'Web Order No
                                                    m_lWebOrderNo = CLng(arrIn(iLoopVar))
                                                Case 42 'Web Order Name
                                                    WebOrderName = arrIn(iLoopVar)
                                                Case 43 'Web Order Phone
                                                    WebOrderPhone = arrIn(iLoopVar)
                                                Case 44 'WebOrder Time From
                                                    m_objWebOrderTimeFrom.Day = CInt(arrIn(iLoopVar))
                                                Case 45
                                                    m_objWebOrderTimeFrom.Month = CInt(arrIn(iLoopVar))
                                                Case 46
                                                    m_objWebOrderTimeFrom.Year = CInt(arrIn(iLoopVar))
                                                Case 47
                                                    m_objWebOrderTimeFrom.Hour = CInt(arrIn(iLoopVar))
                                                Case 48
                                                    m_objWebOrderTimeFrom.Minute = CInt(arrIn(iLoopVar))
                                                Case 49
                                                    m_objWebOrderTimeFrom.Second = CInt(arrIn(iLoopVar))
                                                Case 50 'WebOrderTimeTo
                                                    m_objWebOrderTimeTo.Day = CInt(arrIn(iLoopVar))
                                                Case 51
                                                    m_objWebOrderTimeTo.Month = CInt(arrIn(iLoopVar))
                                                Case 52
                                                    m_objWebOrderTimeTo.Year = CInt(arrIn(iLoopVar))
                                                Case 53
                                                    m_objWebOrderTimeTo.Hour = CInt(arrIn(iLoopVar))
                                                Case 54
                                                    m_objWebOrderTimeTo.Minute = CInt(arrIn(iLoopVar))
                                                Case 55
                                                    m_objWebOrderTimeTo.Second = CInt(arrIn(iLoopVar))
                                                Case 56
                                                    m_eWebOrderType = CType(arrIn(iLoopVar), eNumWebOrderType)
                                                Case 57 'Bus date
                                                    m_objBusDate.Day = CInt(arrIn(iLoopVar))
                                                Case 58
                                                    m_objBusDate.Month = CInt(arrIn(iLoopVar))
                                                Case 59
                                                    m_objBusDate.Year = CInt(arrIn(iLoopVar))
                                                Case 60 'Ticket Header Colour
                                                    ' Indexes 60 to 64 are parsed as colours, but
                                                    ' TcpSendString sends these fields empty, so a
                                                    ' packet it built hands ColourFromString an empty
                                                    ' string here.
                                                    m_objTicketHeaderColour = EposDatabase.cUtilities.ColourFromString(arrIn(iLoopVar))
                                                Case 61 'Ticket selection colour
                                                    m_objTicketSelectColour = EposDatabase.cUtilities.ColourFromString(arrIn(iLoopVar))
                                                Case 62 'Priority Colour
                                                    m_objPriorityColour = EposDatabase.cUtilities.ColourFromString(arrIn(iLoopVar))
                                                Case 63  ' Default Hilight background colour
                                                    m_objDefaultHilightBackColour = EposDatabase.cUtilities.ColourFromString(arrIn(iLoopVar))
                                                Case 64
                                                    m_objDefaultHilightTextColour = EposDatabase.cUtilities.ColourFromString(arrIn(iLoopVar))
                                                Case 65 'Track No
                                                    ' From index 65 on, fields are converted through
                                                    ' cUtilities helpers instead of CLng and CInt.
                                                    m_lTrackNumber = EposDatabase.cUtilities.StringToLong(arrIn(iLoopVar))
                                                Case 66
                                                    m_lPagerNo = EposDatabase.cUtilities.StringToLong(arrIn(iLoopVar))

                                                ' Indexes 67 to 69 are read but not stored.
                                                Case 67, 68, 69

                                                Case 70
                                                    m_szTableDescription = EposDatabase.cUtilities.StringtoString(arrIn(iLoopVar))

                                                Case 71
                                                    m_szWebOrderDisplayNo = EposDatabase.cUtilities.StringtoString(arrIn(iLoopVar))

                                                Case 72
                                                    m_szMobileNo = EposDatabase.cUtilities.StringtoString(arrIn(iLoopVar))
                                                Case 73
                                                    m_bRealTime = EposDatabase.cUtilities.StringToBool(arrIn(iLoopVar))
                                                Case 74
                                                    m_eOrderStatus = CType(EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar)), eOrderStatus)
                                                Case 75
                                                    m_objOrderStatusTime.Day = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))
                                                Case 76
                                                    m_objOrderStatusTime.Month = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))
                                                Case 77
                                                    m_objOrderStatusTime.Year = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))
                                                Case 78
                                                    m_objOrderStatusTime.Hour = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))
                                                Case 79
                                                    m_objOrderStatusTime.Minute = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))
                                                Case 80
                                                    m_objOrderStatusTime.Second = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))
                                                Case 81 'Order GUID
                                                    m_szPagerOrderGUID = EposDatabase.cUtilities.StringtoString(arrIn(iLoopVar))

                                                Case 82

                                                    m_bIsWastage = EposDatabase.cUtilities.StringToBool(arrIn(iLoopVar))

                                                Case 83
                                                    m_szDeliveryLocation = EposDatabase.cUtilities.StringtoString(arrIn(iLoopVar))
                                                Case 84
                                                    m_bDontMerge = EposDatabase.cUtilities.StringToBool(arrIn(iLoopVar))
                                                Case 85
                                                    m_bHasAllergen = EposDatabase.cUtilities.StringToBool(arrIn(iLoopVar))
                                                Case 86
                                                    m_iKVTicketType = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))
                                                Case 87
                                                    m_iWebOrderNamePrintFlags = EposDatabase.cUtilities.StringToInt(arrIn(iLoopVar))

                                                Case 88
                                                    LoyaltyCustomerName = EposDatabase.cUtilities.StringtoString(arrIn(iLoopVar))

                                                Case 89
                                                    TillDescription = EposDatabase.cUtilities.StringtoString(arrIn(iLoopVar))

                                                ' Any field past index 89 lands here and has no
                                                ' effect.
                                                Case Else
                                                    If arrIn(iLoopVar) = "" Then
                                                    End If

                                            End Select
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next

                            ' A detail record is decoded into a new line and merged by line
                            ' number, so a resent line replaces the earlier one.
                            Case "D"

                                Dim objDocLine As cKVDocDetRec = New cKVDocDetRec
                                objDocLine.DecodePacket(szData)
                                Me.AddLine(objDocLine)

                        End Select
                    End If
                End If
            End If
        End Sub

    End Class

#End Region

End Class
