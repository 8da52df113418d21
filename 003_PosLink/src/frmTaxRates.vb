' Edits one tax-rate record, keyed by TaxNo equal to the current offset, in a form whose
' record-navigation state and button events come from its base form. LoadRecord finds the row and
' fills the controls. SaveRecord writes the controls back, editing a found row or adding a new
' one. DeleteRecord removes matching rows and their cache entry. All three use m_lCurrentOffset,
' which LoadRecord sets, so a load must come before a save or delete.
Option Strict On
Option Explicit On

Imports EposDatabase
Public Class frmTaxRates
    ''' <summary>
    ''' One recordset is shared by load, save and delete; LoadRecord and SaveRecord close it after
    ''' use.
    ''' </summary>
    Private m_rstTaxRates As New cTaxRates
    Public Overrides Function DeleteRecord() As Boolean
        ' The cache entry is removed whether or not the delete succeeded, and only the delete
        ' result is returned.
        Dim b As Boolean = m_rstTaxRates.DeleteALL("TaxNo = " & CStr(m_lCurrentOffset))
        m_rstTaxRates.RemoveCacheRec(CStr(m_lCurrentOffset))
        Return b
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An existing row is edited in place; otherwise a new row is added, and only then is TaxNo
        ' set. For example, offset 3 with no row gives a new row with TaxNo 3.
        If m_rstTaxRates.Find("TaxNo = " & CStr(m_lCurrentOffset), False) Then
            m_rstTaxRates.Edit()
        Else
            m_rstTaxRates.AddNew()
            m_rstTaxRates.SetFields("TaxNo", m_lCurrentOffset)
        End If
        m_rstTaxRates.SetFields("TaxRate", txtRate.DoubleValue)
        m_rstTaxRates.SetFields("Description", txtDescription.Text)
        m_rstTaxRates.SetFields("ShiftTaxRate1", txtShiftedRate1.DoubleValue)
        m_rstTaxRates.SetFields("ShiftTaxRate2", txtShiftedRate2.DoubleValue)
        m_rstTaxRates.SetFields("ShiftTaxRate3", txtShiftedRate3.DoubleValue)
        m_rstTaxRates.SetFields("ShiftTaxRate4", txtShiftedRate4.DoubleValue)
        m_rstTaxRates.SetFields("MinVal", txtMinVal.DoubleValue)
        ' Stores the selected entry's ItemData, which is 0 for <<NONE>>.
        m_rstTaxRates.SetFields("RoundMethod", comRoundMethod.SelectedItemData)
        m_rstTaxRates.SetFields("Flags1", FlagsControl1.Flag)
        m_rstTaxRates.Update()
        m_rstTaxRates.Close()
        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)
        If m_rstTaxRates.Find("TaxNo = " & CStr(m_lCurrentOffset), False) Then
            txtDescription.Text = m_rstTaxRates.StringValue("Description")
            txtRate.Text = CStr(m_rstTaxRates.DoubleValue("TaxRate"))
            txtShiftedRate1.Text = CStr(m_rstTaxRates.DoubleValue("ShiftTaxRate1"))
            txtShiftedRate2.Text = CStr(m_rstTaxRates.DoubleValue("ShiftTaxRate2"))
            txtShiftedRate3.Text = CStr(m_rstTaxRates.DoubleValue("ShiftTaxRate3"))
            txtShiftedRate4.Text = CStr(m_rstTaxRates.DoubleValue("ShiftTaxRate4"))
            txtMinVal.Text = CStr(m_rstTaxRates.DoubleValue("MinVal"))
            comRoundMethod.SelectedItemData = m_rstTaxRates.LongValue("RoundMethod")
            FlagsControl1.Flag = m_rstTaxRates.LongValue("Flags1")
            DELETEButtonVisible = True
        Else
            ' When no row exists, the text boxes keep their earlier values; only the delete button
            ' is hidden and rounding is reset to <<NONE>>.
            DELETEButtonVisible = False
            comRoundMethod.SelectedItemData = 0
        End If
        m_rstTaxRates.Close()
        Return True
    End Function

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        comRoundMethod.Items.Clear()
        ' Each entry's ItemData is the value saved to RoundMethod, so LoadRecord can reselect the
        ' entry by that value.
        Dim cNewItem As New CustomControl.ComboBoxExItem
        cNewItem.SetItem(1, "<<NONE>>")
        cNewItem.ItemData = 0
        comRoundMethod.Items.Add(cNewItem)

        cNewItem = New CustomControl.ComboBoxExItem
        cNewItem.SetItem(1, "5/4 Method")
        cNewItem.ItemData = EposDatabase.cTaxRatesRec.eRoundMethod.RoundTo5Cents
        comRoundMethod.Items.Add(cNewItem)

        cNewItem = New CustomControl.ComboBoxExItem
        cNewItem.SetItem(1, "Rounded Up")
        cNewItem.ItemData = EposDatabase.cTaxRatesRec.eRoundMethod.Roundup
        comRoundMethod.Items.Add(cNewItem)

        cNewItem = New CustomControl.ComboBoxExItem
        cNewItem.SetItem(1, "Discarded")
        cNewItem.ItemData = EposDatabase.cTaxRatesRec.eRoundMethod.Discard
        comRoundMethod.Items.Add(cNewItem)

        ' These labels name the flag positions held in the Flags1 value.
        FlagsControl1.ClearFlagDescriptions()
        FlagsControl1.SetFlagText(1, "Display On Till Journal")
        FlagsControl1.SetFlagText(2, "Display On Customer Receipt")
        FlagsControl1.SetFlagText(3, "Display On Customer Receipt If Not Zero")
    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' The Boolean result is discarded.
        Me.DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As System.Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Me.SaveRecord()
    End Sub
End Class
