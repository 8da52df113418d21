' Builds a warning popup for a product that lists each of its allergens as an optional icon beside
' a text label, stacked top to bottom. Row height comes from measuring one line of the 12pt bold
' default font. The constructor records where the last row ends and how tall the whole form must
' be. It does not resize the form, so the caller must call SetHeight to place the OK/Cancel keypad
' below the rows and apply that height.
#Region "Imports"

Imports CustomControl
Imports EposDatabase
#End Region
Public Class frmShowAllergens
    Inherits PosLink.frmPopupBase
#Region "Properties"
    ''' <summary>
    ''' Full form height needed: the rows, then the keypad, with 10 pixels of margin on each side of
    ''' the keypad.
    ''' </summary>
    Private m_iMaxHeight As Integer
    ''' <summary>
    ''' Y position just below the last row, where SetHeight puts the keypad.
    ''' </summary>
    Private m_iLastItem As Integer
#End Region

    Public ReadOnly Property MaxHeight() As Integer
        Get
            Return m_iMaxHeight
        End Get
    End Property

    Public Sub New(ByVal arrAllergens As ArrayList, ByVal objPLURec As cPluRec)
        InitializeComponent()

        Me.Title = "Warning " & objPLURec.Description & " Contains"

        ' Rows start 60 pixels from the top, which leaves room for the title. The starting header
        ' height is replaced by the measured one below.
        Dim iLeft As Integer = 10
        Dim iTop As Integer = 60
        Dim iHeaderHeight As Integer = 60

        'Calc the height of the label
        Dim objMyFont As Font = cFonts.GetFont(cGlobalOptions.GetOption.DefaultFontName, 12, FontStyle.Bold)
        Dim objGraphics As Graphics = Me.CreateGraphics
        ' Row height is the font's line height plus 4. For example, a measured line height of 20
        ' gives rows 24 pixels tall, placed at tops 60, 88, 116 and so on.
        Dim sLineHeight As Single = modColorFunctions.MeasureStringExtend(objGraphics, "X", objMyFont, Me.Width, False).sLineHeight + 4
        iHeaderHeight = CInt(sLineHeight)

        objGraphics.Dispose()
        objMyFont.Dispose()

        For Each objItem As cDietaryRequirementsRec In arrAllergens
            ' Icons are loaded from the Images\Keyboard folder under the application path. If no
            ' image is returned, the row still shows its label with no picture.
            Dim imgDisplay As Image = cImageCache.ImageFromFile(gblOptions.szAppPath & "Images\Keyboard\" & objItem.ImageFileName, True)

            'Draw Image
            If imgDisplay IsNot Nothing Then
                Dim objImage As New PictureBox
                objImage.Location = New Point(iLeft, iTop)
                objImage.Size = New Size(iHeaderHeight, iHeaderHeight)
                objImage.Image = imgDisplay
                objImage.SizeMode = PictureBoxSizeMode.StretchImage
                Me.Controls.Add(objImage)
            End If

            'Draw text
            Dim objLabel As Label = New Label
            ' The label starts 10 pixels to the right of the square icon slot, whether or not an
            ' icon was drawn.
            objLabel.Location = New Point(iLeft + iHeaderHeight + 10, iTop)
            objLabel.Size = New Size(Width - (iHeaderHeight + 20), iHeaderHeight)
            objLabel.Text = objItem.Description
            objLabel.BackColor = Color.Transparent
            objLabel.ForeColor = cGlobalOptions.GetOption.m_TextColour
            objLabel.TextAlign = ContentAlignment.MiddleLeft
            objLabel.Font = cFonts.GetFont(cGlobalOptions.GetOption.DefaultFontName, 12.0F, FontStyle.Bold)
            Me.Controls.Add(objLabel)

            ' Moves down one row plus a 4-pixel gap.
            iTop += iHeaderHeight + 4
        Next

        'Keep track of our last item
        m_iLastItem = iTop + 10

        'Set our height (to include the keypad) 
        m_iMaxHeight = iTop + 10 + KeyPadControl1.Height + 10


        If gblOptions.cThisECR IsNot Nothing Then
            ' Uses the terminal's own button theme only when its flag asks for it. Otherwise, or
            ' when no terminal record is loaded, the default theme is used.
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.fECRLink2ButtonTheme) Then
                'Changed for the ECR buttons theme
                Me.KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
        Else
            Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        Me.KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        Me.KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        Me.KeyPadControl1.FontSize = GetDefaultFontSize()
        Me.KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour

        If gblOptions.cThisECR IsNot Nothing Then
            Me.KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.fBeepOff)
        End If

        ' The last argument is the button number that OnButton checks: 1 for OK and 2 for Cancel.
        Me.KeyPadControl1.InitKey(1, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.eCommand, cUsrTxt.Txt("OK"), CType(Nothing, Image), Theme.ImagePosition.Center, False, 1, "", Nothing, 1)
        Me.KeyPadControl1.InitKey(2, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.eCommand, cUsrTxt.Txt("Cancel"), CType(Nothing, Image), Theme.ImagePosition.Center, False, 1, "", Nothing, 2)
    End Sub

    ''' <summary>
    ''' Must be called after construction for the keypad and form height to fit the number of
    ''' allergen rows.
    ''' </summary>
    Public Sub SetHeight()
        Me.Height = m_iMaxHeight
        Me.KeyPadControl1.Top = m_iLastItem
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        Select Case e.ButtonNo
            Case 1
                CloseForm(DialogResult.OK)
            Case 2
                CloseForm(DialogResult.Cancel)
        End Select
    End Sub
End Class
