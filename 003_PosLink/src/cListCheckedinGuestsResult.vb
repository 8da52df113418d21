''' <summary>
''' Carries the outcome of a checked-in guest lookup: error flag and text, and guest codes and
''' names. It also holds order and location IDs, optional records from several external requests,
''' the balance, points, photo, and whether the user cancelled.
''' </summary>
Public Class cListCheckedinGuestsResult
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_szCode As String = String.Empty
    Public m_szUserName As String = String.Empty
    Public m_objPepperTab As cPepperRequests.cPepperCheckinRec = Nothing
    Public m_objLokeCustomer As cLokeRequests.cCustomerRec = Nothing
    Public m_szOrderID As String = String.Empty
    Public m_szLocationID As String = String.Empty
    Public m_objLoyRet As cEnterLoyaltyDetailsResult = Nothing
    Public m_objPlayTechNeonTab As cPlaytechNeonRequests.CustomerData = Nothing
    Public m_dBalance As Double
    Public m_lPoints As Long
    Public m_szPhoto As String = String.Empty
    Public m_bCancelPressed As Boolean
End Class
