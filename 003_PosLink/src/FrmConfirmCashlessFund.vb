''' <summary>
''' Lists a cashless customer's funds to choose one from. The list, its columns and SelectedItem come
''' from frmListSelection.
''' </summary>
Partial Public Class FrmConfirmCashlessFund
    Private m_objCustomer As Object

    Public Sub New(ByVal objCustomer As Object)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Callers that want the dialog to close by itself set AutoCloseTimeOut.
        AutoCloseTimeOut = 0
        m_objCustomer = objCustomer
    End Sub
End Class
