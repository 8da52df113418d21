Imports EposDatabase
Imports System.Threading
Imports System.Net.Mail

Partial Public Class cKVDocument
  Partial Public Class cKVDocHeadRec
    Implements IComparer


    Private m_eSortOrder As eSortOrder          'direction to sort in
    Public m_objTicketArivalTime As New cDateClass  'time ticket was created
    Public m_lDocSeqNo As Long
    Public m_arrLines As New ArrayList                  'detail lines in ticket order
    Public m_arrAllItemLines As New ArrayList           'every item line, kept by RemoveLine
    Public m_arrSortedCookingItems As New ArrayList     'item lines in cooking order
    Public m_arrAllergens As New ArrayList              'cKVDocAllergenRec
    Public m_lKVDocID As Long
    Public m_iApplyToKV As Integer
    Public m_lFromEcr As Long
    Public m_lFlags1 As Long
    Public m_lFromClerk As Long
    Public m_bRefund As Boolean
    Public m_lOrderNo As Long
    Public m_lBillNo As Long
    Public m_szTrackName As String = String.Empty
    Public m_lTransOffset As Long
    Public m_eTransType As eTrackType
    Public m_eSaleType As eSalesType
    Public m_lLocationNo As Long
    Public m_szPosLinkVersion As String = String.Empty
    Public m_objCompleteDate As New cDateClass
    Public m_ePacketSource As ePacketSource
    Public m_iCovers As Integer
    Public m_iSeatingArea As Integer
    Public m_dTotalOrderCookMins As Double
    Public m_objCookingStartDate As New cDateClass
    Public m_lWebOrderNo As Long
    Public m_objWebOrderTimeFrom As New cDateClass
    Public m_objWebOrderTimeTo As New cDateClass
    Public m_eWebOrderType As eNumWebOrderType
    Public m_objBusDate As New cDateClass
    Public m_lTrackNumber As Long
    Public m_lPagerNo As Long
    Public m_szTableDescription As String = String.Empty
    Public m_szWebOrderDisplayNo As String = String.Empty
    Public m_szMobileNo As String = String.Empty
    Public m_bRealTime As Boolean
    Public m_eOrderStatus As eOrderStatus
    Public m_objOrderStatusTime As New cDateClass
    Public m_szPagerOrderGUID As String = String.Empty
    Public m_bIsWastage As Boolean
    Public m_szDeliveryLocation As String = String.Empty
    Public m_bDontMerge As Boolean
    Public m_bHasAllergen As Boolean
    Public m_iKVTicketType As Integer
    Public m_iWebOrderNamePrintFlags As Integer
    Public m_objTicketHeaderColour As System.Drawing.Color
    Public m_objTicketSelectColour As System.Drawing.Color
    Public m_objPriorityColour As System.Drawing.Color
    Public m_objDefaultHilightBackColour As System.Drawing.Color
    Public m_objDefaultHilightTextColour As System.Drawing.Color

    Public Property SeatingAreaDescription As String = String.Empty
    Public Property ClerkDescription As String = String.Empty
    Public Property PriorityOrder As Boolean
    Public Property StatusChanged As Boolean
    Public Property WebOrderName As String = String.Empty
    Public Property WebOrderPhone As String = String.Empty
    Public Property LoyaltyCustomerName As String = String.Empty
    Public Property TillDescription As String = String.Empty

    Public Property TrackName() As String
      Get
        Return m_szTrackName
      End Get
      Set(ByVal value As String)
        m_szTrackName = value
      End Set
    End Property

    Public Property PagerNo() As Long
      Get
        Return m_lPagerNo
      End Get
      Set(ByVal value As Long)
        m_lPagerNo = value
      End Set
    End Property

    Public Property TableDescription() As String
      Get
        Return m_szTableDescription
      End Get
      Set(ByVal value As String)
        m_szTableDescription = value
      End Set
    End Property

    Public Property WebOrderDisplayNo() As String
      Get
        Return m_szWebOrderDisplayNo
      End Get
      Set(ByVal value As String)
        m_szWebOrderDisplayNo = value
      End Set
    End Property

    Public Property MobileNo() As String
      Get
        Return m_szMobileNo
      End Get
      Set(ByVal value As String)
        m_szMobileNo = value
      End Set
    End Property

    Public Property DeliveryLocation() As String
      Get
        Return m_szDeliveryLocation
      End Get
      Set(ByVal value As String)
        m_szDeliveryLocation = value
      End Set
    End Property

    Public Property DontMerge() As Boolean
      Get
        Return m_bDontMerge
      End Get
      Set(ByVal value As Boolean)
        m_bDontMerge = value
      End Set
    End Property

    Public Property HasAllergen() As Boolean
      Get
        Return m_bHasAllergen
      End Get
      Set(ByVal value As Boolean)
        m_bHasAllergen = value
      End Set
    End Property

    Public Property KVDocTicketType() As Integer
      Get
        Return m_iKVTicketType
      End Get
      Set(ByVal value As Integer)
        m_iKVTicketType = value
      End Set
    End Property

    Public Property WebOrderNamePrintFlags() As Integer
      Get
        Return m_iWebOrderNamePrintFlags
      End Get
      Set(ByVal value As Integer)
        m_iWebOrderNamePrintFlags = value
      End Set
    End Property

    ''' <summary>The ticket's arrival time as the till shows times.</summary>
    Public ReadOnly Property TicketArivalTimeString() As String
      Get
        Return cUtilities.FormatTimeString(m_objTicketArivalTime.MakeDate, False)
      End Get
    End Property

    ''' <summary>The detail lines, in ticket order.</summary>
    Public Function GetLines() As ArrayList
      Return m_arrLines
    End Function

    ''' <summary>
    ''' Attaches each linked line to the main line whose LineKey it names, as Consolidate does
    ''' before it merges; the lines stay in m_arrLines.
    ''' </summary>
    Public Sub MakeCondiments()
      For Each oMainLine As cKVDocDetRec In m_arrLines
        If oMainLine.LinkedLineKey.Length = 0 Then
          For Each oLinkLine As cKVDocDetRec In m_arrLines
            If oLinkLine.LinkedLineKey.Length > 0 AndAlso oLinkLine.LinkedLineKey = oMainLine.LineKey Then
              oMainLine.AddCondimentItem(oLinkLine)
            End If
          Next
        End If
      Next
    End Sub
    ''' <summary>
    ''' Allows objects of this type to be sorted
    ''' Sort criteria is based on arrival time, document sequence
    ''' and sort order class property
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
      Dim Result As Integer
      ' A Nothing argument fails the TypeOf test and raises ArgumentException.
      If Not (TypeOf x Is cKVDocHeadRec And TypeOf y Is cKVDocHeadRec) Then
        Throw New ArgumentException("Objects to compare must be of type 'cTransItem'")
      Else
        Dim objRec1 As cKVDocHeadRec
        Dim objRec2 As cKVDocHeadRec
        objRec1 = CType(x, cKVDocHeadRec)
        objRec2 = CType(y, cKVDocHeadRec)

        Select Case m_eSortOrder

          Case eSortOrder.eSortArivalTime_Assending
            ' Operands are reversed, so the latest arrival time sorts first.
            ' eSortArivalTime_Decending puts the earliest first.
            Result = objRec2.m_objTicketArivalTime.MakeDate.CompareTo(objRec1.m_objTicketArivalTime.MakeDate)

          Case eSortOrder.eSortArivalTime_Decending
            Result = objRec1.m_objTicketArivalTime.MakeDate.CompareTo(objRec2.m_objTicketArivalTime.MakeDate)

          Case eSortOrder.eSortDocSeq_Assending
            Result = objRec1.m_lDocSeqNo.CompareTo(objRec2.m_lDocSeqNo)

          Case eSortOrder.eSortDocSeq_Decending
            Result = objRec2.m_lDocSeqNo.CompareTo(objRec1.m_lDocSeqNo)

          Case Else
            ' A sort order of 0, the field's default, lands here and orders tickets by
            ' descending sequence number.
            Result = objRec2.m_lDocSeqNo.CompareTo(objRec1.m_lDocSeqNo)

        End Select
      End If

      Return Result
    End Function


    Public Enum eNumWebOrderType
      eNone = 0
      eDelivery = 1             'Delivery order via web store
      eCollection = 2           'Collection order via web store
      eInStoreAtTable = 3       'In-store at table order via web store
      eKiosk = 4                'kiosk
    End Enum
    Public Enum eOrderStatus
      eNone = 0
      eInPreparation = 1        'order is in preparation
      eReadyToCollect = 2       'order is ready to collect
      eCollected = 3            'order has been collected
    End Enum
    Public Enum eTrackType
      eNone = 0
      eClerk = 1
      eTable = 2
      eTab = 3
    End Enum
    Public Enum ePacketSource
      eUnknown = &H0
      ePOS = &H1
      eKV = &H2
    End Enum
    Public Enum eSalesType
      eNormal = &H0
      eTraining = &H1
      eEngineer = &H2
    End Enum
    Public Enum eSortOrder
      eSortArivalTime_Assending = 1
      eSortArivalTime_Decending = 2
      eSortDocSeq_Assending = 3
      eSortDocSeq_Decending = 4
    End Enum

  End Class


  Public Class cKVDocAllergenRec
    Private Const SEPARATOR As String = Chr(31)     'field separator

    Public m_llKVDocID As Long          'pos document ID, cross reference, if we need to send all stored allergens to KV for an unfinished transaction
    Public m_lOffset As Long            'line offset for this allergen
    Public m_szDescription As String    'allergen description
    Public m_bAppliesToAll As Boolean   'applies to all items

    Public Sub New(ByVal lKVDocID As Long)
      m_llKVDocID = lKVDocID           'initialise POS document id
    End Sub

    ''' <summary>
    ''' Return encoded string
    ''' </summary>
    Public ReadOnly Property PosLinkKVLine() As String
      Get
        ' Chr(2) is joined to the last field with no separator before it. When decoded it
        ' arrives attached to field 4, not as an element of its own. A description must not
        ' contain Chr(31) or Chr(2), or the fields will shift.
        Return "A" & SEPARATOR & _
               m_llKVDocID & SEPARATOR & _
               m_lOffset & SEPARATOR & _
               m_szDescription & SEPARATOR & _
               m_bAppliesToAll & Chr(2)
      End Get
    End Property

    ''' <summary>
    ''' Populate member data with the contents of the passed string
    ''' </summary>
    ''' <param name="szData">String to be decoded</param>
    Public Sub DecodePacket(ByVal szData As String)
      Dim arrLines() As String

      ' Split always returns at least one element. An empty string gives only field 0, so
      ' nothing changes. A Nothing string throws here, outside the Try.
      arrLines = szData.Split(SEPARATOR)     'decoding into elements, applying this separator

      If Not arrLines Is Nothing Then
        If arrLines.Length > 0 Then
          For iPos As Integer = 0 To arrLines.Length - 1
            ' A field that fails to convert keeps its previous value, and the fields after it
            ' are still decoded.
            Try
              If arrLines(iPos) <> Chr(2) Then            'if not encountered STX at end of packet
                Select Case iPos
                  ' Field 0 holds the record type "A" and is not checked.
                  Case 0
                    'nothing to do here
                  Case 1
                    m_llKVDocID = cUtilities.StringToLong(arrLines(iPos))
                  Case 2
                    m_lOffset = cUtilities.StringToLong(arrLines(iPos))
                  Case 3
                    m_szDescription = arrLines(iPos)
                  Case 4
                    m_bAppliesToAll = cUtilities.StringToBool(arrLines(iPos))
                  ' Fields after the fifth are ignored.
                  Case Else
                    If arrLines(iPos) = String.Empty Then
                      'nothing to do here
                    End If
                End Select
              End If
            Catch ex As Exception
            End Try
          Next
        End If
      End If
    End Sub
  End Class

  Partial Public Class cKVDocDetRec
    Implements IComparer


    Private m_eSortOrder As eSortOrder
    Public m_lKVDocID As Long                                           'parent document record ID
    Public m_lLineNum As Long                                           'line number
    Public m_lMainItemLineNo As Long                                    'line number of main line for condiments
    Public m_lCourseItemLineNo As Long
    Public m_objForeColor As System.Drawing.Color                       'foreground colour value indicating consolidation status
    Public m_objBackColor As System.Drawing.Color                       'back colour value 
    Public m_iSeatNo As Integer                                         'seat number
    Public m_eLineType As eLineType                                     'type of transaction line
    Public m_lLineOffset As Long                                        'line offset that ties back to transaction
    Public m_ePacketSource As cKVDocHeadRec.ePacketSource               'source of packet
    Public m_eCourseStatus As eNumCourseStatus                          'the courase status of this item
    Public m_eLastCompletedCourseStatus As eNumCourseStatus             'the provious course status of this item before it was made not completed
    Public m_lPriceLevel As Long                                        'price level for journal lines
    Public m_lKPCat As Long                                             'category for bump bar control
    Public m_lModifier As Long                                          'has a modifier for this line been created for this line
    Public m_bErrorCorrected As Boolean                                 'is this line error corrected
    Public m_lTextColour As Long                                        'text colour, used in conjunction with voids to turn colur of items in the CDS
    Public m_szColText1 As String                                       'quantity of the item including subpos for optional items
    Public m_dQty As Double                                             'column containing the quanity as a double
    Public m_iQtySubPos As Integer                                      'the sub positison, numbered from 0 - n. For a qty of two is will be 0 and 1. This is used as part of the line key. it is not related to optional items. Is is purely for when a qty of > 1 for any item type
    Public m_iLineSeq As Integer                                        'line sequence number, 1,2,3,4... per document
    Public m_szColText2 As String                                       'description, only column of concequence now
    Public m_szColText3 As String                                       'price data, now ignored in favour of line type
    Public m_dCookingTimeMins As Double                                 'cooking time
    Public m_dWeight As Double                                          'what is the weight of the item, when sold using check weigh function
    ''' <summary>
    ''' Declared with upper bound 16, so it holds 17 flags, indexed 0 to 16.
    ''' </summary>
    Public m_bAppliesToKV(16) As Boolean                                'if all to both screens were selected in the transaction then tthe item applies to both KVs.
    Public m_dtSoldTime As DateTime                                     'time of sale
    Public m_lFlags1 As Long                                            'general purpose flags
    Public m_objDisplayStartTime As New cDateClass
    Public m_objStatus1StartTime As New cDateClass
    Public m_objStatus2StartTime As New cDateClass
    Public m_objStatus3StartTime As New cDateClass
    Public m_objStatus4StartTime As New cDateClass
    Public m_objStatus5StartTime As New cDateClass
    Public m_objLastCompletedCourseTime As New cDateClass
    Public m_bCourseAway As Boolean                                     'for PC system, are we expediting this course item
    Public m_szPluModGUID As String                                     'unique id of the PLU if it is a modifier button
    Public m_szLinkedPluModGUID As String                               'unique id of the linked PLU if it is a modifier that is condiment specific
    Public m_dWasteQty As Double                                        'item that have been added to waste and are hasnt been brought back
    Public m_bManualMessage As Boolean                                  'does thos item represent a manual message
    Public m_bAdHocCondiment As Boolean                                 'is this item an adhoc condiment
    Public m_iPriorityPrinter As Integer                                'what is the priority printer done when the item is dispatched
    Public m_lIgnorePriorityFlag As Long                                'should a selective read of a plu entry ignore the priority printer
    Public m_lBackColour As Long                                        'opaque background colour when item pops up on kitchen screen
    Public m_objDateTimeSold As New cDateClass
    Private m_arrCondItems As New ArrayList                             'array of condiments for this main item
    Private m_arrAppliesToKV As New Hashtable

    ''' <summary>
    ''' map a KV number to the KV it applies to
    ''' </summary>
    Public Sub SetApplyToKVNos(ByVal iKv As Integer, ByVal value As Integer)
      Dim objApplyRec As cApplyKVRec

      ' A repeated KV number overwrites its mapped number. Entries are never removed here.
      If m_arrAppliesToKV.ContainsKey(iKv) Then
        objApplyRec = CType(m_arrAppliesToKV(iKv), cApplyKVRec)
      Else
        objApplyRec = New cApplyKVRec
        objApplyRec.m_iKVNo = iKv
        m_arrAppliesToKV.Add(iKv, objApplyRec)
      End If

      objApplyRec.m_iMappedKVNo = value
    End Sub

    ''' <summary>
    ''' does this line represent an item sold line
    ''' </summary>
    Public ReadOnly Property IsItemLine() As Boolean
      Get
        ' Only journal lines and manual messages count as item lines. ConsolidateKey uses this
        ' to choose which condiments go into the key.
        Select Case m_eLineType

          Case eLineType.eJournalLine
            Return True

          Case eLineType.eManualMessage
            Return True

          Case Else
            Return False

        End Select
      End Get
    End Property


    Public ReadOnly Property CondimentItem() As Boolean
      Get
        ' A line is a condiment only when m_lMainItemLineNo is greater than 0.
        If LinkedLineKey.Length > 0 Then
          Return True
        Else
          Return False
        End If
      End Get
    End Property

    ''' <summary>
    ''' return or set flag to sort orders lines for a specific sort requirement
    ''' </summary>
    Public Property SortOrder() As eSortOrder
      Get
        Return m_eSortOrder
      End Get
      Set(ByVal Value As eSortOrder)
        m_eSortOrder = Value
      End Set
    End Property

    ''' <summary>
    ''' Allows objects of this type to be sorted
    ''' Sort criteria is based on display time, cooking time, offset
    ''' and sort order class property
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
      Dim Result As Integer
      If Not (TypeOf x Is cKVDocDetRec And TypeOf y Is cKVDocDetRec) Then
        Throw New ArgumentException("Objects to compare must be of type 'cTransItem'")
      Else
        Dim objRec1 As cKVDocDetRec
        Dim objRec2 As cKVDocDetRec
        objRec1 = CType(x, cKVDocDetRec)
        objRec2 = CType(y, cKVDocDetRec)

        Select Case m_eSortOrder

          Case eSortOrder.eSortDisplayDate_Assending
            ' Operands are reversed, so the latest display start time sorts first. The cooking
            ' time case below does the same, putting the longest total first.
            Result = objRec2.m_objDisplayStartTime.MakeDate.CompareTo(objRec1.m_objDisplayStartTime.MakeDate)

          Case eSortOrder.eSortDisplayDate_Decending
            Result = objRec1.m_objDisplayStartTime.MakeDate.CompareTo(objRec2.m_objDisplayStartTime.MakeDate)

          Case eSortOrder.eSortCookingTime_Assending
            Result = objRec2.TotalCookingTimeWithCondiments.CompareTo(objRec1.TotalCookingTimeWithCondiments)

          Case eSortOrder.eSortCookingTime_Decending
            Result = objRec1.TotalCookingTimeWithCondiments.CompareTo(objRec2.TotalCookingTimeWithCondiments)

          Case eSortOrder.eSortOffset_Assending
            ' Operands are reversed, so this "ascending" case puts the highest line offset
            ' first. ConsolidateKey sorts condiments with this value, so the key lists them from
            ' highest offset to lowest.
            Result = objRec2.m_lLineOffset.CompareTo(objRec1.m_lLineOffset)

          Case eSortOrder.eSortOffset_Decending
            Result = objRec1.m_lLineOffset.CompareTo(objRec2.m_lLineOffset)

          Case Else
            ' A sort order of 0, the field's default, lands here and puts the lowest line offset
            ' first.
            Result = objRec1.m_lLineOffset.CompareTo(objRec2.m_lLineOffset)

        End Select
      End If

      Return Result
    End Function

    Public ReadOnly Property Red() As Boolean
      Get
        Dim bDoubleWidth As Boolean = False
        Dim bDoubleHeight As Boolean = False
        Dim bBold As Boolean = False
        Dim bRed As Boolean = False
        Dim bUnderlined As Boolean = False
        Dim bNumbered As Boolean = False
        Dim bFetchFromChurch As Boolean = False
        Dim bCancelDelivery As Boolean = False
        Dim bToChurch As Boolean = False
        Dim bComboCourse As Boolean = False
        Dim bPreparing As Boolean = False
        Dim bCancelName As Boolean = False
        Dim bKnowledgePoint As Boolean = False
        Dim bNoCondimentsOnOrder As Boolean = False
        Dim bSpare1 As Boolean = False
        Dim bSpare2 As Boolean = False

        ' Every read decodes all of m_lFlags1. Red, Bold, DoubleWidth and DoubleHeight pass
        ' their locals in the same order, so each picks the same flag position. Keep that order
        ' identical.
        cRecordset.ConvertDecimalToFlag(m_lFlags1, bDoubleWidth, bDoubleHeight, bBold, bRed, bUnderlined, bNumbered, bFetchFromChurch, bCancelDelivery, bToChurch, bComboCourse, bPreparing, bCancelName, bKnowledgePoint, bNoCondimentsOnOrder, bSpare1, bSpare2)

        If bRed = True Then                  'this item highlighted
          ' Sleep(0) only yields the thread and does not affect the returned value.
          System.Threading.Thread.Sleep(0)
        End If

        Return bRed                  'return flag 

      End Get
    End Property

    Public ReadOnly Property Bold() As Boolean
      Get
        Dim bDoubleWidth As Boolean = False
        Dim bDoubleHeight As Boolean = False
        Dim bBold As Boolean = False
        Dim bRed As Boolean = False
        Dim bUnderlined As Boolean = False
        Dim bNumbered As Boolean = False
        Dim bFetchFromChurch As Boolean = False
        Dim bCancelDelivery As Boolean = False
        Dim bToChurch As Boolean = False
        Dim bComboCourse As Boolean = False
        Dim bPreparing As Boolean = False
        Dim bCancelName As Boolean = False
        Dim bKnowledgePoint As Boolean = False
        Dim bNoCondimentsOnOrder As Boolean = False
        Dim bSpare1 As Boolean = False
        Dim bSpare2 As Boolean = False

        cRecordset.ConvertDecimalToFlag(m_lFlags1, bDoubleWidth, bDoubleHeight, bBold, bRed, bUnderlined, bNumbered, bFetchFromChurch, bCancelDelivery, bToChurch, bComboCourse, bPreparing, bCancelName, bKnowledgePoint, bNoCondimentsOnOrder, bSpare1, bSpare2)

        Return bBold

      End Get
    End Property

    Public ReadOnly Property DoubleWidth() As Boolean
      Get
        Dim bDoubleWidth As Boolean = False
        Dim bDoubleHeight As Boolean = False
        Dim bBold As Boolean = False
        Dim bRed As Boolean = False
        Dim bUnderlined As Boolean = False
        Dim bNumbered As Boolean = False
        Dim bFetchFromChurch As Boolean = False
        Dim bCancelDelivery As Boolean = False
        Dim bToChurch As Boolean = False
        Dim bComboCourse As Boolean = False
        Dim bPreparing As Boolean = False
        Dim bCancelName As Boolean = False
        Dim bKnowledgePoint As Boolean = False
        Dim bNoCondimentsOnOrder As Boolean = False
        Dim bSpare1 As Boolean = False
        Dim bSpare2 As Boolean = False

        cRecordset.ConvertDecimalToFlag(m_lFlags1, bDoubleWidth, bDoubleHeight, bBold, bRed, bUnderlined, bNumbered, bFetchFromChurch, bCancelDelivery, bToChurch, bComboCourse, bPreparing, bCancelName, bKnowledgePoint, bNoCondimentsOnOrder, bSpare1, bSpare2)

        Return bDoubleWidth

      End Get
    End Property

    Public ReadOnly Property DoubleHeight() As Boolean
      Get
        Dim bDoubleWidth As Boolean = False
        Dim bDoubleHeight As Boolean = False
        Dim bBold As Boolean = False
        Dim bRed As Boolean = False
        Dim bUnderlined As Boolean = False
        Dim bNumbered As Boolean = False
        Dim bFetchFromChurch As Boolean = False
        Dim bCancelDelivery As Boolean = False
        Dim bToChurch As Boolean = False
        Dim bComboCourse As Boolean = False
        Dim bPreparing As Boolean = False
        Dim bCancelName As Boolean = False
        Dim bKnowledgePoint As Boolean = False
        Dim bNoCondimentsOnOrder As Boolean = False
        Dim bSpare1 As Boolean = False
        Dim bSpare2 As Boolean = False

        cRecordset.ConvertDecimalToFlag(m_lFlags1, bDoubleWidth, bDoubleHeight, bBold, bRed, bUnderlined, bNumbered, bFetchFromChurch, bCancelDelivery, bToChurch, bComboCourse, bPreparing, bCancelName, bKnowledgePoint, bNoCondimentsOnOrder, bSpare1, bSpare2)

        Return bDoubleHeight

      End Get
    End Property

    Public ReadOnly Property KPDescription() As String
      Get
        ' Any non-zero category returns the item description, not a category name.
        If m_lKPCat = 0 Then
          Return "Unassigned"
        Else
          Return ColText2
        End If
      End Get
    End Property

    ''' <summary>
    ''' Does nothing if the record is not in the list.
    ''' </summary>
    Public Sub RemoveCondiment(ByVal objLine As cKVDocDetRec)
      m_arrCondItems.Remove(objLine)
    End Sub

    ''' <summary>
    ''' Returns the internal list, not a copy. Changes made by the caller alter this item's
    ''' condiments.
    ''' </summary>
    Public ReadOnly Property GetCondiments() As ArrayList
      Get
        Return m_arrCondItems
      End Get
    End Property

    Public ReadOnly Property ColText2() As String
      Get
        If m_szColText2 Is Nothing Then
          Return String.Empty
        End If
        Return m_szColText2
      End Get
    End Property

    ''' <summary>
    ''' This total is recalculated on every read, including every comparison in a cooking time
    ''' sort.
    ''' </summary>
    Public ReadOnly Property TotalCookingTimeWithCondiments() As Double
      Get
        Dim dCookingTime As Double = m_dCookingTimeMins

        For Each objItem As cKVDocDetRec In m_arrCondItems
          dCookingTime += objItem.m_dCookingTimeMins
        Next

        ' A negative total is clamped to 0. For example, main 5 and a condiment of -8 gives -3,
        ' which is returned as 0.
        If dCookingTime < 0 Then
          Threading.Thread.Sleep(0)
          dCookingTime = 0
        End If

        Return dCookingTime
      End Get
    End Property

    Public ReadOnly Property CookingStarted() As Boolean
      Get
        Dim bResult As Boolean = True

        ' A year of 1900 or earlier means no timing is set, and the item counts as started.
        ' Otherwise the item has started once DateTime.Now reaches the start time.
        If m_objDisplayStartTime.Year > 1900 Then                           'if it is a valid timing
          If DateTime.Now < m_objDisplayStartTime.MakeDate Then             'if we are yet reach this starting time
            bResult = False
          End If
        End If

        Return bResult
      End Get
    End Property

    Public ReadOnly Property DescriptionWithCondiments() As String
      Get
        Dim szDescription As String = ColText2

        ' Condiments with an empty description are skipped. The result reads like "Burger > No
        ' onion > Extra cheese".
        For Each objCond As cKVDocDetRec In m_arrCondItems
          If objCond.ColText2.Length > 0 Then
            szDescription = szDescription & " > " & objCond.ColText2
          End If
        Next

        Return szDescription
      End Get
    End Property

    Public ReadOnly Property DescriptionWithQtyAndCondiments() As String
      Get
        Dim szDescription As String = String.Empty

        ' The prefix appears only for quantities above 1. 2 gives "2 x Burger", 1.5 gives "1.5 x
        ' Burger", and 1 or 0 gives just the description.
        If m_dQty > 1 Then
          szDescription = CStr(m_dQty) & " x " & ColText2
        Else
          szDescription = ColText2
        End If

        For Each objCond As cKVDocDetRec In m_arrCondItems
          If objCond.ColText2.Length > 0 Then
            szDescription = szDescription & " > " & objCond.ColText2
          End If
        Next

        Return szDescription
      End Get
    End Property

    Public Sub SetDisplayStartTime(ByVal dtStartTime As DateTime)
      m_objDisplayStartTime.InitFromDate(dtStartTime)

      ' Only condiments attached at this moment get the new time. Condiments added later keep
      ' their own.
      For Each objCond As cKVDocDetRec In m_arrCondItems
        objCond.m_objDisplayStartTime.InitFromDate(dtStartTime)
      Next
    End Sub

    ''' <summary>
    ''' Two lines consolidate when their keys match. Quantity, seat and sub position are not part
    ''' of the key, so lines that differ only in those merge. Only condiments that pass IsItemLine
    ''' are added. The form is "type:offset:course", then "|type:offset" for each such condiment.
    ''' </summary>
    Public ReadOnly Property ConsolidateKey() As String
      Get
        Dim szKey As String
        Dim objCondSortOrder As cKVDocDetRec

        'key consists of the lines, type, offset and course key
        szKey = CStr(m_eLineType) & ":" & _
          CStr(m_lLineOffset) & ":" & _
          CStr(m_eCourseStatus)

        If m_arrCondItems.Count > 0 Then                                    'if there are any condiments
          objCondSortOrder = New cKVDocDetRec                               'comparer for sorting the condiments
          objCondSortOrder.SortOrder = eSortOrder.eSortOffset_Assending
          ' Sorts the live condiment list in place. DescriptionWithCondiments and GetCondiments
          ' keep this order once the key has been read.
          m_arrCondItems.Sort(objCondSortOrder)

          For Each objCondiment As cKVDocDetRec In m_arrCondItems        'add in the condimnets which meet the consolidation test
            If objCondiment.IsItemLine = True Then
              If szKey.Length > 0 Then
                szKey = szKey & "|"
              End If
              szKey = szKey & CStr(objCondiment.m_eLineType) & ":" & CStr(objCondiment.m_lLineOffset)
            End If
          Next
        End If

        Return szKey
      End Get
    End Property

    Public Sub AddCondimentItem(ByVal objDetRec As cKVDocDetRec)
      Dim iFoundIndex As Integer = -1

      For iIndex As Integer = 0 To m_arrCondItems.Count - 1
        ' Matching is on line number only, not on quantity sub position. A condiment with the
        ' same line number replaces the existing one in its current position.
        If CType(m_arrCondItems.Item(iIndex), cKVDocDetRec).m_lLineNum = objDetRec.m_lLineNum Then
          Threading.Thread.Sleep(0)
          iFoundIndex = iIndex
          Exit For
        End If
      Next

      If iFoundIndex <> -1 Then
        m_arrCondItems(iFoundIndex) = objDetRec
      Else
        m_arrCondItems.Add(objDetRec)
      End If
    End Sub

    ''' <summary>
    ''' key built up from the line number and qty subpos. Use this whereever the oldkey is referenced in intergroup messages
    ''' </summary>
    Public ReadOnly Property LineKey() As String
      Get
        Return m_lLineNum & ":" & m_iQtySubPos
      End Get
    End Property

    Public ReadOnly Property DocIDAndLineSeq() As String
      Get
        ' Padding to three digits keeps string order equal to numeric order up to 999. For
        ' example, document 45, sequence 7 gives "45:007".
        Return m_lKVDocID & ":" & m_iLineSeq.ToString.PadLeft(3, "0"c)
      End Get
    End Property

    Public ReadOnly Property DocIDAndLineNo() As String
      Get
        Return m_lKVDocID & ":" & m_lLineNum
      End Get
    End Property

    Public ReadOnly Property LinkedLineKey() As String
      Get
        If m_lMainItemLineNo > 0 Then
          ' Uses this line's own sub position. A condiment for the second unit of a quantity-2
          ' main line links to "main:1", the LineKey of that unit. A value of 0 or less means
          ' the line is not a condiment.
          Return m_lMainItemLineNo & ":" & m_iQtySubPos
        Else
          Return String.Empty
        End If
      End Get
    End Property

    ''' <summary>
    ''' Get line number of anyc ourse item
    ''' </summary>
    Public ReadOnly Property CourseItemLineNo() As Long
      Get
        Return m_lCourseItemLineNo
      End Get
    End Property
  End Class
End Class
