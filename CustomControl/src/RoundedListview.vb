Public Class RoundedListview
    Inherits UserControl
    Public Enum eColType
        eEntry
        SpinButton
        NumberCol
        eNormal
        eFonticBox
    End Enum

    Public Class RoundedListViewItem
        Public Enum eSortOrder
            Ascending
            eDateLongTime
            eAscending
        End Enum

        Public Property AreaID As Object
        Public Property arrPrintDocLines As Object
        Public Property bAskToPrint As Boolean
        Public Property BookingRef As Object
        Public Property bShowTextIfOKResult As Boolean
        Public Property CardBalance As Object
        Public Property CardExpireDate As Object
        Public Property CardNo As String
        Public Property CardPointsUsed As Object
        Public Property CashLessTransGUID As Object
        Public Property ClerkDescription As Object
        Public Property Covers As Object
        Public Property dBalance As Object
        Public Property DisableItemToggle As Boolean
        Public Property dIssuedValue As Object
        Public Property dtValidFrom As Object
        Public Property dtValidTo As Object
        Public Property eGiftType As Object
        Public Property FlashLine As Boolean
        Public Property GivexReplyData As Object
        Public Property iPrintType As Integer
        Public Property iRetCode As Object
        Public Property ItemData As Integer
        Public Property ItemData2 As String
        Public Property ItemData3 As Object
        Public Property LastBillPrintTime As Object
        Public Property LastChecksum As Object
        Public Property LastTopUpValue As Object
        Public m_bCancel As Boolean
        Public m_bCancelPressed As Boolean
        Public m_bCardEnabled As Boolean
        Public m_bContinue As Boolean
        Public m_bCustomerPrinted As Boolean
        Public m_bDialogShown As Boolean
        Public m_bError As Boolean
        Public m_bIgnorePLU As Boolean
        Public m_bMakeFormFocus As Boolean
        Public m_bManualCardEntry As Boolean
        Public m_bManualEntry As Boolean
        Public m_bMerchantPrinted As Boolean
        Public m_bOK As Boolean
        Public m_bSelected As Boolean
        Public m_bShowTextIfOKResult As Boolean
        Public m_dBalance As Double
        Public m_dCardBalance As Double
        Public m_dCashBalance As Double
        Public m_dCashUsed As Double
        Public m_dCreditLimit As Double
        Public m_dIncreateLimitVal As Double
        Public m_dLastTopupValue As Integer
        Public m_dNewBalance As Integer
        Public m_dNewCashBalance As Double
        Public m_dNewVal As Double
        Public m_dOpeningBalance As Double
        Public m_dPluPrice As Double
        Public m_dtAuthDateTime As Date
        Public m_dtCardExpired As Date
        Public m_dtCardIssued As Date
        Public m_dtExpireDate As Date
        Public m_dValue As Double
        Public m_eCommsMode As Object
        Public m_eEFTType As Object
        Public m_eErrorCode As Object
        Public m_eImagePos As Object
        Public m_eReaderType As Object
        Public m_eStatus As Object
        Public m_eTrackType As Object
        Public m_iButton As Integer
        Public m_iErrorCode As Integer
        Public m_iEventModuleID As Integer
        Public m_iModifierNo As Integer
        Public m_iPersonID As Integer
        Public m_iPointsUsed As Integer
        Public m_iProfileID As Integer
        Public m_iRequestType As Integer
        Public m_iRetCode As Integer
        Public m_iRoomsExtraPrinter As Integer
        Public m_lBrandId As Long
        Public m_lClerkUsed As Long
        Public m_lCustomerNo As Long
        Public m_lErrorCode As Integer
        Public m_lHotelID As Long
        Public m_lLocationID As Long
        Public m_lOffset As Long
        Public m_lPoints As Long
        Public m_lPointsBalance As Long
        Public m_lReservationID As Long
        Public m_lRoomsSiteIdOffset As Long
        Public m_lSchemeNo As Long
        Public m_lSwapMedia As Long
        Public m_lTrackOffset As Long
        Public m_lTransID As Long
        Public m_objClerkSecurity As Object
        Public m_objCustomer As Object
        Public m_objEFTDeviceUsed As Object
        Public m_objImage As Object
        Public m_objLokeCustomer As Object
        Public m_objMediaRec As Object
        Public m_objOriginalTrans As Object
        Public m_objPaymentItem As Object
        Public m_objPepperCustomer As Object
        Public m_objPepperTab As Object
        Public m_objPlayTechNeonTab As Object
        Public m_objRoomSiteDetailsRec As Object
        Public m_objSelItem As Object
        Public m_objServiceRes As Object
        Public m_objTransItem As Object
        Public m_objUpselPluRec As Object
        Public m_szAreaID As String
        Public m_szAuthCode As String
        Public m_szBookingRef As String
        Public m_szCardIssueCode As String
        Public m_szCardIssueCodeDesc As String
        Public m_szCardNo As String
        Public m_szCardNoHash As String
        Public m_szCardNumberHash As String
        Public m_szCardRedeemedOn As String
        Public m_szCardToken As String
        Public m_szCardType As String
        Public m_szCode As String
        Public m_szDescription As String
        Public m_szEFTCurrencyCode As String
        Public m_szEmailAddress As String
        Public m_szError As String
        Public m_szExternalId As String
        Public m_szExternalSource As String
        Public m_szFolioID As String
        Public m_szGuestName As String
        Public m_szInquiryInformation As String
        Public m_szJournalText As String
        Public m_szJSON As String
        Public m_szLinkedReference As String
        Public m_szLocationID As String
        Public m_szMsgBoxTitleText As String
        Public m_szName As String
        Public m_szPepperLocationId As String
        Public m_szPhoto As String
        Public m_szRef As String
        Public m_szReference As String
        Public m_szRoomNo As String
        Public m_szSiteID As String
        Public m_szStringData1 As String
        Public m_szSurname As String
        Public m_szText As String
        Public m_szTransRef As String
        Public m_szUserName As String
        Public Property OnLineCode As Object
        Public Property OrderID As Object
        Public Property OriginalToggleState As Object
        Public Property PassCode As Object
        Public Property PassPhrase As Object
        Public Property PrinterGroupKVLineNo As Object
        Public Property ResCheckID As Object
        Public Property ResState As Object
        Public Property ResType As Object
        Public Property Result As Object
        Public Property RoomNo As Object
        Public Property SelectAllItem As Boolean
        Public Property SiteID As Object
        Public Property StringData1 As Object
        Public Property szCardNo As String
        Public Property szError As String
        Public Property szJournalText As String
        Public Property szMsgBoxTitleText As String
        Public Property szText As String
        Public Property ToggleState As Boolean
        Public Property TransactionRef As Object
        Public Property Width As Object
    End Class

    Public Class RoundedListViewSortArgs
        Inherits EventArgs
        Public Property SortCol As Integer
        Public Property SortOrder As RoundedListViewItem.eSortOrder
    End Class

    Public Class RoundedListviewEventArgs
        Inherits EventArgs
        Public Property Item As RoundedListViewItem
        Public Property ColSelected As Integer
        Public Property NewValue As String
        Public Property Cancel As Boolean
    End Class

    Public Event ItemClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnButton(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnCancelPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemDoubleClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemQtyChanged(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemSelChanged(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnOkPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnSort(ByVal sender As Object, ByVal e As RoundedListViewSortArgs)
    Public Event SearchCharsChanged(ByVal sender As Object, ByVal e As String)

    Public Property AllowHilightItem As Boolean
    Public Property AllowSort As Boolean
    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonTheme As fsButton.Themes
    Public Property CancelButtonText As String
    Public Property ClearBufferDelay As Integer
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property DisableDoubleClick As Boolean
    Public Property EnableKineticScroll As Boolean
    Public Property HeaderHeight As Integer
    Public Property HilightBackColour As Color
    Public Property HilightForeColour As Color
    Public Property ItemPadding As Integer
    Public Property MultiSelectMode As Boolean
    Public Property MultiToggleMode As Boolean
    Public Property NoRecordsText As String
    Public Property OKButtonText As String
    Public Property ResizeColNo As Integer
    Public Property SearchCol As Integer
    Public Property SelectedIndex As Integer
    Public Property ShowFooters As Boolean
    Public Property ShowHeaders As Boolean
    Public Property ShowOkCancelKeys As Boolean
    Public Property ShowScrollKeys As Boolean
    Public Property TopIndex As Long
    Public Property UseFilteredSearch As Boolean
    Public Property WantGraphicToggle As Boolean
End Class
