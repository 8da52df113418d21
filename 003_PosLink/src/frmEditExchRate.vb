' Lets the user view and edit one media record's exchange rate and last trade date, or fill them
' from a currency converter. Load copies the record's values into the text boxes and keeps a
' snapshot of them. Only OK writes back to the record, so Cancel leaves it unchanged. Get Latest
' Rate fills only the text boxes, and OK must still be pressed to keep the values.
Imports EposDatabase
Public Class frmEditExchRate
    Private m_objMediaRec As cMediaRec
    ''' <summary>
    ''' These hold the rate and date as loaded, so OK can tell whether the rate changed while the
    ''' date was left alone.
    ''' </summary>
    Private m_dOrigRate As Double = 0
    Private m_dtOrigDate As Date
    Public Sub New(ByVal objMediaRec As cMediaRec)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        btnGetRate.Text = cUsrTxt.Txt("Get Latest Rate")
        Label9.Text = cUsrTxt.Txt("Exch Rate") + ":"
        Label10.Text = cUsrTxt.Txt("Last Trade Date") + ":"
        Me.Title = cUsrTxt.Txt("Edit Exchange Rate")
        ' The record is kept and exposed through MediaRec, which is where the caller reads the
        ' edited values after OK.
        m_objMediaRec = objMediaRec
        btnGetRate.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableButtonBeeps)
    End Sub
    ReadOnly Property MediaRec() As cMediaRec
        Get
            Return m_objMediaRec
        End Get
    End Property
    Private Sub frmExchRates_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtExchRate.Text = m_objMediaRec.m_dExchRate
        txtLastTradeDate.Text = m_objMediaRec.m_dtExchUpdateDate
        m_dOrigRate = m_objMediaRec.m_dExchRate
        m_dtOrigDate = m_objMediaRec.m_dtExchUpdateDate

    End Sub

    Private Sub frmEditExchRate_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmEditExchRate_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' An empty date is allowed and keeps the stored date. Any other text must parse as a date,
        ' or the form stays open.
        If txtLastTradeDate.Text <> "" AndAlso Not IsDate(txtLastTradeDate.Text) Then
            Dim oMsg As New frmMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Invalid Date"))
            oMsg.initOK()
            oMsg.ShowDialog()
            oMsg.Dispose()
            Exit Sub
        End If
        ' The rate is written before the date is handled, so it is saved even when the date box is
        ' empty.
        m_objMediaRec.m_dExchRate = txtExchRate.DoubleValue
        If txtLastTradeDate.Text <> "" Then
            m_objMediaRec.m_dtExchUpdateDate = CDate(txtLastTradeDate.Text)
        End If
        ' If the rate changed but the date still equals the loaded one (left alone or cleared),
        ' the date is set to today at midnight. For example, if the rate goes from 1.25 to 1.30
        ' and the date is untouched, today's date is stored; a newly typed date is kept instead.
        If m_dOrigRate <> txtExchRate.DoubleValue AndAlso m_dtOrigDate = m_objMediaRec.m_dtExchUpdateDate Then
            m_objMediaRec.m_dtExchUpdateDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
        End If

        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub btnGetRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetRate.Click
        Dim oCurrencyConvertor As New cCurrencyConverter
        Dim oCurrData As cCurrencyData
        Dim bOk As Boolean = False

        Dim oSettings As cGlobalSettings.cCurrencySettings = DirectCast(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.Currency), cGlobalSettings.cCurrencySettings)
        oCurrencyConvertor.AdjustToLocalTime = True
        ' Asks for the rate of the record's other currency against the configured base currency,
        ' with times adjusted to local time.
        oCurrData = oCurrencyConvertor.GetCurrencyData(gblOptions.szAppPath, oSettings.BaseCurrency, m_objMediaRec.OtherCurrencyType, cGlobalOptions.GetOption.CompanyCode, True)
        If oCurrData Is Nothing = False Then
            Dim szRateMsg As String = ""
            ' A missing result or a rate of zero or less counts as failure and leads to the error
            ' message below.
            If oCurrData.Rate > 0 Then
                szRateMsg &= cUsrTxt.Txt("From") & ": " & oCurrData.TargetCode & vbCrLf
                szRateMsg &= cUsrTxt.Txt("To") & ": " & oCurrData.BaseCode & vbCrLf
                szRateMsg &= cUsrTxt.Txt("Rate") & ": " & oCurrData.Rate & vbCrLf
                szRateMsg &= cUsrTxt.Txt("Date") & ": " & oCurrData.TradeDate & vbCrLf
                Dim oMsg As New frmMsgBox(cUsrTxt.Txt("Currency"), szRateMsg)
                oMsg.initOK()
                oMsg.ShowDialog()
                oMsg.Dispose()
                bOk = True
                txtExchRate.Text = oCurrData.Rate
                txtLastTradeDate.Text = oCurrData.TradeDate
            End If
        End If

        If bOk = False Then
            Dim oMsg As New frmMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Unable To Get Latest Rate"))
            oMsg.initOK()
            oMsg.ShowDialog()
            oMsg.Dispose()
        End If
    End Sub
End Class
