' Base dialog for forms that edit records. It paints its own background and title, places up to
' four action buttons along the bottom, and turns their clicks into events. At construction it
' reads colours, theme and beep settings from the global options and the current terminal's
' record. The Load handler then pushes those settings down to child controls. The OK path runs
' through CloseDialog, which may ask for confirmation based on how many other online terminals it
' finds, then lets OnOKPressed handlers veto the save before CloseForm and ProgramFormClosed run.
' Subclasses override the record hooks, which here just report success.
Imports System.ComponentModel
Imports System.Collections
Imports EposDatabase

Public Class frmProgramBase
    'This form is the base form for all forms modifying ECR records and EPOSGroupNames records
    Private m_szTitle As String = String.Empty
    ''' <summary>
    ''' Stays eStyle8 only if options are not initialised. The constructor replaces it with the
    ''' global default theme, then with this terminal's own theme when its force-theme flag is set.
    ''' The Load handler and CheckGroupBox copy it to themed children.
    ''' </summary>
    Private m_eDefaultTheme As CustomControl.fsButton.Themes = CustomControl.fsButton.Themes.eStyle8
    ''' <summary>
    ''' The Offset property reads and writes this same public field, so either route changes the
    ''' same value.
    ''' </summary>
    Public m_lCurrentOffset As Long

    Public m_szStringItemData As String

    ' whether this dialog should send out a broadcast to IRCFile, mainly used for
    ' not sending IRCFile broadcast under Security level function
    Public m_bDoesNotBroadcast As Boolean

    ''' <summary>
    ''' Each flag is read by drawButtons and starts False. No action button shows until its
    ''' visibility property is set to True.
    ''' </summary>
    Private m_bWantOKButton As Boolean
    Private m_bNewInstall As Boolean
    Private m_bWantCancelButton As Boolean
    Private m_bWantDeleteButton As Boolean
    Private m_bWantCopyButton As Boolean

    'Dim colors
    Private m_Colour1 As Color = Color.LightGray
    ''' <summary>
    ''' Stays the default Color unless options were initialised at construction. It is passed to
    ''' DrawBase and to every button and popup that Load themes.
    ''' </summary>
    Private m_objButtonColour As Color
    Private m_objButtonTextColour As Color
    Private m_TextColour As Color = Color.Black

    ''' <summary>
    ''' Only stored and returned through CurrentProgram; nothing in this class reads it.
    ''' </summary>
    Private m_objCurrentProg As EposDatabase.cRecordset.cProgInfo

