' Shows the transaction history in lstGuests, filled by cTransHistory.InitListView using the show
' mode and application path given to the constructor, and returns the row the operator picks. OK
' and double-click both store e.Item in SelectedItem and close the form with OK, while Cancel
' clears SelectedItem and closes with Cancel.
Imports CustomControl
Imports EposDatabase

Public Class frmSelectTransaction

    Private m_SelectedItem As RoundedListview.RoundedListViewItem = Nothing
    Private m_eShowMode As cTransHistory.eShowItems = 0

    Public ReadOnly Property SelectedItem() As RoundedListview.RoundedListViewItem
        Get
            Return m_SelectedItem
        End Get
    End Property

    Public Sub New(ByVal showItems As cTransHistory.eShowItems, ByVal szAppPath As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_eShowMode = showItems

        Me.Title = cUsrTxt.Txt("Select Transaction")
        ' The form closes itself after the dialog timeout set in the global options.
        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Dim trans As New cTransHistory
        trans.InitListView(Me.lstGuests, m_eShowMode, szAppPath)

    End Sub


    Private Sub lstGuests_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstGuests.OnCancelPressed
        m_SelectedItem = Nothing
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub lstGuests_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstGuests.OnItemDoubleClicked
        m_SelectedItem = e.Item
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub lstGuests_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstGuests.OnOkPressed
        ' e.Item is not checked here, so an OK result can still come with SelectedItem set to
        ' Nothing.
        m_SelectedItem = e.Item
        CloseForm(DialogResult.OK)
    End Sub

End Class
