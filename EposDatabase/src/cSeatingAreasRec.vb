''' <summary>A seating area: a row of SeatingAreas.</summary>
Public Class cSeatingAreasRec

    ' Bits of the Flags1 column.
    <Flags> Public Enum eFlags1
        ''' <summary>
        ''' Each bit is a distinct power of two, so each property below tests one bit with And. For
        ''' example, Flags1 = 5 sets PrintRed (1) and DontPrintOnKP (4) only.
        ''' </summary>
        PrintRed = 1
        PrintDBLHeight = 2
        DontPrintOnKP = 4
        DontPrintOnReceipt = 8
        DontSendToKPSOnStoreSend = 16
    End Enum

    ' Bits of the Flags2 column.
    <Flags> Public Enum eFlags2
        ''' <summary>
        ''' Flags2 = 48, for example, sets AllocateOrderNumber (16) and SendToTab (32) and nothing
        ''' else. The flag texts in cSeatingAreas.InitFlagDescriptions are listed in this same
        ''' order.
        ''' </summary>
        PromptForName = 1
        PromptForPhone = 2
        PromptForCollectionTime = 4
        PromptForLoyaltyCard = 8
        AllocateOrderNumber = 16
        SendToTab = 32
        ProhibitTrackTransfer = 64
        AdjustPreviousAreas = 128
    End Enum

    ''' <summary>
    ''' Values run from 0 to 3 in the order written; InitTransactionPrintType lists these members in
    ''' a combo.
    ''' </summary>
    Public Enum eTransactionReceiptPrint
        ePrintNever
        ePrintAlways
        ePrintOnStore
        ePrintPrompt
    End Enum

    ''' <summary>
    ''' The raw column values are kept, and the read-only properties below decode them one bit at a
    ''' time.
    ''' </summary>
    Public m_lFlags1 As Long
    Public m_lFlags2 As Long

    Public Property AreaNo As Long
    Public Property Description As String = String.Empty
    Public Property PriceLevel As Integer
    Public Property MainKeyboardNo As Long
    Public Property QuickServiceKeyboardNo As Long
    Public Property TransPrinterNo As Long
    Public Property TransPrintMode As eTransactionReceiptPrint
    Public Property AdjustPreviousPrices As Boolean

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        AreaNo = rst.LongValue("AreaNo")
        Description = rst.StringValue("Description")
        PriceLevel = rst.IntValue("PriceLevelNo")
        MainKeyboardNo = rst.LongValue("MainKeyboardNo")
        QuickServiceKeyboardNo = rst.LongValue("QuickServiceKeyboardNo")
        TransPrinterNo = rst.LongValue("TransPrinterNo")
        ' CType does not check the range, so a stored value of 7 becomes an
        ' eTransactionReceiptPrint with no named member.
        TransPrintMode = CType(rst.IntValue("TransPrintMode"), eTransactionReceiptPrint)
        AdjustPreviousPrices = rst.BoolValue("AdjustPreviousPrices")
        m_lFlags1 = rst.LongValue("Flags1")
        m_lFlags2 = rst.LongValue("Flags2")
    End Sub

    Public ReadOnly Property PrintRed As Boolean
        Get
            ' The test is against non-zero, not equality, so any other bits set in Flags1 do not
            ' affect the result.
            Return (m_lFlags1 And eFlags1.PrintRed) <> 0
        End Get
    End Property

    Public ReadOnly Property PrintDBLHeight As Boolean
        Get
            Return (m_lFlags1 And eFlags1.PrintDBLHeight) <> 0
        End Get
    End Property

    Public ReadOnly Property DontPrintOnKP As Boolean
        Get
            Return (m_lFlags1 And eFlags1.DontPrintOnKP) <> 0
        End Get
    End Property

    Public ReadOnly Property DontPrintOnReceipt As Boolean
        Get
            Return (m_lFlags1 And eFlags1.DontPrintOnReceipt) <> 0
        End Get
    End Property

    Public ReadOnly Property DontSendToKPSOnStoreSend As Boolean
        Get
            ' The highest named Flags1 bit; any higher bits are read into m_lFlags1, but no
            ' property here tests them.
            Return (m_lFlags1 And eFlags1.DontSendToKPSOnStoreSend) <> 0
        End Get
    End Property

    Public ReadOnly Property PromptForName As Boolean
        Get
            ' Flags2 is decoded like Flags1: one And against a single bit, true when the result is
            ' non-zero.
            Return (m_lFlags2 And eFlags2.PromptForName) <> 0
        End Get
    End Property

    Public ReadOnly Property PromptForPhone As Boolean
        Get
            Return (m_lFlags2 And eFlags2.PromptForPhone) <> 0
        End Get
    End Property

    Public ReadOnly Property PromptForCollectionTime As Boolean
        Get
            Return (m_lFlags2 And eFlags2.PromptForCollectionTime) <> 0
        End Get
    End Property

    Public ReadOnly Property PromptForLoyaltyCard As Boolean
        Get
            Return (m_lFlags2 And eFlags2.PromptForLoyaltyCard) <> 0
        End Get
    End Property

    Public ReadOnly Property AllocateOrderNumber As Boolean
        Get
            ' Bit 16 of Flags2 is tested on its own, so the prompt bits below it do not affect it.
            Return (m_lFlags2 And eFlags2.AllocateOrderNumber) <> 0
        End Get
    End Property

    Public ReadOnly Property SendToTab As Boolean
        Get
            Return (m_lFlags2 And eFlags2.SendToTab) <> 0
        End Get
    End Property

    Public ReadOnly Property ProhibitTrackTransfer As Boolean
        Get
            Return (m_lFlags2 And eFlags2.ProhibitTrackTransfer) <> 0
        End Get
    End Property

    Public ReadOnly Property AdjustPreviousAreas As Boolean
        Get
            ' The highest named Flags2 bit (128); any higher bits are kept but never tested.
            Return (m_lFlags2 And eFlags2.AdjustPreviousAreas) <> 0
        End Get
    End Property

End Class
