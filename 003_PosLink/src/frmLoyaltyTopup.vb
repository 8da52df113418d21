''' <summary>
''' Lets the operator type a cash amount on an on-screen keypad and credit it to a loyalty
''' customer's cashless account through a web-service top-up request. The constructor localises the
''' labels, picks the keypad's button theme and PIN mode, and shows the customer's name and current
''' balance from the record passed in. Pressing Enter runs DoTopup, which parses the keypad value,
''' sends the request and, on success, adds the amount to that record's awarded cash. Only then does
''' the form close with OK. Any failure leaves the form open with the message in the status label,
''' and either cancel path closes it with Cancel.
''' </summary>
Public Class frmLoyaltyTopup

    ''' <summary>
    ''' The loyalty record supplied by the caller; DoTopup adds each successful top-up amount to its
    ''' m_dAwardedCash.
    ''' </summary>
    Private m_objLoyInfo As EposDatabase.cTransactionItems.cLoyaltyInfo

    Public Sub New(ByVal objLoyInfo As EposDatabase.cTransactionItems.cLoyaltyInfo)

        MyBase.New()                                ' default constructor
        Call InitializeComponent()
        Dim gblCurrency As EposDatabase.cGlobalSettings.cCurrencySettings
        ' These currency settings are only used for the symbol shown in front of the current
        ' balance.
        gblCurrency = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.Currency)

        Label2.Text = EposDatabase.cUsrTxt.Txt("Name") & ":"
        lblStatus.Text = EposDatabase.cUsrTxt.Txt("Enter Value To TopUp")

        Label4.Text = EposDatabase.cUsrTxt.Txt("Current Balance") & ":"

        Me.Title = EposDatabase.cUsrTxt.Txt("CashLess Topup")

        m_objLoyInfo = objLoyInfo


        Dim lbutTheme As CustomControl.fsButton.Themes
        ' Stays False when there is no ECR record, so the keypad then never reads the PIN from the
        ' keyboard.
        Dim lbPIN As Boolean = False

        'do we want to read pin from keyboard
        If Not mainModule.gblOptions.cThisECR Is Nothing Then
            ' The ECR's own button theme is used only when its flag is set; otherwise, and when
            ' there is no ECR record, the global default theme applies.
            If mainModule.gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.bitUseEcrButtonTheme) Then
                lbutTheme = mainModule.gblOptions.cThisECR.ThisEcrButtonTheme

            Else
                lbutTheme = EposDatabase.cGlobalOptions.GetOption().DefaultTheme

            End If
            lbPIN = mainModule.gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.bitPinFromKB)
        Else
            lbutTheme = EposDatabase.cGlobalOptions.GetOption().DefaultTheme

        End If


        ' The keypad echoes keystrokes into lblDisplay, and its Value is the text that DoTopup
        ' later parses.
        KeyPadControl1.InitStandardLayout(lblDisplay, EposDatabase.cGlobalOptions.GetOption().m_ButtonColour, _
                                                                 EposDatabase.cGlobalOptions.GetOption().m_ButtonTextColour, _
                                                                 lbPIN, _
                                                                 lbutTheme, _
                                                                 EposDatabase.cGlobalOptions.GetOption().DefaultFontName, _
                                                                 CType(GetDefaultFontSize(), Single), _
                                                                 EposDatabase.cGlobalOptions.GetOption().DefaultFontStyle, _
                                                                 False, _
                                                                 EposDatabase.cGlobalOptions.GetOption().m_TextColour)

        lblName.Text = m_objLoyInfo.Name

        ' "#0.00" always gives at least one whole digit and two decimals, so 5 shows as 5.00 and
        ' 0.5 as 0.50.
        lblCurrentBal.Text = gblCurrency.CurrencySymbol & Format(m_objLoyInfo.CashAvailable, "#0.00")

    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        Call CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ' When DoTopup fails the form stays open, so the operator can correct the amount and press
        ' Enter again.
        If DoTopup() Then
            ' The caller receives the raw keypad text rather than the parsed number.
            ReturnString = KeyPadControl1.Value
            Call CloseForm(DialogResult.OK)
        End If
  
    End Sub

    Private Sub frmLoyaltyTopup_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Call CloseForm(DialogResult.Cancel)
    End Sub


    Private Function DoTopup() As Boolean
        ' we topup the loyalty customer account and fill the m_objLoyInfo record with the new values
        Dim lbRV As Boolean

        ' A new request object is built for each Enter press and disposed after the attempt.
        Dim lCashLess As New PosLink.cPosLinkLoyaltyRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption().CompanyCode, _
                                                                         EposDatabase.cGlobalOptions.GetOption().LocationCode, _
                                                                         EposDatabase.cGlobalOptions.GetOption().WebServiceUserName, _
                                                                         EposDatabase.cGlobalOptions.GetOption().WebServicePassword, _
                                                                         mainModule.gblOptions.objLicenceInfo, _
                                                                         mainModule.gblOptions.szVersionString, _
                                                                         mainModule.gblOptions.objProxyDetails)
        Dim lszError As String = ""

        If lszError.Length = 0 Then

            Dim lDouble As Double
            Try
                ' Text that CDbl cannot convert, such as an empty entry, becomes 0 and is then
                ' reported as no cash entered.
                lDouble = CDbl(KeyPadControl1.Value)
            Catch ex As Exception
                lDouble = 0
            End Try

            ' Zero and negative amounts are rejected before any web-service call is made.
            If lDouble > 0 Then
                Dim lLastReqResult As SoapApis.Loyalty.ServiceCallResult
                lLastReqResult = lCashLess.TopUpCash(m_objLoyInfo.m_lCustomerNo, lDouble)

                If (lLastReqResult.m_eErrorCode = SoapApis.Loyalty.eNumErrorStatus.Success) Then
                    ' The record changes only on Success, so with 10.00 already awarded, a top-up
                    ' of 5 leaves 15.00.
                    m_objLoyInfo.m_dAwardedCash = m_objLoyInfo.m_dAwardedCash + lDouble
                Else
                    ' The service's own error text goes on a new line under the localised heading.
                    lszError = EposDatabase.cUsrTxt.Txt("Web Service Error") & vbCrLf & lLastReqResult.m_szError
                End If
            Else
                lszError = EposDatabase.cUsrTxt.Txt("No Cash Entered")
            End If
        End If

        Call lCashLess.Dispose()
        lCashLess = Nothing

        ' Any message set above makes the top-up count as failed and is shown in place of the
        ' prompt.
        If lszError.Length > 0 Then
            lblStatus.Text = lszError
            lbRV = False
        Else
            lbRV = True
        End If
        DoTopup = lbRV
    End Function

End Class
