''' <summary>
''' Collects what a stock taking entry needs (category, location, supplier, note number) before the
''' entry form for the module opens.
''' </summary>
Partial Public Class frmGetStockTakingUpdates
    Private m_iModule As Integer
    Private m_lCategory As Long = 0
    Private m_szLocationCode As String = String.Empty
    Private m_szSupplierCode As String = String.Empty
    Private m_szNoteNumber As String = String.Empty

    Public Sub New(ByVal iModule As Integer, ByVal szLocation As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_iModule = iModule
        If szLocation IsNot Nothing Then m_szLocationCode = szLocation

        ' The module asks only for what its entry form needs: a count its category, a delivery its
        ' supplier and note number, a transfer its note number; every one its location.
        Dim objLocations As New EposDatabase.cStockTakingLocations
        objLocations.InitCombo(comLocation, String.Empty)
        comLocation.SelectedItemData = m_szLocationCode
        Dim bCount As Boolean = (m_iModule = EposDatabase.FunctionFlags.cStockTaking.eStockTakingType.eStockCount)
        Dim bDelivery As Boolean = (m_iModule = EposDatabase.FunctionFlags.cStockTaking.eStockTakingType.eDelivery)
        lblCategory.Visible = bCount
        txtCategory.Visible = bCount
        lblSupplier.Visible = bDelivery
        txtSupplier.Visible = bDelivery
        lblNoteNumber.Visible = Not bCount
        txtNoteNumber.Visible = Not bCount
    End Sub

    Private Sub frmGetStockTakingUpdates_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' The choices are kept for the caller, who checks that its module has what it needs.
    ''' </summary>
    Private Sub frmGetStockTakingUpdates_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        If comLocation.SelectedItemData IsNot Nothing Then m_szLocationCode = CStr(comLocation.SelectedItemData)
        m_lCategory = EposDatabase.cUtilities.StringToLong(txtCategory.Text)
        m_szSupplierCode = txtSupplier.Text
        m_szNoteNumber = txtNoteNumber.Text
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Public ReadOnly Property Category() As Long
        Get
            Return m_lCategory
        End Get
    End Property

    Public ReadOnly Property LocationCode() As String
        Get
            Return m_szLocationCode
        End Get
    End Property

    Public ReadOnly Property SupplierCode() As String
        Get
            Return m_szSupplierCode
        End Get
    End Property

    Public ReadOnly Property NoteNumber() As String
        Get
            Return m_szNoteNumber
        End Get
    End Property
End Class
