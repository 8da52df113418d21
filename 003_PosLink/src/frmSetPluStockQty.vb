' Popup dialog that edits one PLU stock record. The constructor fills the title, labels, keypad
' styling, keyed quantity and radio buttons from the record it is given. The keypad Enter key or
' the base OK button copies the radios and the keyed value back into m_objPluStockRec and closes
' with OK. Either cancel path closes with Cancel and a ReturnString of "0". The first data key
' switches countdown on, and m_bCountdownKeyed records that this has happened.
Imports EposDatabase
Imports CustomControl
Imports System.ComponentModel
Imports EposComms

Public Class frmSetPluStockQty
    Inherits frmPopupBase
    ''' <summary>
    ''' The constructor replaces this default with the record it receives, then reads that record's
    ''' fields, so the argument must not be Nothing even though the group-title check allows it.
    ''' </summary>
    Public m_objPluStockRec As New cPluStockRec
    Private m_bCountdownKeyed As Boolean
    Public Property DecimalPlaces() As Integer
        Get
            Return KeyPadControl1.DecimalPlaces
        End Get
        Set(ByVal value As Integer)
            KeyPadControl1.DecimalPlaces = value
        End Set
    End Property

    Private Sub KeyPadControl1_OnButton(ByVal sender As System.Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' Only key types that sort below FunctionButton set countdown on; Enter, Cancel and other
        ' function keys do not.
        If e.KeyType < fsButton.eButtonTypes.FunctionButton Then
            ' This tests a form flag, not the radio, so once a key has set it, later keys do
            ' not re-select Enabled.
            If m_bCountdownKeyed = False Then
                m_bCountdownKeyed = True
                RdoCountDownEnabled.Checked = True
            End If
        End If
    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As System.Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As System.Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ' This mirrors the base OK handler, so the two must be kept in step. Val reads the leading
        ' number, so "12.5" stores 12.5 and an empty display stores 0.
        m_objPluStockRec.m_bEnablePluCountdown = RdoCountDownEnabled.Checked
        m_objPluStockRec.m_bPhohibitSaleBelowZero = rdoDisabledOnZero.Checked
        m_objPluStockRec.PluCountDownQty = Val(KeyPadControl1.Value)
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Despite the handler names, these handle this form's own base-class OK and Cancel events.
    ''' </summary>
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        m_objPluStockRec.m_bEnablePluCountdown = RdoCountDownEnabled.Checked
        m_objPluStockRec.m_bPhohibitSaleBelowZero = rdoDisabledOnZero.Checked
        m_objPluStockRec.PluCountDownQty = Val(KeyPadControl1.Value)
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    Sub New(ByVal dbPlu As cPlu, ByVal dbPluStock As cPluStockRec, ByVal bDisablePLUOnZeroQtyDefault As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim sGroup As String = String.Empty
        ' A group-type record gets a title suffix from its offset; for example, offset 3 gives "
        ' Group 3".
        If Not dbPluStock Is Nothing AndAlso dbPluStock.m_eType = cPluStockRec.eNumCountDownType.Group Then
            sGroup = " Group " & CStr(dbPluStock.m_lOffset)
        End If
        Me.Title = cUsrTxt.Txt("Plu Stock For") + ": " & dbPlu.StringValue("Description") & sGroup
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        GroupDisable.Text = cUsrTxt.Txt("Auto Disable")
        rdoEnabledOnZero.Text = cUsrTxt.Txt("Plu Stays Enabled On Zero Qty")
        rdoDisabledOnZero.Text = cUsrTxt.Txt("Disable Plu On Zero Qty")
        groupCountDown.Text = cUsrTxt.Txt("Countdown")
        RdoCountDownDisabled.Text = cUsrTxt.Txt("Countdown Disabled")
        RdoCountDownEnabled.Text = cUsrTxt.Txt("Countdown Enabled")

        m_objPluStockRec = dbPluStock

        Dim eButtonTheme As fsButton.Themes
        Dim bGraphics As Boolean = False
        ' With no ECR record the global default theme is used and graphics stay off; with one, its
        ' specific-layout flag decides between its own theme and the default.
        If Not gblOptions.cThisECR Is Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseSpecificLayout) Then
                eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            bGraphics = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.Graphics)
        Else
            eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bGraphics, eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)

        ' A zero quantity is not written, so the keypad keeps its own starting value instead of
        ' showing "0".
        If m_objPluStockRec.PluCountDownQty <> 0 Then
            KeyPadControl1.Value = CStr(m_objPluStockRec.PluCountDownQty)
        End If

        RdoCountDownEnabled.Checked = m_objPluStockRec.m_bEnablePluCountdown
        RdoCountDownDisabled.Checked = Not m_objPluStockRec.m_bEnablePluCountdown
        rdoDisabledOnZero.Checked = m_objPluStockRec.m_bPhohibitSaleBelowZero
        rdoEnabledOnZero.Checked = Not m_objPluStockRec.m_bPhohibitSaleBelowZero
        ' If countdown is already enabled, digit keys leave the radios alone. If it is disabled,
        ' the first digit key switches it to Enabled.
        m_bCountdownKeyed = m_objPluStockRec.m_bEnablePluCountdown
    End Sub
End Class
