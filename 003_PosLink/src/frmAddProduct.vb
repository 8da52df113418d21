' Shows a product picker popup listing each product's description, formatted unit size and cost,
' with an on-screen keyboard driving a filtered search on the description column. Double-clicking
' a row, pressing OK in the list or pressing the keyboard's Enter key all go through OnAdd. OnAdd
' builds a new order detail from the chosen product and lets the user edit it in
' frmEditOrderValue. It raises OnProductAdd only when that editor returns OK. The picker stays
' open after an add, so several products can be added before it is closed.
Imports EposDatabase
Imports CustomControl.RoundedListview
Imports CustomControl.OnScreenKeyboard
Imports EposDatabase.cStockTakingOrderDetail
Imports EposDatabase.cStockTakingProducts
Imports EposDatabase.cStockTakingTaxRates
Imports EposDatabase.cStockTakingUnits
Imports EposDatabase.cStockTakingDetail
Imports EposDatabase.cGlobalOptions

Public Class frmAddProduct
    Inherits frmPopupBase
    ''' <summary>
    ''' Raised once per confirmed add, carrying the new order detail and the product it was built
    ''' from.
    ''' </summary>
    Public Event OnProductAdd(ByVal sender As Object, ByVal e As AddProductEventArgs)
    Private m_rstStockTakingUnits As New EposDatabase.cStockTakingUnits
    Private m_rstStockTakingTaxRates As New EposDatabase.cStockTakingTaxRates

    ''' <summary>
    ''' True only between the keyboard's OnButton and AfterOnButton events, so it marks a key press
    ''' that is still being handled.
    ''' </summary>
    Private m_bOSKPress As Boolean

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs)
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs)
        CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Public Sub New(ByVal arrItems As ArrayList)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim rstUnits As New EposDatabase.cStockTakingUnits

        ' Add any initialization after the InitializeComponent() call.
        AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
        ' Column 1 holds the description, so SearchCol = 1 makes typed keyboard input filter by
        ' product name.
        lstItems.ItemPadding = 12
        lstItems.AddCol(1, 1, "XXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Product")
        lstItems.AddCol(2, 1, "XXXXXXXXXX", StringAlignment.Near, "Unit")
        lstItems.AddCol(3, 1, "XXXXX", StringAlignment.Near, "Cost")
        lstItems.ShowHeaders = True
        lstItems.SearchCol = 1

        ' Points keyboard input at the list instead of a text box, so key presses feed the list's
        ' filtered search.
        InputKeyboard1.FocusHandle = lstItems.Handle
        InputKeyboard1.FocusControl = lstItems
        Me.lstItems.UseFilteredSearch = True


        Dim objItem As RoundedListViewItem
        For Each objProduct As cProductRec In arrItems
            objItem = New RoundedListViewItem
            objItem.SetItem(1, 1, objProduct.m_szDescription)
            objItem.SetItem(2, 1, rstUnits.FormatUnit(objProduct.m_dSKSize, objProduct.m_szSKUnit, ""))
            objItem.SetItem(3, 1, objProduct.m_dProdCost)
            ' Keeps the product record on the row so OnAdd can recover it from whichever row is
            ' chosen.
            objItem.ItemData = objProduct
            lstItems.AddItem(objItem)
        Next

        lstItems.SizeToCols(1)

    End Sub
    Private Sub lstItems_OnCancelPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs) Handles lstItems.OnCancelPressed
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub InputKeyboard1_AfterOnButton(sender As Object, e As OnButtonEventArgs) Handles InputKeyboard1.AfterOnButton
        m_bOSKPress = False
    End Sub

    Private Sub InputKeyboard1_OnButton(sender As Object, e As OnButtonEventArgs) Handles InputKeyboard1.OnButton
        m_bOSKPress = True
    End Sub

    ''' <summary>
    ''' Payload for OnProductAdd; both values are fixed at construction and exposed read-only.
    ''' </summary>
    Public Class AddProductEventArgs
        Inherits EventArgs
        Private m_objItem As cStockTakingOrderDetail.cOrderDetRec
        Private m_objProd As cStockTakingProducts.cProductRec
        Public ReadOnly Property Item() As cStockTakingOrderDetail.cOrderDetRec
            Get
                Return m_objItem
            End Get
        End Property
        Public ReadOnly Property Product() As cStockTakingProducts.cProductRec
            Get
                Return m_objProd
            End Get
        End Property

        Public Sub New(ByVal objItem As cStockTakingOrderDetail.cOrderDetRec, ByVal objProd As cStockTakingProducts.cProductRec)
            m_objItem = objItem
            m_objProd = objProd
        End Sub

    End Class

    ''' <summary>
    ''' Shared by all three selection paths; it does nothing when no row is selected or the row
    ''' carries no product.
    ''' </summary>
    Private Sub OnAdd(ByVal objItem As RoundedListViewItem)
        If Not objItem Is Nothing Then
            Dim objProd As cProductRec = objItem.ItemData
            If Not objProd Is Nothing Then
                Dim objOrderDet As New cOrderDetRec
                objOrderDet.InitFromProduct(objProd)
                Dim objEditOrderValue As New frmEditOrderValue(objOrderDet, objProd)
                objEditOrderValue.ShowDialog(Me)
                ' The result is read before Dispose so that releasing the editor cannot affect the
                ' outcome check.
                Dim dlgResult As System.Windows.Forms.DialogResult = objEditOrderValue.DialogResult
                objEditOrderValue.Dispose()

                ' Cancelling the editor discards the order detail without raising an event, and
                ' the picker remains open.
                If dlgResult = System.Windows.Forms.DialogResult.OK Then
                    RaiseEvent OnProductAdd(Me, New AddProductEventArgs(objOrderDet, objProd))
                End If
            End If
        End If
    End Sub

    Private Sub lstItems_OnItemDoubleClicked(sender As Object, e As RoundedListviewEventArgs) Handles lstItems.OnItemDoubleClicked
        OnAdd(e.Item)
    End Sub

    Private Sub lstItems_OnOkPressed(sender As Object, e As RoundedListviewEventArgs) Handles lstItems.OnOkPressed
        OnAdd(e.Item)
    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(sender As Object, e As OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        ' Enter on the keyboard acts on the list's current selection, which may be Nothing; OnAdd
        ' then ignores it.
        Dim objProd As RoundedListViewItem = lstItems.SelectedItem()
        OnAdd(objProd)

    End Sub

End Class
