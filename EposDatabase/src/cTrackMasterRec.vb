Public Class cTrackMasterRec

    Public m_bEngineer As Boolean
    Public m_bLocal As Boolean
    Public m_bSaleSuspend As Boolean
    Public m_bSentFromMaster As Boolean
    Public m_bTraining As Boolean
    Public m_dSubTotal As Double
    Public m_dtTimeBillPrinted As Date
    Public m_dtTimeLastStored As Date
    Public m_dtTimeOpened As Date
    Public m_iCourseStatus As Integer
    Public m_iEFTLockedByECR As Integer
    Public m_iLastEcrStored As Integer
    Public m_iOnEcr As Integer
    Public m_lBillNo As Long
    Public m_lClerkLastUsed As Long
    Public m_lCovers As Long
    Public m_lFirstClerkSoldItem As Long
    Public m_lID As Long
    Public m_lLocation As Long
    Public m_lLockedToClerk As Long
    Public m_szFileName As String
    Public m_szSeatsAssigned As String

End Class
