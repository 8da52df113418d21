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

        Title = EposDatabase.cUsrTxt.Txt("Ticket Info") & " " & m_lTrackingOffset
        lstOrders.AddCol(1, 1, "XX:XX:XX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Time"))
        lstOrders.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Order"))
        lstOrders.AddCol(3, 1, "XXXXXXXXXXXXXXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Status"))
        lstOrders.ItemPadding = 10

        ' A failed request shows its error where the orders would be.
        If m_objOrders Is Nothing OrElse m_objOrders.m_arrOrders Is Nothing Then
            If m_objOrders IsNot Nothing Then lstOrders.NoRecordsText = m_objOrders.m_szError
            Exit Sub
        End If
        ' Each ticket is a row (its time, bill or order number and status), then a row a line.
        For Each objOrder As cKVDocument.cKVDocHeadRec In m_objOrders.m_arrOrders
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            objItem.SetItem(1, 1, objOrder.TicketArivalTimeString)
            objItem.SetItem(2, 1, If(objOrder.m_lBillNo > 0, objOrder.m_lBillNo, objOrder.m_lOrderNo))
            Select Case objOrder.m_eOrderStatus
                Case cKVDocument.cKVDocHeadRec.eOrderStatus.eInPreparation
                    objItem.SetItem(3, 1, EposDatabase.cUsrTxt.Txt("In Preparation"))
                Case cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect
                    objItem.SetItem(3, 1, EposDatabase.cUsrTxt.Txt("Ready To Collect"))
                Case cKVDocument.cKVDocHeadRec.eOrderStatus.eCollected
                    objItem.SetItem(3, 1, EposDatabase.cUsrTxt.Txt("Collected"))
            End Select
            objItem.SetRowBold(1, True)
            lstOrders.AddItem(objItem)
            For Each objLine As cKVDocument.cKVDocDetRec In objOrder.GetLines()
                Dim objLineItem As New CustomControl.RoundedListview.RoundedListViewItem
                objLineItem.SetItem(2, 1, objLine.m_dQty & " " & objLine.m_szColText2)
                lstOrders.AddItem(objLineItem)
            Next
        Next
    End Sub

    Private Sub frmKVTicketInfo_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub
End Class
