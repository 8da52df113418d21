' Lets the operator key in a number of loyalty points, converts them to cash at a fixed per-point
' worth, and shows that value live as keys are pressed. On Enter it checks the entry against the
' minimum redemption, the sale subtotal and the cash worth of the customer's balance. If every
' check passes, it returns the keyed points text in ReturnString and closes with OK. The caller
' reads the cash amount from RedeemValue. In refund mode the subtotal's sign is reversed and only
' the subtotal check applies.
Imports CustomControl

Public Class frmLoyaltyRedeemPoints

    Private m_szName As String
    Private m_dOnePointWorth As Double
    ''' <summary>
    ''' Recomputed by GetRedemptionVal after every key press, and read by both the Enter checks and
    ''' RedeemValue.
    ''' </summary>
    Private m_dRedemptionValue As Double
    Private m_iOpenPointsBalance As Integer
    Private m_iLoyaltyMinRedemption As Integer
    Private m_dOpenCashBal As Double
    Private m_dSubTotal As Double
    Private m_bIsRefund As Boolean

    Private m_objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings

    Public Sub New(ByVal szName As String, ByVal iOpenPointsBalance As Integer, ByVal dOnePointWorth As Double, ByVal iLoyaltyMinSpend As Integer, _
                   ByVal dSubTotal As Double, ByVal bIsRefund As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim objGlobal As New EposDatabase.cGlobalSettings
        m_objCurrencySettings = objGlobal.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.CURRENCY_SETTINGS)

        m_szName = szName
        m_dOnePointWorth = dOnePointWorth
        m_iOpenPointsBalance = iOpenPointsBalance
        m_iLoyaltyMinRedemption = iLoyaltyMinSpend
        ' Cash worth of the whole balance, used as a ceiling on Enter; for example, 250 points at
        ' 0.02 gives 5.00.
        m_dOpenCashBal = m_iOpenPointsBalance * m_dOnePointWorth
        m_dSubTotal = dSubTotal
        m_bIsRefund = bIsRefund
        If m_bIsRefund Then
            ' Every later display and the Enter comparison against the subtotal use this negated
            ' value.
            m_dSubTotal = m_dSubTotal * -1  '  flip it for refund
        End If


        Label2.Text = EposDatabase.cUsrTxt.Txt("Name") & ":"
        Label4.Text = EposDatabase.cUsrTxt.Txt("Current Balance") & ":"
        '  set keypad theme
        Dim eTheme As fsButton.Themes
        Dim bUseTouchStyle As Boolean = False
        ' With no current ECR record, the default theme is used and touch style stays False.
        If Not gblOptions.cThisECR Is Nothing Then
            If gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.USE_SPECIFIED_THEME) Then
                eTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                eTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            End If
            bUseTouchStyle = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.USE_TOUCH_KEYBOARD)
        Else
            eTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitStandardLayout(lblDisplay, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour, _
                                          bUseTouchStyle, eTheme, EposDatabase.cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle, _
                                          False, EposDatabase.cGlobalOptions.GetOption.m_TextColour)
        ' Points are whole numbers, so the keypad allows no decimals.
        KeyPadControl1.DecimalPlaces = 0

        lblName.Text = m_szName
        lblCurrentBal.Text = m_iOpenPointsBalance

        lblBalanceToPay.Text = m_objCurrencySettings.CurrencySymbol & m_dSubTotal.ToString("#0.00")
        lblCashVal.Text = m_objCurrencySettings.CurrencySymbol & m_dOpenCashBal.ToString("#0.00")

        ' Sets the redemption value and label from the keypad's starting value, so Enter can be
        ' pressed before any digit is typed.
        GetRedemptionVal()
    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        If Not m_bIsRefund Then
            ' A minimum of zero or less turns this check off; refunds skip it entirely.
            If m_iLoyaltyMinRedemption > 0 AndAlso EposDatabase.cUtilities.StringToLong(KeyPadControl1.Value) < m_iLoyaltyMinRedemption Then
                ShowError("Error", "Points Redeemed Must Be >= " & m_iLoyaltyMinRedemption)
                Exit Sub
            End If
        End If


        ' This check applies in both sale and refund modes.
        If m_dRedemptionValue > m_dSubTotal Then
            ShowError("Error", "Points Redemption Value Cannot Exceed " & m_objCurrencySettings.CurrencySymbol & m_dSubTotal.ToString("#0.00"))
            Exit Sub
        End If

        If Not m_bIsRefund Then
            ' For example, with a balance worth 5.00, entering 300 points at 0.02 gives 6.00 and
            ' is rejected.
            If m_dRedemptionValue > m_dOpenCashBal Then
                ShowError("Error", "Points Redemption Value Cannot Exceed " & m_objCurrencySettings.CurrencySymbol & m_dOpenCashBal.ToString("#0.00"))
                Exit Sub
            Else
                ' The point count as typed is returned, not its cash value.
                ReturnString = KeyPadControl1.Value
            End If
        Else
            ReturnString = KeyPadControl1.Value
        End If


        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub frmLoyaltyTopup_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' Recalculating on every key keeps the value checked by Enter equal to the one on screen.
        GetRedemptionVal()
    End Sub

    Public ReadOnly Property RedeemValue() As Double
        Get
            Return m_dRedemptionValue
        End Get

    End Property

    Private Sub GetRedemptionVal()
        Dim iPointsToRedeem As Integer = EposDatabase.cUtilities.StringToInt(KeyPadControl1.Value)
        ' For example, 125 points at 0.02 gives 2.50; exact halves use .NET's default
        ' round-to-even.
        m_dRedemptionValue = Math.Round(iPointsToRedeem * m_dOnePointWorth, 2)
        lblRedemptionCashValue.Text = m_objCurrencySettings.CurrencySymbol & m_dRedemptionValue.ToString("#0.00")
    End Sub
End Class
