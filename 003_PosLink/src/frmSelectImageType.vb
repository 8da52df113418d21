' A popup dialog that lets the user toggle any number of image types in a list and hands the
' toggled list items back to the caller. The constructor builds a two-column list in multi-toggle
' mode. The list has an "All" row followed by one row per image type, and each row stores its
' eImageType value in ItemData. OK captures the toggled items and closes with DialogResult.OK.
' Cancel clears them and closes with DialogResult.Cancel. Callers should read SelectedItems only
' after the dialog closes.
Imports EposDatabase.cImages
Public Class frmSelectImageType
    Inherits frmPopupBase

    ''' <summary>
    ''' Result of the dialog. It stays Nothing until OK is pressed and is set back to Nothing on
    ''' Cancel.
    ''' </summary>
    Private m_arrSelected As ArrayList

    Public ReadOnly Property SelectedItems() As ArrayList
        Get
            Return m_arrSelected
        End Get
    End Property

    Private Sub frmSelectEcr_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        ' Clearing the result before closing means a caller that checks SelectedItems instead of
        ' the dialog result still sees Nothing after Cancel.
        m_arrSelected = Nothing
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmSelectEcr_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        ' The toggled rows are read before the form closes, while the list is still populated. The
        ' returned ArrayList is exposed through SelectedItems as is.
        m_arrSelected = Me.RoundedListview1.GetSelectedToggledItems
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        Me.Title = EposDatabase.cUsrTxt.Txt("Select Image Type")

        ' Column 1 is the 200-wide label column that every row fills with its localized name.
        Me.RoundedListview1.AddCol(1, 1, 200, StringAlignment.Near, "")
        ' Column 2 is the narrow 30-wide column that becomes the toggle column below.
        Me.RoundedListview1.AddCol(2, 1, 30, StringAlignment.Near, "")

        'clear and add items
        With Me.RoundedListview1
            .ClearItems()
            .MultiToggleMode = True
            .SetToggleCol(2, EposDatabase.cUsrTxt.Txt("OK"), "")
            .DisableDoubleClick = True
            ' The beeper flag is applied only when a current terminal record exists; otherwise the
            ' list keeps its own default.
            If Not gblOptions.cThisECR Is Nothing Then
                .BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.BEEPERDISABLE)
            End If

            Dim itm As New CustomControl.RoundedListview.RoundedListViewItem

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("All"))
            itm.SetItem(2, 1, "")
            ' Callers can tell the "All" choice from single types by comparing ItemData with
            ' eImageType.All.
            itm.ItemData = eImageType.All
            itm.SelectAllItem = True
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("TablePlan"))
            itm.SetItem(2, 1, "")
            ' Every row gets an empty second column so the toggle column starts blank.
            itm.ItemData = eImageType.TABLEPLAN
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Keyboard"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.KEYBOARD
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Plu Images"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.PLU
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Screen Saver"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.SCREENSAVER
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Rear Display"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.DOUBLESCREEN
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Kiosk"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.KIOSK
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Kiosk ScreenSaver"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.KIOSKSCREENSAVER
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Printer Logo"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.PRINTERLOGO
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Receipt Images"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.RECEIPTIMAGE
            .AddItem(itm)

            itm = New CustomControl.RoundedListview.RoundedListViewItem
            itm.SetItem(1, 1, EposDatabase.cUsrTxt.Txt("Bio Scan"))
            itm.SetItem(2, 1, "")
            itm.ItemData = eImageType.BIOSCAN
            ' Rows are added in display order, so this row appears last in the list.
            .AddItem(itm)
        End With


    End Sub

End Class
