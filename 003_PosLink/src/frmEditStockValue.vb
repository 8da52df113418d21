''' <summary>
''' Edits the counted quantities of one stock taking item; OK leaves them in the record passed in.
''' </summary>
Partial Public Class frmEditStockValue
    Private m_objRec As EposDatabase.cStockTakingItemRec

    Public Sub New(ByRef objRec As EposDatabase.cStockTakingItemRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objRec = objRec

        ' Each count is labelled with its unit, as the count sheet shows it.
        Dim objUnits As New EposDatabase.cStockTakingUnits
        If Not String.IsNullOrEmpty(m_objRec.m_szDescription) Then Title = m_objRec.m_szDescription
        lblSKCount.Text = objUnits.FormatUnit(m_objRec.SKSize, m_objRec.SKUnitName, EposDatabase.cUsrTxt.Txt("Stock Units")) & ":"
        lblRUCount.Text = objUnits.FormatUnit(m_objRec.RUSize, m_objRec.RUUnitName, EposDatabase.cUsrTxt.Txt("Retail Units")) & ":"
        txtSKCount.Text = m_objRec.SKCountQty.ToString("0.00")
        txtRUCount.Text = m_objRec.RUCountQty.ToString("0.00")
    End Sub

    Private Sub frmEditStockValue_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Both counts go into the record; Cancel leaves it as it was.
    ''' </summary>
    Private Sub frmEditStockValue_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        m_objRec.SKCountQty = txtSKCount.DoubleValue
        m_objRec.RUCountQty = txtRUCount.DoubleValue
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub
End Class
