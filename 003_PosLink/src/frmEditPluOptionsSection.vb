' A dialog that edits one section of a button options list: its title, two flags, text colour,
' free item count, font, image file and image position. The constructor stores the section and
' fills the image combo with picture files from the Keyboard image folder. The Load handler fills
' the remaining lists and then copies the section's values into the controls. The OK handler
' writes the control values back to the same section object. Picking an image file loads it into
' the preview box.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports CustomControl
Imports CustomControl.ButtonOptionsList
Imports PosLink.frmProgramBase

Public Class frmEditPluOptionsSection

    ''' <summary>
    ''' Section being edited; when it is Nothing, Load leaves the controls at their defaults and OK
    ''' writes nothing.
    ''' </summary>
    Private m_objSection As cButtonOptionsListSection = Nothing
    Private m_objKeybControl As ButtonOptionsList
    Private m_lKeyboardOffset As Long

    Public Sub New(ByRef objKeybControl As ButtonOptionsList, ByRef objSection As cButtonOptionsListSection, ByVal lKeyboardOffset As Long)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_objSection = objSection

        Me.m_bDoesNotBroadcast = True
        Dim szString As String
        Dim szExtension As String
        Dim bGo As Boolean
        Dim csiItem As New CustomControl.ComboBoxExItem()

        ' Entry with empty ItemData stands for no image. Selecting it builds the path
        ' "<folder>Keyboard\", which is not a file, so the preview is cleared and OK saves an
        ' empty file name.
        csiItem.SetItem(1, "<NO IMAGE>")
        csiItem.ItemData = ""
        Me.comImage.Items.Add(csiItem)

        szExtension = ""
        ' The folder setting is joined directly to "Keyboard", so it must already end with a path
        ' separator for this to name the subfolder.
        If System.IO.Directory.Exists(gblOptions.szImageFolders & "Keyboard") = True Then
            Dim List() As String = cUtilities.GetFilesEx(gblOptions.szImageFolders & "Keyboard", _
                                                      "*.*")
            If Not (List Is Nothing) Then
                For Each szString In List

                    ' The extension is lower-cased, so "LOGO.PNG" matches ".png"; any file with
                    ' another extension is skipped.
                    szExtension = System.IO.Path.GetExtension(szString).ToLower()
                    Select Case szExtension
                        Case ".bmp"
                            bGo = True
                        Case ".jpg"
                            bGo = True
                        Case ".jpeg"
                            bGo = True
                        Case ".png"
                            bGo = True
                        Case ".gif"
                            bGo = True

                        Case Else
                            bGo = False
                    End Select

                    If bGo = True Then
                        csiItem = New CustomControl.ComboBoxExItem()
                        csiItem.SetItem(1, System.IO.Path.GetFileName(szString))
                        ' Only the bare file name is kept; the change handler rebuilds the full
                        ' path under the Keyboard folder.
                        csiItem.ItemData = System.IO.Path.GetFileName(szString)
                        Me.comImage.Items.Add(csiItem)
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub FsButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clears only the preview; the section's image file is still taken from comImage on OK.
        PicImage.Image = Nothing
    End Sub

    Private Sub frmEditKey_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        If Not m_objSection Is Nothing Then
            m_objSection.GroupTitle = txtKeyText.Text
            ' Mirrors the ConvertFlagToDecimal call in Load: flag 1 ("Use Factors") lines up with
            ' UseSectionCounters and flag 2 with OutPutNoWhenChanging, and the fourteen False
            ' arguments fill the unused positions. The argument order must match in both places.
            cRecordset.ConvertDecimalToFlag(Me.FlagsControl1.Flag, m_objSection.UseSectionCounters, m_objSection.OutPutNoWhenChanging, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
            m_objSection.TextColor = colTextColour.Color
            Try
                Me.PicImage.Image = m_objSection.ButtonImage
            Catch ex As Exception

            End Try
            m_objSection.FreeItems = Me.txtFreeItems.LongValue
            ' ItemData holds the Theme.ImagePosition value attached to each entry in Load.
            m_objSection.ImagePosition = comImagePosition.SelectedItemData
            m_objSection.FontName = Me.FontComboBox1.SelectedItem
            m_objSection.FontSize = comFontSize.SelectedItemData
            m_objSection.m_bFontBold = chkFontBold.Checked
            ' For the <NO IMAGE> entry this passes an empty name.
            m_objSection.SetImageFileName(gblOptions.szAppPath, comImage.SelectedItemData)

        End If
    End Sub

    ''' <summary>
    ''' The lists are filled before the section's values are copied in, so the selection assignments
    ''' at the end can find matching entries.
    ''' </summary>
    Private Sub frmEditKey_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.comImagePosition.BeginUpdate()
        Me.comImagePosition.AddCol(1, 200)
        Dim csiTemp As New CustomControl.ComboBoxExItem()
        csiTemp.SetItem(1, "Full Button")
        csiTemp.ItemData = CustomControl.Theme.ImagePosition.ImagePositionFullButton
        Me.comImagePosition.Items.Add(csiTemp)
        csiTemp = New CustomControl.ComboBoxExItem()
        csiTemp.SetItem(1, "Left Of Text")
        csiTemp.ItemData = CustomControl.Theme.ImagePosition.ImagePositionLeftOfText
        Me.comImagePosition.Items.Add(csiTemp)
        csiTemp = New CustomControl.ComboBoxExItem()
        csiTemp.SetItem(1, "Right Of Text")
        csiTemp.ItemData = CustomControl.Theme.ImagePosition.ImagePositionRightOfText
        Me.comImagePosition.Items.Add(csiTemp)
        csiTemp = New CustomControl.ComboBoxExItem()
        csiTemp.SetItem(1, "Centre No Sizing")
        csiTemp.ItemData = CustomControl.Theme.ImagePosition.ImagePositionCentreNoSizing
        Me.comImagePosition.Items.Add(csiTemp)
        csiTemp = New CustomControl.ComboBoxExItem()
        csiTemp.SetItem(1, "Top Of Text")
        csiTemp.ItemData = CustomControl.Theme.ImagePosition.ImagePositionTopOfText
        Me.comImagePosition.Items.Add(csiTemp)
        Me.comImagePosition.EndUpdate()

        Me.FlagsControl1.ClearFlagDescriptions()
        Me.FlagsControl1.SetFlagText(1, "Use Factors")
        ' Flag numbers here must stay in the same order as the two section fields packed and
        ' unpacked with the flag helpers.
        Me.FlagsControl1.SetFlagText(2, "OutPut None Of Item From Default")


        Dim objFamily As New cFontFamily(gblOptions.szAppPath)
        objFamily.InitCombo(Me.FontComboBox1)

        Me.comFontSize.BeginUpdate()
        Me.comFontSize.Items.Clear()

        Me.comFontSize.AddCol(1, 100)
        ' Each entry carries its size as ItemData, and that value is what OK saves. A section size
        ' missing from this list, for example 13, has no entry to select.
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("8", 8))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("9", 9))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("10", 10))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("11", 11))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("12", 12))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("14", 14))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("16", 16))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("18", 18))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("20", 20))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("22", 22))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("24", 24))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("26", 26))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("28", 28))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("36", 36))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("48", 48))
        Me.comFontSize.Items.Add(New CustomControl.ComboBoxExItem("72", 72))
        Me.comFontSize.EndUpdate()

        If Not Me.m_objSection Is Nothing Then
            Me.txtKeyText.Text = Me.m_objSection.GroupTitle
            Me.txtFreeItems.Text = Me.m_objSection.FreeItems
            Me.colTextColour.Color = Me.m_objSection.TextColor
            ' Packs the two section booleans into the single value the flags control displays.
            Me.FlagsControl1.Flag = cRecordset.ConvertFlagToDecimal(Me.m_objSection.UseSectionCounters, Me.m_objSection.OutPutNoWhenChanging, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
            Try
                Me.PicImage.Image = Me.m_objSection.ButtonImage
            Catch ex As Exception
            End Try
            Me.comImagePosition.SelectedItemData = Me.m_objSection.ImagePosition
            Me.FontComboBox1.SelectedItem = Me.m_objSection.FontName
            Me.comFontSize.SelectedItemData = Me.m_objSection.FontSize
            Me.chkFontBold.Checked = Me.m_objSection.m_bFontBold
            ' Shows the section title as the sample text in the font list.
            Me.FontComboBox1.SampleString = Me.m_objSection.GroupTitle
            ' If this changes the selection, the change handler below reloads the preview from the
            ' file and replaces the image set above.
            Me.comImage.SelectedItemData = Me.m_objSection.ImageFileName
        End If
    End Sub

    Private Sub comImage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comImage.SelectedIndexChanged
        ' With no selection there is nothing to load, and the preview is left unchanged.
        If Me.comImage.SelectedItemData Is Nothing = False Then
            Dim szPath As String = gblOptions.szImageFolders & "Keyboard\" & cUtilities.ObjectToString(comImage.SelectedItemData)
            If System.IO.File.Exists(szPath) = True Then
                Dim fs As System.IO.FileStream = cUtilities.OpenFileStream(szPath)
                ' If the stream cannot be opened, the previous preview stays in place.
                If fs Is Nothing = False Then
                    Try
                        Me.PicImage.Image = System.Drawing.Bitmap.FromStream(fs)
                    Catch ex As Exception
                        ' A file that is not a readable image clears the preview rather than
                        ' leaving the old one showing.
                        Me.PicImage.Image = Nothing
                    End Try
                    cUtilities.CloseFileStream(fs)
                End If
            Else
                ' A missing file, including the <NO IMAGE> entry, also clears the preview.
                Me.PicImage.Image = Nothing
            End If
        End If
    End Sub
End Class
