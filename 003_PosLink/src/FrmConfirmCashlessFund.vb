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

        ' The funds are the card holder's, named in the title.
        Dim objCardHolder As SoapApis.CashLessReference.cCashLessCustomerRec = TryCast(m_objCustomer, SoapApis.CashLessReference.cCashLessCustomerRec)
        Title = EposDatabase.cUsrTxt.Txt("Select Fund")
        If objCardHolder IsNot Nothing Then
            Title = Title & " - " & EposDatabase.cUtilities.FormatName(String.Empty, objCardHolder.m_szForeName, objCardHolder.m_szSurName)
        End If
    End Sub
End Class
