' Shows each currency media with its exchange rate and update date. The operator can fetch the
' latest rates for every row, or double-click a row to edit one rate. Media numbers whose rate
' actually changed are collected in a hashtable. On OK, every row's rate and date are saved to the
' media table. If any rate changed, one line per changed media is also written to a PosLink
' exchange-rates command file for the current session. The caller can read MediasChanged after the
' dialog closes.
Imports EposDatabase
Imports CustomControl
Public Class frmExchRates

    Private m_arrMedias As ArrayList = Nothing
    ''' <summary>
    ''' This is used as a set keyed by media number, with Nothing values, so a media changed several
    ''' times is recorded once.
    ''' </summary>
    Private m_arrMediasChanged As New Hashtable
    Private m_iCurrentSession As Integer

    ''' <summary>
    ''' Returns the form's own hashtable reference, which the refresh and edit handlers fill.
    ''' </summary>
    Public Function MediasChanged() As Hashtable
        Return m_arrMediasChanged
    End Function

    Public Sub New(ByVal arrMedias As ArrayList, ByVal iCurrentSession As Integer)
        MyBase.New()

        m_arrMedias = arrMedias
        m_iCurrentSession = iCurrentSession
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        SetControlFonts()

        'Add any initialization after the InitializeComponent() call.
        btnGetAllLatestRates.Text = cUsrTxt.Txt("Get Latest Rates")
        Title = cUsrTxt.Txt("Exchange Rates")

        lstCurrencys.AddCol(1, 1, "XXXXXXXXXXXXXXXXXXXXX,", StringAlignment.Near, "")
        lstCurrencys.AddCol(2, 1, "DD/MM/YY HH:MM:SS.", StringAlignment.Near, "")
        lstCurrencys.AddCol(3, 1, "00.0000000", StringAlignment.Near, "")
        ' The beep setting is applied only when an ECR record is loaded; otherwise both controls
        ' keep their defaults.
        If gblOptions.cThisECR IsNot Nothing Then
            btnGetAllLatestRates.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.BeepDisabled)
            lstCurrencys.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.BeepDisabled)
        End If
    End Sub

    Private Sub frmExchRates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lstItem As RoundedListview.RoundedListViewItem
        Dim cMed As cMediaRec

        lstCurrencys.ClearItems()
        lstCurrencys.ItemPadding = 10
        If m_arrMedias IsNot Nothing AndAlso m_arrMedias.Count > 0 Then
            ' Each row stores its cMediaRec in ItemData, which the other handlers cast back. The
            ' list stays empty when arrMedias is Nothing or empty.
            For Each cMed In m_arrMedias
                lstItem = New CustomControl.RoundedListview.RoundedListViewItem
                lstItem.SetItem(1, 1, cMed.Description)
                lstItem.SetItem(2, 1, cMed.m_dtExchUpdateDate)
                lstItem.SetItem(3, 1, cMed.m_dExchRate)
                lstItem.ItemData = cMed
                lstCurrencys.AddItem(lstItem)
            Next
        End If
        lstCurrencys.SizeToCols(1)
    End Sub

    Private Sub btnGetAllLatestRates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetAllLatestRates.Click
        Dim lstItem As RoundedListview.RoundedListViewItem
        Dim cMed As cMediaRec
        Dim cConv As New cCurrencyConverter()
        Dim oldRate As Double = 0
        Dim gblBaseCurSettings As cGlobalSettings.cCurrencySettings = CType(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.CurrencyType), cGlobalSettings.cCurrencySettings)
        cConv.AdjustToLocalTime = True
        For Each lstItem In lstCurrencys.GetItems
            cMed = CType(lstItem.ItemData, cMediaRec)
            ' The old rate is kept so that only a real change marks the media. For example, a rate
            ' of 1.25 refreshed to 1.25 still updates the date but is not added to the changed
            ' set.
            oldRate = cMed.m_dExchRate
            Dim cRateData As cCurrencyData = cConv.GetCurrencyData(gblOptions.szAppPath, gblBaseCurSettings.BaseCurrency, cMed.OtherCurrencyType, cGlobalOptions.GetOption.CompanyCode, True)
            ' A Nothing result, or a rate of zero or less, leaves both the row and the record
            ' untouched.
            If cRateData IsNot Nothing AndAlso cRateData.Rate > 0 Then
                ' This updates the same cMediaRec object held in ItemData, so the OK handler later
                ' saves these values.
                cMed.m_dExchRate = cRateData.Rate
                cMed.m_dtExchUpdateDate = cRateData.TradeDate
                lstItem.SetItem(2, 1, cRateData.TradeDate)
                lstItem.SetItem(3, 1, cRateData.Rate)
                If oldRate <> cMed.m_dExchRate AndAlso Not m_arrMediasChanged.ContainsKey(cMed.m_lMediaNo) Then
                    m_arrMediasChanged.Add(cMed.m_lMediaNo, Nothing)
                End If
            End If
        Next
        lstCurrencys.Refresh()
    End Sub

    Private Sub lstCurrencys_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCurrencys.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub


    Private Sub lstCurrencys_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCurrencys.OnItemDoubleClicked
        If e.Item IsNot Nothing Then
            ' The rate is read before the edit dialog opens so it can be compared with the edited
            ' record afterwards.
            Dim oldRate As Double = CType(e.Item.ItemData, cMediaRec).m_dExchRate
            Dim form As New frmEditExchRate(CType(e.Item.ItemData, cMediaRec))
            form.StartPosition = FormStartPosition.CenterParent
            form.ShowDialog()
            Dim cEditMed As cMediaRec = form.MediaRec
            If cEditMed.m_dExchRate <> oldRate AndAlso Not m_arrMediasChanged.ContainsKey(cEditMed.m_lMediaNo) Then
                m_arrMediasChanged.Add(cEditMed.m_lMediaNo, Nothing)
            End If
            ' ItemData is replaced with the dialog's record, so OK saves the edited values even
            ' when the rate itself is unchanged.
            e.Item.ItemData = form.MediaRec
            e.Item.SetItem(2, 1, form.MediaRec.m_dtExchUpdateDate)
            e.Item.SetItem(3, 1, form.MediaRec.m_dExchRate)
            form.Dispose()
            lstCurrencys.Refresh()
        End If
    End Sub

    Private Sub lstCurrencys_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCurrencys.OnOkPressed
        Dim cMedia As New cMedia
        Dim cMedRec As cMediaRec
        Dim lstItem As RoundedListview.RoundedListViewItem
        Dim gblBaseCurSettings As cGlobalSettings.cCurrencySettings = CType(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.CurrencyType), cGlobalSettings.cCurrencySettings)
        ' Every row is written back, changed or not. Close runs after each Find, whether or not a
        ' matching media was found.
        For Each lstItem In lstCurrencys.GetItems
            cMedRec = CType(lstItem.ItemData, cMediaRec)
            If cMedia.Find("MediaNo=" & cMedRec.m_lMediaNo, False) Then
                cMedia.Edit()
                cMedia.SetFields("ExchRate", cMedRec.m_dExchRate)
                cMedia.SetFields("ExchUpdateDate", cMedRec.m_dtExchUpdateDate)
                cMedia.Update()
            End If
            cMedia.Close()
        Next
        ' The command file is only built when at least one rate changed, and only the changed
        ' media get a line.
        If m_arrMediasChanged.Count > 0 Then
            Dim cmdFile As New cPosLinkCommandFile(gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.BusinessDate, cPosLinkCommandFile.eNumPosLinkCommands.PosLink_Cmd_Exchange_Rates, gblOptions.cThisECR, m_iCurrentSession)
            If cmdFile.Open Then
                For Each lstItem In lstCurrencys.GetItems
                    cMedRec = CType(lstItem.ItemData, cMediaRec)
                    If m_arrMediasChanged.ContainsKey(cMedRec.m_lMediaNo) Then
                        ' Each line is formatted relative to the base currency read from the
                        ' global currency settings.
                        Dim szLine As String = cMedRec.ExchangeSendString(gblBaseCurSettings.BaseCurrency)
                        cmdFile.AddLine(szLine)
                    End If
                Next
            End If
            ' Close is called even when Open returned False.
            cmdFile.Close()
            cmdFile = Nothing
        End If
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

End Class
