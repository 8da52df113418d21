''' <summary>
''' Shows the kitchen video tickets of one table or tab, as GetKVOrders returned them.
''' </summary>
Partial Public Class frmKVTicketInfo
    Private m_lTrackingOffset As Long
    Private m_eTrackType As EposDatabase.cTransaction.eTrackType
    Private m_objOrders As cKVDocument.cGetKVOrdersResult

    Public Sub New(ByVal lTrackingOffset As Long, ByVal eTrackType As EposDatabase.cTransaction.eTrackType, ByVal objOrders As cKVDocument.cGetKVOrdersResult)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_lTrackingOffset = lTrackingOffset
        m_eTrackType = eTrackType
        m_objOrders = objOrders
    End Sub
End Class
