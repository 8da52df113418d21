''' <summary>
''' A popup that shows a prompt above one row of keypad buttons, with captions taken from
''' cUsrTxt.Txt, and records which button column was pressed before closing. Each constructor stores
''' a new GUID string, exposed as SessionGUID. The constructors also set the button theme, colour,
''' fonts and beep from global options, and the current ECR's flags can override the theme and the
''' beep. SetAck may be called from another thread; it marshals onto the form's thread, swaps the
''' prompt for the response, marks the help call acknowledged and cuts the buttons down to a single
''' OK. The button helpers all go through ButtonText, which needs button 1 set first.
''' </summary>
Public Class frmHelpCall : Inherits frmPopupBase

    Dim m_ButtonColour As System.Drawing.Color
    Private Delegate Sub DelegateSetAck(ByVal iFromEcr As Integer, ByVal szResp As String)
    Dim m_bCloseForm As Boolean = False
    Dim m_szGUID As String = String.Empty
    Dim m_bHelpCallHasAck As Boolean

    Public Sub Decativate()
        m_bCloseForm = True
    End Sub


    Public ReadOnly Property SessionGUID As String
        Get
            Return m_szGUID
        End Get
    End Property

    Public Property HelpCallHasAck As Boolean
        Get
            Return m_bHelpCallHasAck
        End Get
        Set(value As Boolean)
            m_bHelpCallHasAck = value
        End Set
    End Property

    ''' <summary>
    ''' In message-only mode there is one OK button and the auto-close timeout is set. Otherwise
    ''' Confirm and Cancel are shown and no timeout is set here.
    ''' </summary>
    Public Sub InitAlert(ByVal bMsgOnly As Boolean, iTimeOut As Integer)
        If bMsgOnly Then
            ButtonText(1, cUsrTxt.Txt("OK"))
            AutoCloseTimeOut = iTimeOut
        Else
            ButtonText(1, cUsrTxt.Txt("Confirm"))
            ButtonText(2, cUsrTxt.Txt("Cancel"))
        End If

    End Sub
    ''' <summary>
    ''' When called off the form's thread, this re-enters itself through Invoke with the same
    ''' arguments. Any exception from Invoke is caught and ignored, so the form is left unchanged.
    ''' </summary>
    Public Sub SetAck(ByVal iFromEcr As Integer, ByVal szResp As String)
        If Me.InvokeRequired Then
            Dim dlg As New DelegateSetAck(AddressOf SetAck)
            Try
                Me.Invoke(dlg, iFromEcr, szResp)

            Catch ex As Exception
            End Try
        Else
            'Put up the ack
            If szResp.Length = 0 Then szResp = cUsrTxt.Txt("Request Acknowledged")
            ' Before this point, an empty response is replaced by the localized "Request
            ' Acknowledged" text.
            HelpCallHasAck = True
            Me.Prompt = szResp

            ' initOK resets the keypad to the single OK key, so any Cancel key from an earlier
            ' init is removed.
            initOK()
        End If


    End Sub

    Public Sub initOKCancel()
        ButtonText(1, cUsrTxt.Txt("OK"))
        ButtonText(2, cUsrTxt.Txt("Cancel"))
    End Sub

    Public Property SizeToFit() As Boolean
        Get
            Return KeyPadControl1.SizeToFit
        End Get
        Set(ByVal value As Boolean)
            KeyPadControl1.SizeToFit = value
        End Set
    End Property

    Public Sub initYesNo()
        ButtonText(1, cUsrTxt.Txt("Yes"))
        ButtonText(2, cUsrTxt.Txt("No"))
    End Sub

    Public Sub initContinueCancel()
        ButtonText(1, cUsrTxt.Txt("Continue"))
        ButtonText(2, cUsrTxt.Txt("Cancel"))
    End Sub

    Public Sub initRetryCancel()
        ButtonText(1, cUsrTxt.Txt("Retry"))
        ButtonText(2, cUsrTxt.Txt("Cancel"))
    End Sub

    Public Sub initOK()
        ButtonText(1, cUsrTxt.Txt("OK"))
    End Sub


    ''' <summary>
    ''' Button 1 resets the keypad to one column and clears its keys, so later buttons must be set
    ''' after it. Other numbers only widen Cols: calling 1 then 2 gives Cols 1, then 2. The key goes
    ''' in column iButton, row 1, using the form's button colour.
    ''' </summary>
    Public Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String)
        If iButton = 1 Then
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If
        If (KeyPadControl1.Cols < iButton) Then KeyPadControl1.Cols = CInt(iButton)
        Me.KeyPadControl1.InitKey(CInt(iButton), 1, m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.PRINTABLE, szCaption, Nothing, CustomControl.Theme.ImagePosition.Center, False, 1, String.Empty, Nothing, 0)

    End Sub

    ''' <summary>
    ''' Global options are read without checking OptionsInitalized. ECR flag 37 picks the ECR's own
    ''' theme over the default theme, and flag 8 turns off the beep.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_szGUID = Guid.NewGuid().ToString
        KeyPadControl1.Rows = 1
        KeyPadControl1.Cols = 1

        m_ButtonColour = cGlobalOptions.GetOption.m_ButtonColour

        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eAllowPerEcrButtonThemes_37) Then
                KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eEcrDisableBeep_8)
        Else
            KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyPadControl1.FontSize = GetDefaultFontSize()
        KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour

    End Sub
    ''' <summary>
    ''' Option work is skipped in design mode. If options are not initialized, only the colour falls
    ''' back to light gray. The ECR theme is applied after the default, so it takes precedence.
    ''' </summary>
    Public Sub New(ByVal szTitle As String, ByVal szPrompt As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_szGUID = Guid.NewGuid().ToString
        Me.Prompt = szPrompt
        Me.Title = szTitle
        KeyPadControl1.Rows = 1
        KeyPadControl1.Cols = 1

        If Not Me.DesignMode Then
            If cGlobalOptions.OptionsInitalized Then
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
                m_ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
                KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                KeyPadControl1.FontSize = GetDefaultFontSize()
                KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
            Else
                m_ButtonColour = Drawing.Color.LightGray
            End If

            If gblOptions.cThisECR IsNot Nothing Then
                If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eAllowPerEcrButtonThemes_37) Then KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eEcrDisableBeep_8)
            End If
        End If


    End Sub

    Public Property ButtonSelected As frmPopupBase.eButtonSelected
        Get
            Return m_eSelected
        End Get
        Set(value As frmPopupBase.eButtonSelected)
            m_eSelected = value
        End Set
    End Property


    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' The column of the pressed key is cast straight to eButtonSelected, so column 1 or 2
        ' becomes the enum member with that value. The form always closes with OK, and callers
        ' tell the buttons apart through ButtonSelected. The timer is stopped first so auto-close
        ' does not fire as well.
        m_eSelected = CType(e.Col, frmPopupBase.eButtonSelected)
        StopTimer()
        CloseForm(DialogResult.OK)
    End Sub


End Class
