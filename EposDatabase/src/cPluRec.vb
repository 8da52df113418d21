''' <summary>One PLU: a row of the Plus table.</summary>
Public Class cPluRec

    ' Bits of the Flag1 column.
    <Flags> Public Enum eFlag1
        ''' <summary>
        ''' Each bit is tested by its own read-only property through Flag1; a Flag1 of 6 reads as
        ''' AllowZeroPriceSale and IsWeightPlu set, all others clear.
        ''' </summary>
        AllowPriceOveride = 1
        AllowZeroPriceSale = 2
        IsWeightPlu = 4
        ManualMessage = 8
        NoModifiersAllowed = 16
        PluIsNegativeValue = 32
        AutoShowNotes = 64
        ItemInsertedUnderSelected = 128
        AllowPluEditFromFunction = 256
        StockCountDownUseStockQty = 512
    End Enum

    ' Bits of the Flag2 column; a message PLU has the bit of 128 (the programs find them with Flag2 >= 128).
    <Flags> Public Enum eFlag2
        ''' <summary>
        ''' Tested through Flag2; the value 64 has no name here, and a Flag2 of 129 reads as
        ''' TreatAsCondiment and IsMessagePLU.
        ''' </summary>
        TreatAsCondiment = 1
        ChainSellLists = 2
        CondimentUseMainPLUQty = 4
        PluPriceIsMaxCondimentPrice = 8
        HideOnOrderGenie = 16
        AddToKVStats = 32
        MessagePLU = 128
    End Enum

    ' UsePrinterControlFlags: where the printer control flags come from.
    Public Const PRINTER_FLAGS_FROM_SALES_GROUP As Integer = 1

    ''' <summary>
    ''' The PLU number, the key the other PLU tables (prices, info) use for this PLU.
    ''' </summary>
    Public m_lPluNo As Long
    Public m_iSalesGroup As Integer
    Public m_iPrinterGroup As Integer
    Public m_lPromptGroup As Long
    Public m_lAgeLimit As Long
    Public m_lMinMultiPly As Long
    Public m_lMaxMultiPly As Long
    Public m_iMaxQtyPerSale As Integer
    Public m_lNonLoopCondimentAfterXItems As Long
    Public m_lPluOptionsList As Long
    Public m_lRoomChargeCode As Long
    Public m_eCreditPluType As cTransItem.eCreditType
    Public m_bDisabled As Boolean
    ''' <summary>
    ''' Raw column values; the flag properties below decode them bit by bit.
    ''' </summary>
    Public m_lFlag1 As Long
    Public m_lFlag2 As Long
    ''' <summary>
    ''' The PLU's own printer control flags, used by PrinterControlFlags unless the sales group's
    ''' are taken.
    ''' </summary>
    Public m_lPrinterFlags As Long
    ''' <summary>
    ''' Compared with PRINTER_FLAGS_FROM_SALES_GROUP; any other value means the PLU's own
    ''' m_lPrinterFlags.
    ''' </summary>
    Public m_iUsePrinterControlFlags As Integer
    ''' <summary>The kitchen printer (bit n-1 for slot n) and video slots the PLU goes to.</summary>
    Public m_lKPFlag As Long
    Public m_lKVFlag As Long
    Public m_dCookingTimeMins As Double
    Public m_dCoversFactor As Double
    Public m_iTicketsToPrint As Integer
    Public m_iQSRItemType As Integer
    ''' <summary>The PLU's tax code: the tax rate it links to its seating area's tax group by, else is taxed at.</summary>
    Public m_lTaxCode As Long
    ''' <summary>The PLU's deposit return charge: the Offset of its DRSValues row (0: none).</summary>
    Public m_lDRSValue As Long

    Public Property Description As String = String.Empty
    ''' <summary>
    ''' Starts empty and must not be Nothing, because ReceiptDescription reads its Length.
    ''' </summary>
    Public Property AltReceiptDescription As String = String.Empty
    Public Property AltKPDescription As String = String.Empty
    Public Property Modifier1Prefix As String = String.Empty
    Public Property Modifier1Suffix As String = String.Empty
    Public Property EmployeePoints As Long
    Public Property MinOpenValue As Double
    Public Property MaxOpenValue As Double
    Public Property PlayLinkGroup As Integer
    Public Property KPPriorityPrinter As Integer
    Public Property KVPriorityPrinter As Integer
    Public Property IsMealDeal As Boolean

    ''' <summary>The condiment lists the PLU triggers (TriggerList01 to TriggerList10 at 1 to 10; 0 unused).</summary>
    Public TriggerList(10) As Long

    ''' <summary>
    ''' TriggerList(10) has 11 elements, 0 to 10, and slot 0 is unused, so this gives 10, the last
    ''' list index every loop runs to.
    ''' </summary>
    Public ReadOnly Property MaxlistPos As Integer
        Get
            Return TriggerList.Length - 1
        End Get
    End Property

    ''' <summary>
    ''' Leaves every field at its default until InitFromDatabase fills it.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>A PLU the till does not hold, sold under a text (a web order's line).</summary>
    Public Sub New(ByVal lPluNo As Long, ByVal szDescription As String)
        m_lPluNo = lPluNo
        ' A Nothing description becomes the empty string, so ReceiptDescription and
        ' DescriptionWithNumber still work.
        Description = If(szDescription, String.Empty)
    End Sub

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lPluNo = rst.LongValue("PluNo")
        Description = rst.StringValue("Description")
        AltReceiptDescription = rst.StringValue("AltReceiptDescription")
        AltKPDescription = rst.StringValue("AltKPDescription")
        m_bDisabled = rst.BoolValue("PluDisabled")
        m_iSalesGroup = rst.IntValue("SalesGroupNo")
        m_iPrinterGroup = rst.IntValue("PrintGroupNo")
        m_lPromptGroup = rst.LongValue("PromptGroup")
        m_lAgeLimit = rst.LongValue("AgeLimit")
        m_lMinMultiPly = rst.LongValue("MinMultiPly")
        m_lMaxMultiPly = rst.LongValue("MaxMultiPly")
        m_iMaxQtyPerSale = rst.IntValue("MaxQtyPerSale")
        m_lNonLoopCondimentAfterXItems = rst.LongValue("NonLoopCondimentAfterXItems")
        m_lPluOptionsList = rst.LongValue("PluOptionsList")
        m_lRoomChargeCode = rst.LongValue("RoomChargeCode")
        ' The integer is cast without a range check, so a column value outside the enum is kept as
        ' it stands.
        m_eCreditPluType = CType(rst.IntValue("CreditPluType"), cTransItem.eCreditType)
        m_lFlag1 = rst.LongValue("Flag1")
        m_lFlag2 = rst.LongValue("Flag2")
        m_lPrinterFlags = rst.LongValue("PrinterFlags")
        m_iUsePrinterControlFlags = rst.IntValue("UsePrinterControlFlags")
        m_lKPFlag = rst.LongValue("KPFlag")
        m_lKVFlag = rst.LongValue("KVFlag")
        m_dCookingTimeMins = rst.DoubleValue("CookingTimeMins")
        m_dCoversFactor = rst.DoubleValue("CoversFactor")
        m_iTicketsToPrint = rst.IntValue("TicketsToPrint")
        m_iQSRItemType = rst.IntValue("QSRItemType")
        m_lTaxCode = rst.LongValue("TaxCode")
        m_lDRSValue = rst.LongValue("DRSValue")
        Modifier1Prefix = rst.StringValue("Modifier1Prefix")
        Modifier1Suffix = rst.StringValue("Modifier1Suffix")
        EmployeePoints = rst.LongValue("EmployeePoints")
        MinOpenValue = rst.DoubleValue("MinOpenValue")
        MaxOpenValue = rst.DoubleValue("MaxOpenValue")
        PlayLinkGroup = rst.IntValue("PlayLinkGroup")
        ' The kitchen printer priority comes from the column named PriorityPrinter, not
        ' KPPriorityPrinter.
        KPPriorityPrinter = rst.IntValue("PriorityPrinter")
        KVPriorityPrinter = rst.IntValue("KVPriorityPrinter")
        IsMealDeal = rst.BoolValue("IsMealDeal")
        For iList As Integer = 1 To MaxlistPos
            ' The column name takes a two-digit number: list 3 reads TriggerList03, list 10 reads
            ' TriggerList10.
            TriggerList(iList) = rst.LongValue("TriggerList" & iList.ToString("00"))
        Next
    End Sub

    ''' <summary>The deposit return charge of one unit (the rate of its DRSValues row), 0 when it has none.</summary>
    Public ReadOnly Property m_dDRSValue As Decimal
        Get
            ' A new cDRSValues is made on every read, and the rate is looked up by the stored
            ' Offset.
            Return New cDRSValues().GetRate(m_lDRSValue)
        End Get
    End Property

    Public ReadOnly Property ReceiptDescription As String
        Get
            ' A non-empty alternative receipt text wins; otherwise the main description is
            ' printed.
            If AltReceiptDescription.Length > 0 Then Return AltReceiptDescription
            Return Description
        End Get
    End Property

    Public ReadOnly Property DescriptionWithNumber As String
        Get
            ' PLU 42 described "Cola" gives "42 - Cola".
            Return m_lPluNo & " - " & Description
        End Get
    End Property

    Public ReadOnly Property HasCondimentLists As Boolean
        Get
            For iList As Integer = 1 To MaxlistPos
                ' Any positive list number counts; zero or negative entries mean the slot is
                ' unused.
                If TriggerList(iList) > 0 Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>The condiment keyboards the PLU's trigger lists name, in list order (lists that are no condiment keyboard are left out).</summary>
    Public ReadOnly Property CondimentLists As List(Of cKeyboardHeadRec)
        Get
            Dim arrLists As New List(Of cKeyboardHeadRec)
            Dim objHeads As New cKeyboardHead
            For iList As Integer = 1 To MaxlistPos
                ' Unused slots are skipped before any keyboard lookup.
                If TriggerList(iList) <= 0 Then Continue For
                Dim objHead As cKeyboardHeadRec = objHeads.FindCache(cKeyboardHeadRec.eKeyBoardType.eCondiment, TriggerList(iList))
                ' Numbers that find no condiment keyboard are dropped, so this list can be shorter
                ' than the set lists, or empty while HasCondimentLists is True.
                If objHead IsNot Nothing Then arrLists.Add(objHead)
            Next
            Return arrLists
        End Get
    End Property

    ''' <summary>The PLU's own printer control flags, or its sales group's when it is set to use those.</summary>
    Public ReadOnly Property PrinterControlFlags As cPrinterControlFlags
        Get
            ' The sales group's flags are used only when this value is 1 and the group is found in
            ' its cache; a missing group falls back to the PLU's own flags.
            If m_iUsePrinterControlFlags = PRINTER_FLAGS_FROM_SALES_GROUP Then
                Dim objGroup As cSalesGroupRec = New cSalesGroups().FindCache(m_iSalesGroup)
                If objGroup IsNot Nothing Then Return objGroup.PrinterControlFlags
            End If
            ' A new flags object is built from the stored bits on every read.
            Return New cPrinterControlFlags(m_lPrinterFlags)
        End Get
    End Property

    Private Function Flag1(ByVal eFlag As eFlag1) As Boolean
        ' Masks the stored Flag1 with one bit: with m_lFlag1 = 513, AllowPriceOveride (1) and
        ' StockCountDownUseStockQty (512) test True, IsWeightPlu (4) tests False.
        Return (m_lFlag1 And eFlag) <> 0
    End Function

    Private Function Flag2(ByVal eFlag As eFlag2) As Boolean
        ' The same bit mask on Flag2; with m_lFlag2 = 36, CondimentUseMainPLUQty (4) and
        ' AddToKVStats (32) test True.
        Return (m_lFlag2 And eFlag) <> 0
    End Function

    Public ReadOnly Property m_bAllowPriceOveride As Boolean
        Get
            Return Flag1(eFlag1.AllowPriceOveride)
        End Get
    End Property

    Public ReadOnly Property m_bAllowZeroPriceSale As Boolean
        Get
            Return Flag1(eFlag1.AllowZeroPriceSale)
        End Get
    End Property

    Public ReadOnly Property m_bIsWeightPlu As Boolean
        Get
            Return Flag1(eFlag1.IsWeightPlu)
        End Get
    End Property

    Public ReadOnly Property m_bManualMessage As Boolean
        Get
            Return Flag1(eFlag1.ManualMessage)
        End Get
    End Property

    Public ReadOnly Property m_bNoModifiersAllowed As Boolean
        Get
            Return Flag1(eFlag1.NoModifiersAllowed)
        End Get
    End Property

    Public ReadOnly Property m_bPluIsNegativeValue As Boolean
        Get
            Return Flag1(eFlag1.PluIsNegativeValue)
        End Get
    End Property

    Public ReadOnly Property m_bAutoShowNotes As Boolean
        Get
            Return Flag1(eFlag1.AutoShowNotes)
        End Get
    End Property

    Public ReadOnly Property m_bItemInsertedUnderSelected As Boolean
        Get
            Return Flag1(eFlag1.ItemInsertedUnderSelected)
        End Get
    End Property

    Public ReadOnly Property m_bAllowPluEditFromFunction As Boolean
        Get
            Return Flag1(eFlag1.AllowPluEditFromFunction)
        End Get
    End Property

    Public ReadOnly Property m_bStockCountDownUseStockQty As Boolean
        Get
            Return Flag1(eFlag1.StockCountDownUseStockQty)
        End Get
    End Property

    Public ReadOnly Property TreatAsCondiment As Boolean
        Get
            Return Flag2(eFlag2.TreatAsCondiment)
        End Get
    End Property

    Public ReadOnly Property ChainSellLists As Boolean
        Get
            Return Flag2(eFlag2.ChainSellLists)
        End Get
    End Property

    Public ReadOnly Property CondimentUseMainPLUQty As Boolean
        Get
            Return Flag2(eFlag2.CondimentUseMainPLUQty)
        End Get
    End Property

    Public ReadOnly Property PluPriceIsMaxCondimentPrice As Boolean
        Get
            Return Flag2(eFlag2.PluPriceIsMaxCondimentPrice)
        End Get
    End Property

    Public ReadOnly Property HideOnOrderGenie As Boolean
        Get
            Return Flag2(eFlag2.HideOnOrderGenie)
        End Get
    End Property

    Public ReadOnly Property m_bAddToKVStats As Boolean
        Get
            Return Flag2(eFlag2.AddToKVStats)
        End Get
    End Property

    ''' <summary>
    ''' Only the bit of 128 is tested, so a Flag2 of 129 or 130 is also a message PLU.
    ''' </summary>
    Public ReadOnly Property IsMessagePLU As Boolean
        Get
            Return Flag2(eFlag2.MessagePLU)
        End Get
    End Property

End Class
