''' <summary>The payments taken against web orders on this till (WebOrdersPayments table).</summary>
Public Class cWebOrdersPayments
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WebOrdersPayments")
    End Sub

    ''' <summary>Adds a payment of a media against an order.</summary>
    Public Function AddPayment(ByVal lOrderNo As Long, ByVal lCustomerID As Long, ByVal lMediaNo As Long, ByVal dValue As Double) As Boolean
        AddNew()
        SetFields("OrderNo", lOrderNo)
        SetFields("Customer", lCustomerID)
        SetFields("MediaNo", lMediaNo)
        SetFields("Takings", dValue)
        Dim bOK As Boolean = Update()
        Close()
        Return bOK
    End Function

End Class
