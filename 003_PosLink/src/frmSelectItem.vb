''' <summary>
''' Pop-up list of items (number and description) to pick one from, with optional numeric keyboard.
''' </summary>
Partial Public Class frmSelectItem
    Private m_bPopupNumericKeyboard As Boolean
    Private m_colBackGround1 As Color
    Private m_colBackGround2 As Color
    Private m_szCol1Header As String
    Private m_szCol2Header As String
    Private m_colTitleColour As Color

    Public Sub New(ByVal bPopupNumericKeyboard As Boolean, ByVal colBackGround1 As Color, ByVal colBackGround2 As Color, ByVal szCol1Header As String, ByVal szCol2Header As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bPopupNumericKeyboard = bPopupNumericKeyboard
        m_colBackGround1 = colBackGround1
        m_colBackGround2 = colBackGround2
        m_szCol1Header = szCol1Header
        m_szCol2Header = szCol2Header

        ' The two columns carry the headers given; the number column is searched as it is typed.
        RoundedListview1.AddCol(1, 1, "XXXXXXXX", StringAlignment.Near, m_szCol1Header)
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, m_szCol2Header)
        RoundedListview1.ShowHeaders = True
        RoundedListview1.BackGroundColour = m_colBackGround1
        RoundedListview1.SearchCol = 1
        If gblOptions.cThisECR IsNot Nothing Then RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eFlgNoSound)
    End Sub

    Public Property TitleColour() As Color
        Get
            Return m_colTitleColour
        End Get
        Set(ByVal value As Color)
            m_colTitleColour = value
        End Set
    End Property

    ''' <summary>
    ''' Adds an item: its number, its description and the data it gives back when picked.
    ''' </summary>
    Public Sub AddItem(ByVal lNo As Long, ByVal szDescription As String, ByVal objItemData As Object)
        Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
        objItem.SetItem(1, 1, lNo)
        objItem.SetItem(2, 1, szDescription)
        objItem.ItemData = objItemData
        RoundedListview1.AddItem(objItem)
    End Sub

    ''' <summary>
    ''' Selects the item that carries objItemData; False when none does.
    ''' </summary>
    Public Function SelectItemFromItemData(ByVal objItemData As Object) As Boolean
        Return RoundedListview1.SelectItemFromItemData(objItemData)
    End Function

    ''' <summary>
    ''' The item picked, Nothing when none is.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
    End Property

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If e.Item IsNot Nothing Then CloseForm(DialogResult.OK)
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub
End Class
