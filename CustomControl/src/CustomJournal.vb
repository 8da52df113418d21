Public Class CustomJournal
    Inherits UserControl
    Public Enum eJournalMode
        eJournalModeText
        xAuditRoll
        Normal
        eSale
        Main
        eCheckPrint
    End Enum

    Public Enum eLineTypes
        eitemLine
        eTotalLine
        ePlu
        MOP
        ALTTOTAL
        ltPepperCustomer
        ltLoyaltyCard
        ltNewPrice
        eitem
    End Enum

    Public Enum eTransType
        eNoTransaction
        Normal
        Sale
    End Enum

    Public Enum enumFormat
        eImagesBackColourOnTotals
        Detailed
        eFontFormat
    End Enum

    Public Class CJournalItem
        Public Enum eJournalLineType
            eStandardFont
            TransLine
        End Enum

        Public Class cItem
            Public Property Qty As Object
            Public Property Value As Object
        End Class

        Public Property HiLighted As Object
        Public Property ItemHeld As Boolean
        Public Property SentToKPKV As Object
    End Class

    Public Class CustomJournalEventArgs
        Inherits EventArgs
        Public Property JournalItem As CJournalItem
        Public Property Redraw As Boolean
    End Class

    Public Class cKeyPressEventArgs
        Inherits EventArgs
        Public Property ItemData As Object
    End Class

    Public Class cTransactionChangeEventArgs
        Inherits EventArgs
        Public Property NextItem As Boolean
    End Class

    Public Event OnJournalAreaPressed(ByVal sender As Object, ByVal e As CustomJournalEventArgs)
    Public Event OnJournalItemClicked(ByVal sender As Object, ByVal e As CustomJournalEventArgs)
    Public Event OnJournalItemDoubleClicked(ByVal sender As Object, ByVal e As CustomJournalEventArgs)
    Public Event OnJournalScroll(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnTransactionChange(ByVal sender As Object, ByVal e As cTransactionChangeEventArgs)

    Public Property AltSubTotalCurrencyString As String
    Public Property AltSubTotalExchRate As Double
    Public Property BackGroundColour As Color
    Public Property BillText As String
    Public Property BorderGap As Integer
    Public Property ChangeCurrencySymbol As String
    Public Property CHANGEText As String
    Public Property CoversText As String
    Public Property EnableRaisingEvents As Boolean
    Public Property EngineerModeText As String
    Public Property HeaderBackColour As Color
    Public Property HeaderFontName As String
    Public Property HeaderFontSize As Single
    Public Property HeaderFontStyle As FontStyle
    Public Property HeaderSize As Integer
    Public Property HeaderTextColour As Color
    Public Property HideRunningTotals As Boolean
    Public Property IsHandHeld As Boolean
    Public Property ItemSpace As Integer
    Public Property JournalFormat As enumFormat
    Public Property JournalHilightColour As Object
    Public Property JournalTextColour As Color
    Public Property KioskMode As Boolean
    Public Property LocalModeText As String
    Public Property Mode As eJournalMode
    Public Property ModeText As String
    Public Property MultiSelectMode As Boolean
    Public Property NoTransactionText As String
    Public Property SeatingArea As String
    Public Property SelectionSelectsCondiments As Boolean
    Public Property SentToKPColour As Object
    Public Property SHORTText As String
    Public Property ShowAdjustedTimes As Boolean
    Public Property ShowAltSubTotal As Boolean
    Public Property ShowScrollKeys As Boolean
    Public Property ShowSubTotal As Boolean
    Public Property ShowTransactionSelector As Boolean
    Public Property SideInfoWidth As Integer
    Public Property SubTotal As Double
    Public Property SubTotalAsChange As Boolean
    Public Property SubTotalCurrencyString As String
    Public Property SubTotalFontSize As Single
    Public Property SubTotalIsShortMedia As Boolean
    Public Property SuspendUpdate As Boolean
    Public Property TableText As String
    Public Property TabText As String
    Public Property Training As Boolean
    Public Property TrainingTransactionText As String
    Public Property TransactionName As String
    Public Property TransactionOffsetNo As Long
    Public Property TransactionType As eTransType
End Class
