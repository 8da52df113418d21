' Shows the available interval areas in a touch list and lets the user pick one. The constructor
' fills the list through cIntervalAreas.InitListView and keeps the count it returns for
' IntervalCount. Double-click or OK stores the chosen item and closes with OK, while Cancel clears
' it. After the form closes, SelectedItem, ItemData1 and ItemData2 all read from that stored item.
Option Strict Off
Option Explicit On

Public Class frmSelectInterval
    Public ReadOnly Property ItemData1() As Object
        Get
            ' Returns Nothing when no item was chosen, for example after Cancel, instead of
            ' failing on a missing item.
            If m_SelectedItem IsNot Nothing Then
                ItemData1 = m_SelectedItem.ItemData
            Else
                ItemData1 = Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ItemData2() As Object
        Get
            If m_SelectedItem IsNot Nothing Then
                ItemData2 = m_SelectedItem.ItemData2
            Else
                ItemData2 = Nothing
            End If
        End Get
    End Property


    Dim m_SelectedItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
    Public ReadOnly Property SelectedItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            SelectedItem = m_SelectedItem
        End Get
    End Property

    Dim m_rstIntervals As New EposDatabase.cIntervalAreas
    Dim m_iIntervals As Integer = 0

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Title = EposDatabase.cUsrTxt.Txt("Select Interval")
        lstIntervals.ItemPadding = 18

        If gblOptions.cThisECR IsNot Nothing Then
            lstIntervals.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.SCR_BEEP_DISABLED)
        End If

        m_iIntervals = m_rstIntervals.InitListView(lstIntervals)

    End Sub

    Public ReadOnly Property IntervalCount() As Integer
        Get
            IntervalCount = m_iIntervals
        End Get
    End Property

    Private Sub lstIntervals_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstIntervals.OnCancelPressed
        m_SelectedItem = Nothing
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub lstGuests_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstIntervals.OnItemDoubleClicked
        ' Double-click takes the item from the event rather than from the list's current
        ' selection.
        m_SelectedItem = e.Item
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub lstIntervals_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstIntervals.OnOkPressed
        ' OK uses whatever the list has selected, which can be Nothing. The form can then close
        ' with OK yet leave SelectedItem and both ItemData values as Nothing.
        m_SelectedItem = lstIntervals.SelectedItem
        CloseForm(DialogResult.OK)
    End Sub
End Class
