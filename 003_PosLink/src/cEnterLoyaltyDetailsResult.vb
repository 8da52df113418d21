''' <summary>
''' Carries the outcome of entering loyalty details: an error flag, message text and dialog title,
''' flags for showing text on success and for a confirmation already shown, plus the card lookup
''' result, customer item, card, customer, balance, location and brand values.
''' </summary>
Public Class cEnterLoyaltyDetailsResult
    Public m_objLoyDetails As EposDatabase.cTransactionItems.cLoyaltyInfo
    Public m_bError As Boolean
    Public m_szText As String = String.Empty
    Public m_szMsgBoxTitleText As String = String.Empty
    Public m_bShowTextIfOKResult As Boolean
    Public m_bConfirmationShown As Boolean
    Public m_objCardDetails As cPosLinkLoyaltyRequests.GetCardDetailsResult
    Public m_objCustomer As EposDatabase.cTransItem

    Public m_szCardNo As String = ""
    Public m_szCardNoHash As String = ""
    Public m_szExternalId As String = ""
    Public m_szExternalSource As String = ""
    Public m_lCustomerNo As Long = 0
    Public m_lPointsBalance As Long
    Public m_dCashBalance As Decimal
    Public m_szName As String = ""
    Public m_lLocationID As Long = 0
    Public m_lBrandId As Long = 0
End Class