#Region " Control Buttons"
    ''' <summary>
    ''' Handlers run synchronously inside the click handlers, before CloseForm runs and before
    ''' ProgramFormClosed is raised. A handler therefore still sees the form open.
    ''' </summary>
    Public Event OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs)
    Public Event OnCopyPressed(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ProgramFormClosed(ByVal sender As Object, ByVal e As ProgramFormClosedEventArgs)

    ''' <summary>
    ''' eNumCancelled is declared equal to eNumCancel, so the two compare equal and handlers cannot
    ''' tell them apart.
    ''' </summary>
    Public Enum enumFormClosedStatus
        eNumCancel
        eNumOK
        eNumDelete
        eNumCancelled = eNumCancel
    End Enum

    ''' <summary>
    ''' Immutable result passed with ProgramFormClosed. Every raise in this class passes False for
    ''' SendToStockNet, including the OK path, where bIncludeStockNet is never changed.
    ''' </summary>
    Public Class ProgramFormClosedEventArgs
        Inherits System.EventArgs

        Private m_eFormClosedStatus As enumFormClosedStatus
        Private m_bSendToStockNet As Boolean
        Public ReadOnly Property FormClosedStatus() As enumFormClosedStatus
            Get
                Return m_eFormClosedStatus
            End Get
        End Property

        Public ReadOnly Property SendToStockNet() As Boolean
            Get
                Return m_bSendToStockNet
            End Get
        End Property
        Public Sub New(ByVal eFormClosedStatus As enumFormClosedStatus, ByVal bSendToStockNet As Boolean)
            m_eFormClosedStatus = eFormClosedStatus
            m_bSendToStockNet = bSendToStockNet
        End Sub
    End Class

    ''' <summary>
    ''' A single instance is handed to every OnOKPressed handler. Any handler can set Cancel to
    ''' True, and a later handler can set it back, so the last writer decides whether CloseDialog
    ''' closes the form.
    ''' </summary>
    Public Class ProgramOKEventArgs
        Inherits System.EventArgs

        Private m_bCancel As Boolean
        'If a delegate sets this to TRUE, then the saving is cancelled.
        Public Property Cancel() As Boolean
            Get
                Return m_bCancel
            End Get
            Set(ByVal Value As Boolean)
                m_bCancel = Value
            End Set
        End Property

        ''' <summary>
        ''' The ByRef argument is only copied in. Later changes to Cancel are not written back to
        ''' the caller's variable, which is why CloseDialog reads e.Cancel instead.
        ''' </summary>
        Public Sub New(ByRef bCancel As Boolean)
            m_bCancel = bCancel
        End Sub
    End Class

    ''' <summary>
    ''' Defaults to True, so the Delete button asks "Are You Sure ?" unless a caller turns this off.
    ''' </summary>
    Private m_bWantDeleteConfirmation As Boolean = True
    ''' <summary>
    ''' For internal use only
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WantDeleteConfirmation As Boolean
        Get
            Return m_bWantDeleteConfirmation
        End Get
        Set(value As Boolean)
            m_bWantDeleteConfirmation = value
        End Set
    End Property

    ''' <summary>
    ''' Shows a modal box with only OK that closes itself after a timeout of 20, selecting button 1.
    ''' It is disposed explicitly because a form shown with ShowDialog is not disposed when it
    ''' closes.
    ''' </summary>
    Public Overloads Sub ShowError(ByVal szTitle As String, ByVal szError As String)

        Dim objMessageBox As New frmMsgBox(szTitle, szError)

        objMessageBox.initOK()
        objMessageBox.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
        objMessageBox.ShowDialog(Me)
        objMessageBox.Dispose()
        objMessageBox = Nothing

    End Sub

    Public Property CurrentProgram() As EposDatabase.cRecordset.cProgInfo
        Get
            Return m_objCurrentProg
        End Get
        Set(ByVal value As EposDatabase.cRecordset.cProgInfo)
            m_objCurrentProg = value
        End Set

    End Property

    ''' <summary>
    ''' Signature matches CloseForm so the method can pass itself to Invoke.
    ''' </summary>
    Private Delegate Sub DelegateCloseForm(ByVal objResult As System.Windows.Forms.DialogResult)

    ''' <summary>
    ''' Can be called from any thread. Off the UI thread it re-invokes itself through Invoke and
    ''' discards any exception, such as one raised when the handle is gone. On the UI thread,
    ''' setting DialogResult on a form shown modally already ends the dialog. The explicit Close
    ''' therefore matters mainly for modeless use, and it is skipped when CloseFormOnDialogResult is
    ''' False.
    ''' </summary>
    Public Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)

        If Me.InvokeRequired Then

            'Pass this method back through Invoke so that it runs on the UI thread and takes the else part of the if condition.

            Dim d As New DelegateCloseForm(AddressOf CloseForm)
            Try
                Me.Invoke(d, New Object() {objResult})
            Catch ex As Exception
            End Try
        Else
            DialogResult = objResult
            If (m_bCloseFormOnDialogResult = True) Then
                Me.Close()
            End If
        End If

    End Sub

#End Region

#Region " Form Attributes"

    ''' <summary>
    ''' Defaults to True, so CloseForm also calls Close unless a caller turns it off.
    ''' </summary>
    Private m_bCloseFormOnDialogResult As Boolean = True

    Public Property CloseFormOnDialogResult() As Boolean
        Get
            Return m_bCloseFormOnDialogResult

        End Get
        Set(ByVal Value As Boolean)

            m_bCloseFormOnDialogResult = Value

        End Set
    End Property

    Public Property Colour1() As Color
        Get
            Return m_Colour1
        End Get
        Set(ByVal Value As Color)
            m_Colour1 = Value
        End Set
    End Property

    Public Property NewInstall() As Boolean
        Get
            Return m_bNewInstall
        End Get
        Set(ByVal Value As Boolean)
            m_bNewInstall = Value
        End Set
    End Property


    ''' <summary>
    ''' Each of the four visibility setters re-runs drawButtons at once, so the row is re-laid as
    ''' soon as a button is shown or hidden.
    ''' </summary>
    Public Property OKButtonVisible() As Boolean
        Get
            Return m_bWantOKButton
        End Get
        Set(ByVal Value As Boolean)
            m_bWantOKButton = Value
            drawButtons()
        End Set
    End Property

    Public Property CANCELButtonVisible() As Boolean
        Get
            Return m_bWantCancelButton
        End Get
        Set(ByVal Value As Boolean)
            m_bWantCancelButton = Value
            drawButtons()
        End Set
    End Property

    Public Property DELETEButtonVisible() As Boolean
        Get
            Return m_bWantDeleteButton
        End Get
        Set(ByVal Value As Boolean)
            m_bWantDeleteButton = Value
            drawButtons()
        End Set
    End Property

    Public Property COPYButtonVisible() As Boolean
        Get
            Return m_bWantCopyButton
        End Get
        Set(ByVal Value As Boolean)
            m_bWantCopyButton = Value
            drawButtons()
        End Set
    End Property

    ''' <summary>
    ''' Wraps the public m_lCurrentOffset, so code that writes the field directly is seen here too.
    ''' </summary>
    Public Property Offset() As Long
        Get
            Return m_lCurrentOffset
        End Get
        Set(ByVal Value As Long)
            m_lCurrentOffset = Value
        End Set
    End Property

    ''' <summary>
    ''' Lays the visible buttons right to left in the fixed order OK, Cancel, Delete, Copy, and a
    ''' hidden button takes no slot. Every button is assumed to be as wide as btnDelete. For
    ''' example, with Width 800 and button width 100 the start is 800-5-100-10 = 685, so OK goes at
    ''' 685, Cancel at 580 and Delete at 475.
    ''' </summary>
    Private Sub drawButtons()
        Dim iButtonWidth As Integer = btnDelete.Width
        Dim iLeftOffSet As Integer = 5
        ' Uses the form's outer Width and Height, not ClientSize, so the row shifts if the border
        ' style changes.
        Dim iLeftPosition As Integer = Me.Width - iLeftOffSet - iButtonWidth
        iLeftPosition -= 10

        ' The loop with Select Case only fixes the placement order. Changing the case order
        ' changes which button sits rightmost.
        For idx As Integer = 1 To 4

            Select Case idx
                Case 1    'OK
                    If m_bWantOKButton = True Then
                        Me.btnOK.Visible = True
                        ' Every button's Top is computed from btnOK's height, so all visible
                        ' buttons share one row 10 pixels above the bottom.
                        Me.btnOK.Top = Me.Height - (Me.btnOK.Height + 10)
                        Me.btnOK.Left = iLeftPosition
                        iLeftPosition -= (iButtonWidth + iLeftOffSet)
                    Else
                        Me.btnOK.Visible = False
                    End If

                Case 2    'cancel
                    If m_bWantCancelButton = True Then
                        Me.btnCancel.Visible = True
                        Me.btnCancel.Top = Me.Height - (Me.btnOK.Height + 10)
                        Me.btnCancel.Left = iLeftPosition
                        iLeftPosition -= (iButtonWidth + iLeftOffSet)
                    Else
                        Me.btnCancel.Visible = False
                    End If

                Case 3    'Delete button
                    If m_bWantDeleteButton = True Then
                        Me.btnDelete.Visible = True
                        Me.btnDelete.Top = Me.Height - (Me.btnOK.Height + 10)
                        Me.btnDelete.Left = iLeftPosition
                        iLeftPosition -= (iButtonWidth + iLeftOffSet)
                    Else
                        Me.btnDelete.Visible = False
                    End If

                Case 4    'Copy button
                    If m_bWantCopyButton = True Then
                        Me.btnCopy.Visible = True
                        Me.btnCopy.Top = Me.Height - (Me.btnOK.Height + 10)
                        Me.btnCopy.Left = iLeftPosition
                        iLeftPosition -= (iButtonWidth + iLeftOffSet)
                    Else
                        Me.btnCopy.Visible = False
                    End If

            End Select

        Next

    End Sub

    Private m_objTitleHeight As Integer = 30
    'Drawing Variables
    Private m_objTitleRect As New Rectangle(5, 2, Me.Width, m_objTitleHeight)
    Private m_objTitlePromptFormat As New StringFormat
    ''' <summary>
    ''' Created white, then recoloured to m_TextColour at the end of the constructor.
    ''' </summary>
    Private m_objTitleBrush As New SolidBrush(Color.White)

    Private m_objBaseDraw As New CustomControl.cBaseDraw()

    ''' <summary>
    ''' In the designer it only clears and defers to the base class. At run time the base class
    ''' OnPaint is not called, so Paint event handlers on this form do not run. DrawBase covers the
    ''' whole client rectangle, and any exception is swallowed, leaving whatever was already drawn.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        If Me.DesignMode = True Then
            e.Graphics.Clear(Me.BackColor)
            MyBase.OnPaint(e)
            Exit Sub
        End If

        Try
            m_objBaseDraw.DrawBase(Me, e.Graphics, Me.ClientRectangle, 5, m_Colour1, True, m_objButtonColour)

            ' An empty title skips all title work, including measuring.
            If (m_szTitle.Length > 0) Then
                ' Measuring only happens when both dimensions are zero. It then sets the height
                ' from the font and stretches the width to the client area.
                If (m_objTitleRect.Height = 0) And (m_objTitleRect.Width = 0) Then
                    'Make sure that EntryControlRect has been initiated.
                    Dim fSizeF As SizeF = e.Graphics.MeasureString(m_szTitle, Me.Font)

                    m_objTitleRect.Height = CInt(fSizeF.Height)
                    m_objTitleRect.Width = Me.ClientRectangle.Width - m_objTitleRect.Left
                End If
                ' Skips the draw when the invalidated region misses the title band, such as after
                ' a button-only repaint.
                If ((e.ClipRectangle.IntersectsWith(m_objTitleRect)) AndAlso (Not Me.Font Is Nothing)) Then
                    CustomControl.cBaseDraw.DrawString(e.Graphics, m_szTitle, Me.Font, m_objTitleBrush, m_objTitleRect, m_objTitlePromptFormat)

                End If
            End If
        Catch ex As Exception
        End Try

    End Sub


    Public Overloads Property Title() As String
        Get
            Return m_szTitle
        End Get
        Set(ByVal Value As String)
            ' An unchanged value returns before invalidating, which avoids a repaint on every
            ' identical assignment.
            If (m_szTitle = Value) Then Exit Property

            m_szTitle = Value
            Me.Invalidate(m_objTitleRect)

        End Set
    End Property
    ' Required overriddables on children

    Public Overridable Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' The default reports success without loading anything. This class never calls LoadRecord
        ' itself, so subclasses and their callers decide when it runs.
        Return True

    End Function

    ''' <summary>
    ''' Guarantees that szError is not Nothing on return, so callers can test or append to it
    ''' without a null check.
    ''' </summary>
    Public Overridable Function CheckOffset(ByVal lOffset As Long, ByRef szError As String) As Boolean
        'This function does only a sanity check.

        If (szError Is Nothing) Then szError = String.Empty

        Return True  'So the default is to return TRUE - this means that this function DOES NOTHING unless it is overriden.


    End Function

    Public Overridable Function SaveRecord() As Boolean

        ' Like DeleteRecord and CopyRecord, this default reports success and is never invoked by
        ' the button handlers here. Saving is driven by OnOKPressed subscribers.
        Return True

    End Function

    Public Overridable Function DeleteRecord() As Boolean

        Return True
    End Function

    Public Overridable Function CopyRecord(ByVal lToOffset As Long) As Boolean


        Return True
    End Function


    ''' <summary>
    ''' At run time every assignment is replaced with Transparent, so child forms and designer code
    ''' cannot change the backdrop that DrawBase paints. Only design mode keeps the assigned colour.
    ''' </summary>
    Public Overrides Property BackColor() As Color  'Don't let the border color change!
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal ByValcolour As Color)
            If (Me.DesignMode = False) Then
                MyBase.BackColor = Color.Transparent
                Exit Property
            End If
            MyBase.BackColor = ByValcolour
        End Set
    End Property

