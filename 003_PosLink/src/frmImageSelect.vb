' Builds a picker of the images found in the PluNotes folder under the configured image folders,
' showing each as a thumbnail beside its file name. The constructor fills the list, and nothing is
' listed if the file lookup returns Nothing. Pressing OK or double-clicking an item puts that
' item's file name in ReturnString and closes the form with OK. Cancel closes it with Cancel.
Imports System.IO
Imports EposDatabase

Public Class frmImageSelect

    Private Sub frmSelectSqlServer_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' If no item is selected or the item has no data, OK does nothing and the form stays open.
    ''' </summary>
    Private Sub frmSelectEcr_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Dim item As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem

        If item IsNot Nothing AndAlso item.ItemData IsNot Nothing Then
            ReturnString = CStr(item.ItemData)
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        SetControlFonts()

        ' Add any initialization after the InitializeComponent() call.
        Title = cUsrTxt.Txt("Select Image")

        ' Column 1 is 100 wide and centred for the thumbnail, and column 2 is 300 wide for the
        ' name. Both headers are blank.
        RoundedListview1.AddCol(1, 1, 100, StringAlignment.Center, "")
        RoundedListview1.AddCol(2, 1, 300, StringAlignment.Near, "")

        RoundedListview1.ItemPadding = 50

        ' "PluNotes" is appended directly to the configured folder string, with no separator
        ' added.
        Dim files() As String = cUtilities.GetFilesEx(gblOptions.szImageFolders & "PluNotes", "*.*")

        If files IsNot Nothing Then

            For Each filename In files

                If filename IsNot Nothing AndAlso filename.Length > 0 Then

                    Dim bmp As Image
                    ' A file that cannot be loaded as an image is skipped instead of stopping the
                    ' list from loading.
                    Try
                        bmp = Image.FromFile(filename)
                    Catch ex As Exception
                        bmp = Nothing
                    End Try

                    If bmp IsNot Nothing Then
                        Dim item As CustomControl.RoundedListview.RoundedListViewItem = New CustomControl.RoundedListview.RoundedListViewItem

                        item.SetItem(1, 1, bmp)                              'Image
                        item.SetItem(2, 1, Path.GetFileName(filename))       'filename
                        ' Only the bare file name is returned, without its folder, so callers must
                        ' add the path themselves.
                        item.ItemData = Path.GetFileName(filename)
                        RoundedListview1.AddItem(item)
                    End If

                End If 'Not filename Is nothing
            Next 'End For filename

        End If  'Files

    End Sub

    ''' <summary>
    ''' A double-click applies the same checks and result as OK.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If e.Item IsNot Nothing AndAlso e.Item.ItemData IsNot Nothing Then
            ReturnString = CStr(e.Item.ItemData)
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub
End Class
