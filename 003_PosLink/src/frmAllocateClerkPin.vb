' Lets an operator type a PIN for one clerk on an on-screen keypad and, where permitted, choose
' terminal, payment-terminal and location restrictions. The constructor reads the clerk's cached
' record to preselect the three restriction combos, hides them when restrictions are not allowed,
' and styles the keypad from this ECR's flags or the global defaults. The OK button and the keypad
' Enter key both pass the entered PIN to OnCloseForm. OnCloseForm can reject the PIN; otherwise it
' stores it in ReturnString and closes with OK. After the dialog closes, callers read the chosen
' restrictions through the read-only properties.
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports System.Windows.Forms

Public Class frmAllocateClerkPin

    Private Delegate Sub DelegateUpdateLabel(ByVal szText As String)

    ''' <summary>
    ''' When called from a non-UI thread, the method invokes itself on lblDisplay's thread through
    ''' the delegate, so that second call takes the Else branch. Any exception raised by Invoke is
    ''' discarded.
    ''' </summary>
    Private Sub UpdateLabel(ByVal szText As String)
        If Me.lblDisplay.InvokeRequired = True Then
            Dim oMyDelegate As New DelegateUpdateLabel(AddressOf UpdateLabel)
            Try
                Me.lblDisplay.Invoke(oMyDelegate, New Object() {szText})
            Catch ex As Exception
            End Try
        Else
            Me.lblDisplay.Text = szText
        End If
    End Sub


    Private m_lSelectedClerk As Long
    Private m_bAllowTerminalRestriction As Boolean
    Private m_bDontAllowReasignment As Boolean

    Public ReadOnly Property AllowTerminalRestriction As Boolean
        Get
            Return m_bAllowTerminalRestriction
        End Get
    End Property

    Public ReadOnly Property SelectedClerk As Long
        Get
            Return m_lSelectedClerk
        End Get
    End Property

    Public ReadOnly Property OnlyAllowedOnEcr As Long 'Ecr ID
        Get
            If Not Me.comOnlyAllowedOnEcr.SelectedItemData Is Nothing Then
                Return CLng(Me.comOnlyAllowedOnEcr.SelectedItemData)
            Else
                Return 0 'no restriction
            End If
        End Get
    End Property


    ''' <summary>
    ''' Works like OnlyAllowedOnEcr, but reads the payment terminal combo.
    ''' </summary>
    Public ReadOnly Property PaymentOnlyOnECR As Long
        Get
            If Not Me.comPaymentTerminal.SelectedItemData Is Nothing Then
                Return CLng(Me.comPaymentTerminal.SelectedItemData)
            Else
                Return 0 'no restriction
            End If
        End Get
    End Property

    Public ReadOnly Property OnlyAllowedOnPosLocation() As Long
        Get
            If Not Me.comOnlyAllowedOnPosLocation.SelectedItemData Is Nothing Then
                Return CLng(Me.comOnlyAllowedOnPosLocation.SelectedItemData)
            Else
                Return 0  'no restriction
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the same reader type every time, whatever is selected on the form.
    ''' </summary>
    Public ReadOnly Property DeviceMethod As cKeyboardWedge.ReaderTypes
        Get
            Return cKeyboardWedge.ReaderTypes.ScottishIntervetCard
        End Get
    End Property

    Private Sub frmClerkEntry_OnCancelPressed(sender As Object, e As EventArgs) Handles MyClass.OnCancelPressed
        ' Clears ReturnString so that a cancelled dialog never hands back a partly typed PIN.
        ReturnString = String.Empty
        Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmClerkEntry_OnOKPressed(sender As Object, e As EventArgs) Handles MyClass.OnOKPressed
        OnCloseForm(Me.KeyPadControl1.Value)
    End Sub

    Private Sub OnCloseForm(ByVal szPin As String)
        ' The duplicate check runs only when reassignment is disallowed. Example: "1234" converts
        ' to 1234, which is above zero, so ClerkHasPin is asked. A positive answer shows the
        ' error, clears the keypad and leaves the form open. A PIN that converts to zero or less
        ' skips the check and is accepted.
        If m_bDontAllowReasignment = True Then
            Dim clsClerk = New cClerk
            Dim lPin As Long = StringToLong(szPin)
            If lPin > 0 AndAlso clsClerk.ClerkHasPin(m_lSelectedClerk, lPin) > 0 Then
                ShowError("Error", "Pin number already in use, please try another")
                KeyPadControl1.Value = ""
                Return
            End If
        End If
        ReturnString = szPin
        Me.CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Public Sub New(ByVal lSelectedClerk As Long, ByVal bAllowTerminalRestriction As Boolean, ByVal iDefaultFontSize As Single,
                   ByVal bDontAllowReasignment As Boolean)
        InitializeComponent()
        Me.SuspendLayout()

        Me.lblTerminalRestriction.Text = cUsrTxt.Txt("Terminal Restriction") & ":"
        Me.Label1.Text = cUsrTxt.Txt("Clerk") & ":"
        Me.Title = cUsrTxt.Txt("Allocate Clerk Pin")

        m_lSelectedClerk = lSelectedClerk
        m_bDontAllowReasignment = bDontAllowReasignment
        Dim clsClerk As New cClerk
        ' If FindCache returns Nothing, the three restriction values stay 0 and the clerk
        ' description label is left unchanged.
        Dim oClerk As cClerkRec = clsClerk.FindCache(lSelectedClerk)
        Dim lEcr As Integer
        Dim lLocation As Integer
        Dim lPaymentEcr As Integer
        If Not oClerk Is Nothing Then
            lEcr = oClerk.OnlyAllowedOnEcr
            lLocation = oClerk.OnlyAllowedOnPosLocation
            lPaymentEcr = oClerk.PaymentOnlyOnECR
            Me.lblClerkDescription.Text = oClerk.Description
        End If

        m_bAllowTerminalRestriction = bAllowTerminalRestriction
        Dim clsIRCFile = New cIRCFile
        ' The combos are filled before SelectedItemData is set further down, so the preselection
        ' has items to match against.
        clsIRCFile.InitCombo(Me.comOnlyAllowedOnEcr, "<NO RESTRICTION>", -1,
                             gblOptions.cThisECR)
        clsIRCFile.InitCombo(Me.comPaymentTerminal, "<NO RESTRICTION>", -1,
                             gblOptions.cThisECR)

        Dim clsLocations = New cLocations
        clsLocations.InitCombo(Me.comOnlyAllowedOnPosLocation, "<NO RESTRICTION>")

        Me.comOnlyAllowedOnEcr.SelectedItemData = lEcr
        Me.comOnlyAllowedOnPosLocation.SelectedItemData = lLocation
        Me.comPaymentTerminal.SelectedItemData = lPaymentEcr

        ' This only hides the controls. The restriction properties still return the values
        ' preselected from the clerk record.
        If Not m_bAllowTerminalRestriction Then
            Me.comOnlyAllowedOnEcr.Visible = False
            Me.comPaymentTerminal.Visible = False
            Me.comOnlyAllowedOnPosLocation.Visible = False
            Me.lblTerminalRestriction.Visible = False
            Me.lblPaymentRestriction.Visible = False
            Me.lblLocationRestriction.Visible = False
        End If

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Dim eTheme As CustomControl.fsButton.Themes
        Dim bBeepEnabled As Boolean = False
        ' With no current ECR, the global default theme is used and key-press beeps stay off.
        ' Otherwise the ECR's UseLocalButtonTheme flag decides between its own theme and the
        ' default.
        If Not gblOptions.cThisECR Is Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseLocalButtonTheme) = True Then
                eTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                eTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            bBeepEnabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.EnableKeyPress)
        Else
            eTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        Me.KeyPadControl1.InitStandardLayout(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bBeepEnabled, eTheme, cGlobalOptions.GetOption.DefaultFontName, iDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)
        ' Masks the keypad entry so the PIN is not shown in clear.
        Me.KeyPadControl1.Password = True
        Me.ResumeLayout(False)
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' Every keypad press calls ResetActivity, so typing counts as activity for the dialog.
        Me.ResetActivity()
    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) _
    Handles KeyPadControl1.OnButtonCancel
        ' Closes with Cancel without clearing ReturnString, unlike the form's own cancel handler.
        Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub


    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) _
    Handles KeyPadControl1.OnButtonEnter
        ' Passes the text carried by the keypad event rather than KeyPadControl1.Value. It goes
        ' through the same duplicate-PIN check as the OK button.
        OnCloseForm(e.Text)
    End Sub

End Class