#End Region


    Public Sub New()

        ' Must come before InitializeComponent. The designer assigns BackColor, which the override
        ' turns into Transparent, and Windows Forms rejects a transparent back colour unless this
        ' style is enabled.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Ensure that new instances of this class aren't loaded on offline configurations.
        If EposDatabase.cGlobalOptions.OptionsInitalized = True AndAlso Me.DesignMode = False Then

            ' Setting the colour here routes through the BackColor override and forces Transparent
            ' before any child settings are applied.
            BackColor = Color.Transparent 'must do this before Add any component

            If (mainModule.gblOptions.cThisECR Is Nothing = False) Then
                ' Each button's beep follows this terminal's eMinBeep flag. This is skipped when
                ' there is no current terminal record.
                Me.btnCancel.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                Me.btnDelete.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                Me.btnOK.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
            End If


            ' If an image resource fails to load, the exception is swallowed and the buttons keep
            ' whatever image the designer gave them.
            Try
                Me.btnCancel.ButtonImage = CustomControl.cImageCache.LoadResource(My.Resources.CancelBMP)
                Me.btnOK.ButtonImage = CustomControl.cImageCache.LoadResource(My.Resources.OKBMP)
                Me.btnDelete.ButtonImage = CustomControl.cImageCache.LoadResource(My.Resources.Delete)
                Me.btnCopy.ButtonImage = CustomControl.cImageCache.LoadResource(My.Resources.Copy)
            Catch ex As Exception
            End Try


            'Pull colours from EGName Record
            m_Colour1 = EposDatabase.cGlobalOptions.GetOption.m_BackGround1
            ' The colours are copied once at construction. A form that is already open does not
            ' follow later option changes until a new instance is made.
            m_objButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
            m_objButtonTextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
            m_TextColour = EposDatabase.cGlobalOptions.GetOption.m_TextColour

            m_eDefaultTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        ' Check whether ECRButtonTheme flag2 is on
        If (mainModule.gblOptions.cThisECR Is Nothing = False) Then
            ' Runs even when options are not initialised, as long as a current terminal record
            ' exists. It overrides the theme taken from the global options.
            If mainModule.gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eForceButtonTheme) Then
                m_eDefaultTheme = mainModule.gblOptions.cThisECR.ThisEcrButtonTheme
            End If
        End If

        ' The title is centred vertically, aligned left, and cut with an ellipsis when it is wider
        ' than the title band.
        m_objTitlePromptFormat.LineAlignment = StringAlignment.Center
        m_objTitlePromptFormat.Alignment = StringAlignment.Near
        m_objTitlePromptFormat.Trimming = StringTrimming.EllipsisCharacter

        ' Must follow the colour load above, otherwise the title would stay black or white.
        m_objTitleBrush.Color = m_TextColour
    End Sub

    ''' <summary>
    ''' Themes the direct children of a GroupBox only, so group boxes nested inside it are not
    ''' visited. The Load handler passes True for top-level group boxes and False for those on tab
    ''' pages. For example, a label in a group box on a tab page keeps its designer colour, while
    ''' one in a top-level group box gets the option text colour.
    ''' </summary>
    Private Sub CheckGroupBox(ByVal objControl As Control, ByVal bChangeLabelFonts As Boolean)
        If cGlobalOptions.OptionsInitalized = False OrElse Me.DesignMode = True Then Exit Sub 'ensure new instance not created when offline

        If TypeOf objControl Is GroupBox Then
            If bChangeLabelFonts = True Then
                CType(objControl, GroupBox).ForeColor = cGlobalOptions.GetOption.m_TextColour
            End If

            Try
                ' Enumerates only the group box's own Controls collection, one level deep.
                Dim objEnumerator As IEnumerator = objControl.Controls.GetEnumerator
                While objEnumerator.MoveNext
                    Dim objChild As Control = CType(objEnumerator.Current, Control)

                    ' Gives popup input boxes the same buttons, background colours, font and theme
                    ' as the rest of the screen, so their popups match.
                    If TypeOf objChild Is CustomControl.InputBox Then
                        With CType(objChild, CustomControl.InputBox)
                            .PopupButtonColour = Me.m_objButtonColour
                            .ButtonTextColour = Me.m_objButtonTextColour
                            .PopupColour1 = cGlobalOptions.GetOption.m_BackGround1
                            .PopupColour2 = cGlobalOptions.GetOption.m_BackGround2
                            .PopupFontName = cGlobalOptions.GetOption.DefaultFontName
                            .PopupFontSize = cGlobalOptions.GetOption.DefaultFontSize
                            .PopupFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                            .PopupTheme = m_eDefaultTheme
                            .PopupForeColour = cGlobalOptions.GetOption.m_TextColour
                            .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                        End With
                    End If


                    If bChangeLabelFonts = True Then
                        If (TypeOf objChild Is Label) Then
                            CType(objChild, Label).ForeColor = cGlobalOptions.GetOption.m_TextColour
                        End If


                        If (TypeOf objChild Is CheckBox) Then
                            CType(objChild, CheckBox).ForeColor = cGlobalOptions.GetOption.m_TextColour
                        End If

                        If (TypeOf objChild Is CustomControl.FlagsControl) Then
                            CType(objChild, CustomControl.FlagsControl).ForeColor = cGlobalOptions.GetOption.m_TextColour
                        End If
                    End If

                    ' Plain Buttons always get the button colours, whether or not label colouring
                    ' was requested.
                    If (TypeOf objChild Is Button) Then
                        CType(objChild, Button).ForeColor = Me.m_objButtonTextColour
                        CType(objChild, Button).BackColor = Me.m_objButtonColour
                    End If

                    ' Beep and theme settings for custom controls depend on the terminal record,
                    ' so they are skipped entirely when none exists.
                    If (Not mainModule.gblOptions.cThisECR Is Nothing) Then
                        If (TypeOf objChild Is CustomControl.fsButton) Then
                            With CType(objChild, CustomControl.fsButton)
                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                .ButtonTheme = m_eDefaultTheme
                                .ThemeColor = Me.m_objButtonColour
                                .ForeColor = Me.m_objButtonTextColour
                            End With
                        End If

                        If (TypeOf objChild Is CustomControl.RoundedListview) Then
                            With CType(objChild, CustomControl.RoundedListview)
                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                            End With
                        End If

                        If (TypeOf objChild Is CustomControl.KeyboardControl) Then
                            With CType(objChild, CustomControl.KeyboardControl)
                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                .KeyboardTheme = m_eDefaultTheme
                            End With
                        End If


                        If (TypeOf objChild Is CustomControl.OnScreenKeyboard) Then
                            With CType(objChild, CustomControl.OnScreenKeyboard)
                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                .ButtonTheme = m_eDefaultTheme
                            End With
                        End If
                    End If
                End While
            Finally
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Lays out the buttons first, even offline or in the designer, so the row is correct before
    ''' any early exit. It then walks the top-level controls, the direct children of each TabControl
    ''' page, and group boxes at both levels, applying colours, fonts, themes and beep settings.
    ''' </summary>
    Private Sub frmProgramBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        drawButtons()  'Set buttons up.

        'Because the designer hates see-through backcolor, all controls Are defined with a non-zero backcolor.
        'To this end, this loop ensures that all components are set to transparent backcolor...

        If cGlobalOptions.OptionsInitalized = False OrElse Me.DesignMode = True Then Exit Sub 'ensure that no instances Of this class Is loaded when the terminal Is in an offline scenario.

        Try
            Dim objEnumerator As IEnumerator = Me.Controls.GetEnumerator
            While objEnumerator.MoveNext = True
                Dim objChild As Control = CType(objEnumerator.Current, Control)
                ' Tab pages are handled before the generic checks below, and their children are
                ' themed here because CheckGroupBox only looks one level down.
                If (TypeOf objChild Is TabControl) Then

                    Try
                        Dim objTabPageEnumerator As IEnumerator = CType(objChild, TabControl).TabPages.GetEnumerator
                        While objTabPageEnumerator.MoveNext

                            Dim objTabPage As TabPage = CType(objTabPageEnumerator.Current, TabPage)
                            Try
                                Dim objTabPageControls As IEnumerator = objTabPage.Controls.GetEnumerator

                                While objTabPageControls.MoveNext
                                    Dim objTabPageControl As Control = CType(objTabPageControls.Current, Control)
                                    ' False leaves label, check box and flags-control colours
                                    ' unchanged inside group boxes on tab pages. Only buttons and
                                    ' input boxes are re-themed there.
                                    CheckGroupBox(objTabPageControl, False)

                                    If TypeOf objTabPageControl Is CustomControl.InputBox Then
                                        With CType(objTabPageControl, CustomControl.InputBox)
                                            .PopupButtonColour = Me.m_objButtonColour
                                            .ButtonTextColour = Me.m_objButtonTextColour
                                            .PopupColour1 = cGlobalOptions.GetOption.m_BackGround1
                                            .PopupColour2 = cGlobalOptions.GetOption.m_BackGround2
                                            .PopupFontName = cGlobalOptions.GetOption.DefaultFontName
                                            .PopupFontSize = cGlobalOptions.GetOption.DefaultFontSize
                                            .PopupFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                                            .PopupTheme = m_eDefaultTheme
                                            .PopupForeColour = cGlobalOptions.GetOption.m_TextColour
                                            .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                        End With
                                    End If

                                    If TypeOf objTabPageControl Is CustomControl.fsButton Then
                                        With CType(objTabPageControl, CustomControl.fsButton)
                                            .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                            .ButtonTheme = m_eDefaultTheme
                                            .ThemeColor = Me.m_objButtonColour
                                            .ForeColor = Me.m_objButtonTextColour
                                        End With
                                    End If

                                    ' Terminal-dependent settings are applied only when a current
                                    ' terminal record exists.
                                    If (Not mainModule.gblOptions.cThisECR Is Nothing) Then
                                        If TypeOf objTabPageControl Is CustomControl.fsButton Then
                                            With CType(objTabPageControl, CustomControl.fsButton)
                                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                                .ButtonTheme = m_eDefaultTheme
                                                .ThemeColor = Me.m_objButtonColour
                                                .ForeColor = Me.m_objButtonTextColour
                                            End With
                                        End If

                                        If TypeOf objTabPageControl Is CustomControl.RoundedListview Then
                                            With CType(objTabPageControl, CustomControl.RoundedListview)
                                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                            End With
                                        End If
                                        If TypeOf objTabPageControl Is CustomControl.KeyboardControl Then
                                            With CType(objTabPageControl, CustomControl.KeyboardControl)
                                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                                .KeyboardTheme = m_eDefaultTheme
                                            End With
                                        End If
                                        If TypeOf objTabPageControl Is CustomControl.OnScreenKeyboard Then
                                            With CType(objTabPageControl, CustomControl.OnScreenKeyboard)
                                                .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                                                .ButtonTheme = m_eDefaultTheme
                                            End With
                                        End If
                                    End If

                                End While
                            Finally

                            End Try
                        End While

                    Finally

                    End Try
                End If

                'Check group box
                CheckGroupBox(objChild, True)

                ' The FlagsControl colour is also set further down. Either assignment leaves the
                ' same value.
                If (TypeOf objChild Is CustomControl.FlagsControl) Then
                    CType(objChild, CustomControl.FlagsControl).ForeColor = cGlobalOptions.GetOption.m_TextColour
                End If

                ' Any top-level Button gets the option button colours.
                If (TypeOf objChild Is Button) Then
                    CType(objChild, Button).ForeColor = Me.m_objButtonTextColour
                    CType(objChild, Button).BackColor = Me.m_objButtonColour
                End If

                'Set colours and font (where applicable) of all child controls
                'BEGIN Load colours for the PopupIBox
                If TypeOf objChild Is CustomControl.InputBox Then
                    ' At top level the beep setting for input boxes is guarded by a check for the
                    ' terminal record. The rest of the popup styling applies regardless.
                    With CType(objChild, CustomControl.InputBox)
                        .PopupButtonColour = Me.m_objButtonColour
                        .ButtonTextColour = Me.m_objButtonTextColour
                        .PopupColour1 = cGlobalOptions.GetOption.m_BackGround1
                        .PopupColour2 = cGlobalOptions.GetOption.m_BackGround2
                        .PopupFontName = cGlobalOptions.GetOption.DefaultFontName
                        .PopupFontSize = cGlobalOptions.GetOption.DefaultFontSize
                        .PopupFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                        .PopupTheme = m_eDefaultTheme

                        .PopupForeColour = cGlobalOptions.GetOption.m_TextColour
                        If (mainModule.gblOptions.cThisECR Is Nothing = False) Then
                            .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                        End If
                    End With
                End If
                'END Load colours for the PopupIBox


                If TypeOf objChild Is Label Then
                    ' Only top-level labels get the default font. Labels inside group boxes or tab
                    ' pages keep their designer font.
                    With CType(objChild, Label)
                        .ForeColor = cGlobalOptions.GetOption.m_TextColour
                        .Font = CustomControl.cFonts.GetDefaultFont()
                    End With
                End If
                If TypeOf objChild Is CheckBox Then

                    CType(objChild, CheckBox).ForeColor = cGlobalOptions.GetOption.m_TextColour

                End If

                If (TypeOf objChild Is CustomControl.FlagsControl) Then
                    CType(objChild, CustomControl.FlagsControl).ForeColor = cGlobalOptions.GetOption.m_TextColour
                End If
                If (Not mainModule.gblOptions.cThisECR Is Nothing) Then
                    ' Top-level fsButtons get theme and beep here. Their colours come only from
                    ' the Button branch above, if they derive from Button.
                    If TypeOf objChild Is CustomControl.fsButton Then
                        With CType(objChild, CustomControl.fsButton)
                            .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                            .ButtonTheme = m_eDefaultTheme
                        End With
                    End If

                    ' Only top-level RoundedListviews have their ButtonTheme set. Nested ones get
                    ' only the beep setting.
                    If (TypeOf objChild Is CustomControl.RoundedListview) Then
                        With CType(objChild, CustomControl.RoundedListview)
                            .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                            .ButtonTheme = m_eDefaultTheme
                        End With
                    End If

                    If (TypeOf objChild Is CustomControl.KeyboardControl) Then
                        CType(objChild, CustomControl.KeyboardControl).BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                    End If

                    If (TypeOf objChild Is CustomControl.OnScreenKeyboard) Then
                        With CType(objChild, CustomControl.OnScreenKeyboard)
                            .BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eMinBeep)
                            .ButtonTheme = m_eDefaultTheme
                        End With
                    End If
                End If
            End While

        Finally
        End Try
    End Sub

    Private Sub frmProgramBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Button positions come from the current Width and Height, so they are recomputed on every
        ' resize. The base drawer is reset before the next OnPaint.
        m_objBaseDraw.Reset()
        drawButtons()

    End Sub

    Private Sub btnDelete_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.OnButtonClick

        Dim eButtonResult As frmPopupBase.eButtonSelected

        ' With confirmation, button 1 (OK) deletes and anything else, including the dialog's
        ' auto-close, leaves the form open. Without confirmation, the result is forced to button
        ' 1.
        If Me.WantDeleteConfirmation = True Then
            Dim objMessga As New frmMsgBox("Delete", "Are You Sure ?")
            objMessga.initOKCancel()
            objMessga.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            ' Uses Me.Owner as the owner window, not this form.
            objMessga.ShowDialog(CType(Me.Owner, System.Windows.Forms.IWin32Window))
            eButtonResult = objMessga.ButtonSelected
            objMessga.Dispose()
            objMessga = Nothing
        Else
            eButtonResult = frmPopupBase.eButtonSelected.eButton1
        End If

        ' The order is: handlers delete first, then the form closes with Abort to mark a delete,
        ' then ProgramFormClosed reports eNumDelete.
        If eButtonResult = frmPopupBase.eButtonSelected.eButton1 Then
            RaiseEvent OnDeletePressed(Me, EventArgs.Empty)
            CloseForm(DialogResult.Abort)

            RaiseEvent ProgramFormClosed(Me, New ProgramFormClosedEventArgs(enumFormClosedStatus.eNumDelete, False))
        End If
    End Sub

    Private Sub btnCancel_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.OnButtonClick
        ' Forwards the button's sender and args, unlike Delete and ProgramFormClosed, which pass
        ' Me. Cancel has no confirmation and cannot be vetoed.
        RaiseEvent OnCancelPressed(sender, e)
        CloseForm(DialogResult.Cancel)

        RaiseEvent ProgramFormClosed(Me, New ProgramFormClosedEventArgs(enumFormClosedStatus.eNumCancel, False))
    End Sub

    ''' <summary>
    ''' At run time the background erase is skipped entirely, because OnPaint's DrawBase covers the
    ''' whole client area.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Me.DesignMode = True Then
            MyBase.OnPaintBackground(e)

        End If
    End Sub

