Public Class RoundedListview
    Inherits UserControl
    Public Enum eColType
        eEntry
        SpinButton
        NumberCol
        eNormal
        eFonticBox
    End Enum

    Public Class RoundedListViewItem
        Public Enum eSortOrder
            Ascending
            eDateLongTime
            eAscending
        End Enum

        Public Property DisableItemToggle As Boolean
        Public Property FlashLine As Boolean
        Public Property ItemData As Object
        Public Property ItemData2 As Object
        Public Property ItemData3 As Object
        Public Property OriginalToggleState As Object
        Public Property SelectAllItem As Boolean
        Public Property ToggleState As Boolean
    End Class

    Public Class RoundedListViewSortArgs
        Inherits EventArgs
        Public Property SortCol As Integer
        Public Property SortOrder As RoundedListViewItem.eSortOrder
    End Class

    Public Class RoundedListviewEventArgs
        Inherits EventArgs
        Public Property Item As RoundedListViewItem
        Public Property ColSelected As Integer
        Public Property NewValue As String
        Public Property Cancel As Boolean
    End Class

    Public Event ItemClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnButton(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnCancelPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemDoubleClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemQtyChanged(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemSelChanged(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnOkPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnSort(ByVal sender As Object, ByVal e As RoundedListViewSortArgs)
    Public Event SearchCharsChanged(ByVal sender As Object, ByVal e As String)

    Public Property AllowHilightItem As Boolean
    Public Property AllowSort As Boolean
    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonTheme As fsButton.Themes
    Public Property CancelButtonText As String
    Public Property ClearBufferDelay As Integer
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property DisableDoubleClick As Boolean
    Public Property EnableKineticScroll As Boolean
    Public Property HeaderHeight As Integer
    Public Property HilightBackColour As Color
    Public Property HilightForeColour As Color
    Public Property ItemPadding As Integer
    Public Property MultiSelectMode As Boolean
    Public Property MultiToggleMode As Boolean
    Public Property NoRecordsText As String
    Public Property OKButtonText As String
    Public Property ResizeColNo As Integer
    Public Property SearchCol As Integer
    Public Property SelectedIndex As Integer
    Public Property ShowFooters As Boolean
    Public Property ShowHeaders As Boolean
    Public Property ShowOkCancelKeys As Boolean
    Public Property ShowScrollKeys As Boolean
    Public Property TopIndex As Long
    Public Property UseFilteredSearch As Boolean
    Public Property WantGraphicToggle As Boolean
End Class