#Region "New ShowDialog"

    ''' <summary>
    ''' Hides the base ShowDialog and discards its DialogResult. Callers read the outcome from the
    ''' DialogResult property or from ProgramFormClosed.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window)
        MyBase.ShowDialog(owner)
    End Sub

    ''' <summary>
    ''' Shared save path used by the OK button and open to other callers. It decides whether to
    ''' confirm, raises OnOKPressed with a vetoable Cancel flag, and only then closes and raises
    ''' ProgramFormClosed with eNumOK.
    ''' </summary>
    Public Sub CloseDialog()
        Dim bCancel As Boolean = False
        Dim e As New ProgramOKEventArgs(bCancel)


        ' If does not broadcast, then just do update(DB) and exit without broadcast to IRCFile
        If (m_bDoesNotBroadcast = True) Then

            RaiseEvent OnOKPressed(Me, e)
            If e.Cancel = False Then
                CloseForm(DialogResult.OK)

                RaiseEvent ProgramFormClosed(Me, New ProgramFormClosedEventArgs(enumFormClosedStatus.eNumOK, False))
            End If
            Exit Sub
        End If


        Dim objIRCFile As New cIRCFile
        Dim objEGCol As Hashtable = New Hashtable
        Dim objEGRec As cECRRec
        Dim objCustomCache As DictionaryEntry
        Dim nRealOnLineCount As Integer = 0
        Dim bIncludeStockNet As Boolean = False


        ' A Nothing cache leaves the count at zero, so the save proceeds without a prompt.
        objEGCol = objIRCFile.GetCache(False)
        If (Not objEGCol Is Nothing) Then

            If (Not objEGCol Is Nothing) Then
                Dim enumerator As IDictionaryEnumerator = objEGCol.GetEnumerator
                While enumerator.MoveNext

                    objCustomCache = CType(enumerator.Current, DictionaryEntry)

                    objEGRec = CType(objCustomCache.Value, cECRRec)


                    If (Not objEGRec Is Nothing) Then
                        ' Counts records that pass OnLineVlanMatch against this terminal,
                        ' excluding this terminal by EcrNo. For example, a cache holding this
                        ' terminal plus two matching records gives a count of 2.
                        If (objEGRec.OnLineVlanMatch(mainModule.gblOptions.cThisECR) = True AndAlso _
                            objEGRec.EcrNo <> mainModule.gblOptions.cThisECR.EcrNo) Then
                            nRealOnLineCount += 1
                        End If
                    End If
                End While
            End If
        End If

        ' Starts as button 2 (Cancel), so only an explicit OK, or having no other terminals, leads
        ' to a save.
        Dim eButtonResult As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton2

        If (nRealOnLineCount > 0) Then
            Dim szMessage As String = String.Empty

            If (nRealOnLineCount = 1) Then
                szMessage = "Terminal"
            Else
                szMessage = "Terminals"
            End If

            ' With a count of 2 the text reads "Save Changes", then "And Send To 2 Terminals ?". A
            ' count of 1 uses "Terminal".
            Dim objMessga As New frmMsgBox("Save", "Save Changes" & ControlChars.NewLine & "And Send To " & nRealOnLineCount & " " & szMessage & " ?")
            objMessga.ButtonText(1, cUsrTxt.Txt("OK"))
            objMessga.ButtonText(2, cUsrTxt.Txt("Cancel"))
            ' Auto-closes after a timeout of 30 selecting button 2, so an unattended prompt does
            ' not save.
            objMessga.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
            objMessga.ShowDialog(CType(Me.Owner, System.Windows.Forms.IWin32Window))
            eButtonResult = objMessga.ButtonSelected

            objMessga.Dispose()
            objMessga = Nothing
        Else
            eButtonResult = frmPopupBase.eButtonSelected.eButton1
        End If


        ' On Cancel or timeout nothing is raised and the form stays open for further editing.
        If eButtonResult = frmPopupBase.eButtonSelected.eButton1 Then
            RaiseEvent OnOKPressed(Me, e)
            If e.Cancel = False Then
                CloseForm(DialogResult.OK)
                RaiseEvent ProgramFormClosed(Me, New ProgramFormClosedEventArgs(enumFormClosedStatus.eNumOK, bIncludeStockNet))
            End If
        End If
    End Sub

    Private Sub btnOK_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.OnButtonClick
        ' If delegate sets Cancel, then the saving is cancelled.
        CloseDialog()


    End Sub

#End Region

    Private Sub btnCopy_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy.OnButtonClick
        ' Copy only raises the event. It neither closes the form nor calls CopyRecord, so
        ' subscribers handle the whole copy.
        RaiseEvent OnCopyPressed(sender, e)
    End Sub
End Class
