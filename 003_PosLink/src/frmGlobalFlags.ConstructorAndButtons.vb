' Prepares the global-options form by filling its many drop-downs in the constructor and handles
' the form's OK, Cancel and Delete actions and its web-service buttons. The constructor fills
' combos through database helper classes, then builds the shared font-size, font-style, printer
' and weight-unit lists. OK and Delete hand off to SaveRecord and DeleteRecord, while Cancel
' reloads the global options and flags only when m_bCacheBackOldOptions is True. The web-service
' buttons read company, location, credential and URL values straight from the text boxes, so they
' act on edits that have not been saved yet.
Imports PosLink
Imports EposDatabase
Imports EposDatabase.cFunctions
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cGlobalFlags
Imports EposDatabase.cReportTotals

Imports CustomControl
Imports SoapApis


Namespace Global.PosLink
Partial Public Class frmGlobalFlags
    Inherits frmProgramBase


    ''' <summary>
    ''' Read only by the Cancel handler: when True, cancelling re-caches cGlobalOptions and
    ''' cGlobalFlags. It starts as False, so Cancel does nothing extra unless it is set.
    ''' </summary>
    Private m_bCacheBackOldOptions As Boolean = False
    ''' <summary>
    ''' Created during field initialisation, before the constructor body runs, from the application
    ''' path; it later fills all five font-name combos in one call.
    ''' </summary>
    Private m_objFontFamily As New EposDatabase.cFontFamily(gblOptions.szAppPath)

    ''' <summary>
    ''' InitializeComponent must run first because every following step fills controls that it
    ''' creates.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' This object is built only to fill the theme combo, so nearly every argument is Nothing
        ' except the target combo, the back-office keyboard type and the image folders.
        Dim objkbbase As New cKeyboardSetupBase(ScreenType.eBackOffice, Nothing, comTheme, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, cKeyboardHeadRec.eKeyBoardType.eKBBackOffice, 0, Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        objkbbase.InitThemesCombo()

        ' The variable is reused with a second instance aimed at the status-bar theme combo, so
        ' both theme lists are filled the same way.
        objkbbase = New cKeyboardSetupBase(ScreenType.eBackOffice, Nothing, comStatusBarTheme, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, cKeyboardHeadRec.eKeyBoardType.eKBBackOffice, 0, Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        objkbbase.InitThemesCombo()

        Dim objkbcardtypes As New cMagCardConfig
        objkbcardtypes.InitTypesCombo(comDefaultCardType)

        Dim prilev As New EposDatabase.cPricelevels
        prilev.InitCombo(comZeroPricePriceLevel, "System Default")

        Dim objKeyboardHead As New cKeyboardHead

        ' Both kiosk keyboard combos are filled from admin-type keyboards and differ only in the
        ' caption passed with them.
        objKeyboardHead.InitCombo(cKeyboardHeadRec.eKeyBoardType.eKBAdmin, comKioskAdminKeyboard, "Program Mode")
        objKeyboardHead.InitCombo(cKeyboardHeadRec.eKeyBoardType.eKBAdmin, comKioskStartKeyboard, "None")

        Dim objprintgroups As New EposDatabase.cPrintGroup
        objprintgroups.InitCombo(comUnknownprinterGroup, "<<UNKNOWN GROUP>>")

        Dim objBatch As New cBatchReportsHead

        objBatch.InitCombo(comBatchReportToRunOnEOD, "None")

        Dim objplayarea As New EposDatabase.cPlayLinkAreas

        objplayarea.InitCombo(comPlayLinkDefaultArea, "None")

        TimeBands.InitTimeZonesCombo(comReportTimeZone)

        InitKeyGap(comKeyGap)

        Dim objReasons As New cReasonCodes

        objReasons.InitCombo(cReasonCodes.eReasonCodes.eNonRoomSiteId, comNonRoomSalesSiteId, "None")

        Dim objmedia As New cMedia

        objmedia.InitCombo(comCashBackMediaNo, "<<NONE>>")

        Dim objircfile As New cIRCFile

        objircfile.InitCombo(comWebOrdersPollTerminal, "All", -1, Nothing)

        Dim objmod As New cModifiers

        objmod.InitCombo(comMealDealModifier, "NONE")


        ' This entry is appended after InitCombo has loaded its items, so it follows them in the
        ' list. Column 1 holds -1, column 2 holds the caption, and ItemData is also -1.
        Dim objCombo As New CustomControl.ComboBoxExItem
        objCombo.SetItem(1, -1)
        objCombo.SetItem(2, "Master Terminal")
        objCombo.ItemData = -1
        comWebOrdersPollTerminal.Items.Add(objCombo)

        ' One call fills the body, journal, header, report and key-text font-name combos from the
        ' same font family list.
        m_objFontFamily.InitCombo(comFontName,
                                    comJournalFontName,
                                    comHeaderFontName,
                                    comReportFontName,
                                    comKeyTextFontName)

        ' The options tree view is passed to BuildTree once the combos are filled.
        BuildTree(TreeGlobalFlags)


        With Me

            ' Redraw is suspended on all seven size combos while they are refilled. Each has a
            ' matching EndUpdate below, and the order in which they are released does not matter.
            .comFontSize.BeginUpdate()
            .comKioskOrderFontSize.BeginUpdate()
            .comSubTotalFontSize.BeginUpdate()
            .comJournalFontSize.BeginUpdate()
            .comKioskJournalFontSize.BeginUpdate()
            .comheaderFontSize.BeginUpdate()
            .comKeyTextFontSize.BeginUpdate()

            ' The size list is built once as caption and value pairs, for example "14" paired with
            ' 14. The same item objects are then added to every size combo in the loop below.
            Dim arrTmp8 As New ArrayList

            arrTmp8.Add(New ComboBoxExItem("8", 8))
            arrTmp8.Add(New ComboBoxExItem("9", 9))

            arrTmp8.Add(New ComboBoxExItem("10", 10))
            arrTmp8.Add(New ComboBoxExItem("11", 11))
            arrTmp8.Add(New ComboBoxExItem("12", 12))
            arrTmp8.Add(New ComboBoxExItem("14", 14))
            arrTmp8.Add(New ComboBoxExItem("16", 16))
            arrTmp8.Add(New ComboBoxExItem("18", 18))
            arrTmp8.Add(New ComboBoxExItem("20", 20))
            arrTmp8.Add(New ComboBoxExItem("22", 22))

            arrTmp8.Add(New ComboBoxExItem("24", 24))
            arrTmp8.Add(New ComboBoxExItem("26", 26))
            arrTmp8.Add(New ComboBoxExItem("28", 28))
            arrTmp8.Add(New ComboBoxExItem("36", 36))

            arrTmp8.Add(New ComboBoxExItem("48", 48))
            arrTmp8.Add(New ComboBoxExItem("72", 72))
            arrTmp8.Add(New ComboBoxExItem("140", 140))

            ' Each combo is cleared before AddCol so that repeated setup cannot leave stale items
            ' or columns.
            .comFontSize.Items.Clear()

            .comFontSize.AddCol(1, 100)

            .comSubTotalFontSize.Items.Clear()
            .comSubTotalFontSize.AddCol(1, 100)


            .comKeyTextFontSize.Items.Clear()
            .comKeyTextFontSize.AddCol(1, 100)
            .comJournalFontSize.Items.Clear()
            .comJournalFontSize.AddCol(1, 100)
            .comKioskJournalFontSize.Items.Clear()
            .comKioskJournalFontSize.AddCol(1, 100)
            .comheaderFontSize.Items.Clear()
            .comheaderFontSize.AddCol(1, 100)
            .comKioskOrderFontSize.Items.Clear()
            .comKioskOrderFontSize.AddCol(1, 100)
            For Each objItem As ComboBoxExItem In arrTmp8

                .comFontSize.Items.Add(objItem)
                .comSubTotalFontSize.Items.Add(objItem)
                .comKeyTextFontSize.Items.Add(objItem)
                .comJournalFontSize.Items.Add(objItem)
                .comKioskJournalFontSize.Items.Add(objItem)
                .comheaderFontSize.Items.Add(objItem)
                .comKioskOrderFontSize.Items.Add(objItem)
            Next

            .comKioskOrderFontSize.EndUpdate()
            .comKeyTextFontSize.EndUpdate()
            .comFontSize.EndUpdate()
            .comSubTotalFontSize.EndUpdate()
            .comJournalFontSize.EndUpdate()
            .comKioskJournalFontSize.EndUpdate()
            .comheaderFontSize.EndUpdate()
        End With

        ' The four style combos receive identical entries, Regular with value 0 and Bold with
        ' value 1, so 0 and 1 are the stored style codes.
        With Me
            .comFontStyle.BeginUpdate()
            .comjournalFontStyle.BeginUpdate()
            .comHeaderFontStyle.BeginUpdate()
            .comKeyTextFontStyle.BeginUpdate()

            .comFontStyle.Items.Clear()
            .comKeyTextFontStyle.Items.Clear()
            .comjournalFontStyle.Items.Clear()
            .comHeaderFontStyle.Items.Clear()

            .comKeyTextFontStyle.AddCol(1, 200)
            .comFontStyle.AddCol(1, 200)
            .comjournalFontStyle.AddCol(1, 200)
            .comHeaderFontStyle.AddCol(1, 200)

            .comFontStyle.Items.Add(New ComboBoxExItem("Regular", 0))
            .comFontStyle.Items.Add(New ComboBoxExItem("Bold", 1))
            .comKeyTextFontStyle.Items.Add(New ComboBoxExItem("Regular", 0))
            .comKeyTextFontStyle.Items.Add(New ComboBoxExItem("Bold", 1))
            .comjournalFontStyle.Items.Add(New ComboBoxExItem("Regular", 0))
            .comjournalFontStyle.Items.Add(New ComboBoxExItem("Bold", 1))
            .comHeaderFontStyle.Items.Add(New ComboBoxExItem("Regular", 0))
            .comHeaderFontStyle.Items.Add(New ComboBoxExItem("Bold", 1))

            .comFontStyle.EndUpdate()
            .comjournalFontStyle.EndUpdate()
            .comHeaderFontStyle.EndUpdate()
            .comKeyTextFontStyle.EndUpdate()

        End With

        Dim objprint As New cPrinters, objkpvideo As New cKitchenVideo

        ' Six delivery, collection and at-table printer combos are filled from the printer list,
        ' each with "No Printer" as its caption.
        objprint.InitCombo(comDeliveriesReceipt, "No Printer")
        objprint.InitCombo(comCollectionsReceipt, "No Printer")
        objprint.InitCombo(comAtTableKP, "No Printer")
        objprint.InitCombo(comAtTableReceipt, "No Printer")
        objprint.InitCombo(comDeliveriesKP, "No Printer")
        objprint.InitCombo(comCollectionsKP, "No Printer")

        ' Weight units map to codes KG = 0, LB = 1 and G = 2, and these codes are the values
        ' stored for the chosen unit.
        With comWeight
            .AddCol(1, 500)
            .Items.Add(New ComboBoxExItem("KG", 0))
            .Items.Add(New ComboBoxExItem("LB", 1))
            .Items.Add(New ComboBoxExItem("G", 2))

        End With

    End Sub

    ''' <summary>
    ''' Cancel re-reads the saved options and flags into the cache only when the flag is set, which
    ''' replaces any in-memory option values with the cached copy.
    ''' </summary>
    Private Sub frmGlobalFlags_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed

        If m_bCacheBackOldOptions = True Then
            Dim objoptions As New cGlobalOptions
            objoptions.Cache()

            Dim objcache As New cGlobalFlags
            objcache.Cache()
        End If


    End Sub

    ''' <summary>
    ''' Delete goes straight to DeleteRecord with no confirmation in this handler.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()

    End Sub

    ''' <summary>
    ''' OK saves through SaveRecord. The event arguments are not inspected.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' The drawer test dialog is shown modally and disposed as soon as it closes.
    ''' </summary>
    Private Sub btnTestDrawer_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objfrmtestdrawer As New frmTestDrawer
        objfrmtestdrawer.ShowDialog()
        objfrmtestdrawer.Dispose()
    End Sub

    Private Sub btnCheckWebServices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckWebServices.Click

        ' The test form gets the current text-box values and both timeouts through IntValue, so it
        ' checks what is on screen rather than what was saved.
        Dim _frmTestWebServices As New frmTestWebServices(txtCompanyCode.Text, txtLocationCode.Text, txtWebServiceUserName.Text, txtWebServicePassword.Text, gblOptions.objLicenceInfo.PcSerialNo,
                                                          txtSalesPostingURL.Text,
                                                          txtFileImportURL.Text,
                                                          txtWebService.Text,
                                                          txtLoyaltyWebTimeout.IntValue,
                                                          txtWebOrdersURL.Text,
                                                          txtWebOrdersTimeout.IntValue)

        _frmTestWebServices.StartPosition = FormStartPosition.CenterScreen
        ' An auto-close timeout of 0 is assigned before the dialog is shown.
        _frmTestWebServices.AutoCloseTimeOut = 0
        _frmTestWebServices.ShowDialog()

        ' The updates domain is written to disk and to gblOptions only when the test found a
        ' domain that differs from the current one, so an unchanged domain is never rewritten.
        If _frmTestWebServices.GotServiceDomain Then
            If gblOptions.szPosUpdatesDomain <> _frmTestWebServices.ServiceDomain Then
                cCheckForUpdates.UpdatePosUpdatesDomain(gblOptions.szAppPath, _frmTestWebServices.ServiceDomain)
                gblOptions.szPosUpdatesDomain = _frmTestWebServices.ServiceDomain
            End If
        End If

        _frmTestWebServices.Dispose()
        ' The form is released right after its domain results are read, since nothing reads them
        ' afterwards.
        _frmTestWebServices = Nothing

    End Sub

    Private Sub btnPopulateURLS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPopulateURLS.Click

        ' With an empty company code the button does nothing at all, and no message is shown.
        If txtCompanyCode.Text.Length > 0 Then

            Dim objFileImportRequest As New cEPOSFileImportRequests(txtCompanyCode.Text, txtLocationCode.Text, txtWebServiceUserName.Text, txtWebServicePassword.Text,
                                                                    gblOptions.cThisECR,
                                                                    gblOptions.szAppPath,
                                                                    gblOptions.szVersionString,
                                                                    gblOptions.objProxyDetails)


            Dim objLicenceResult As cEPOSFileImportRequests.CheckLicenceResult = Nothing

            ' The licence check runs only when options are initialised and both the ECR and the
            ' licence info exist. Otherwise the result stays Nothing and the handler ends without
            ' a message.
            If cGlobalOptions.OptionsInitalized = True AndAlso
                gblOptions.cThisECR IsNot Nothing AndAlso
                gblOptions.objLicenceInfo IsNot Nothing Then
                objLicenceResult = objFileImportRequest.CheckLicenceFile(cFunctions.eFileTypes.eAutoDis, gblOptions.objLicenceInfo.m_lLicenceNo, gblOptions.objLicenceInfo.PcSerialNo, gblOptions.objLicenceInfo.m_bPayCodeEntered,
                            gblOptions.objLicenceInfo.Paycode, gblOptions.szVersionString, gblOptions.objLicenceInfo.DaysToExpire, gblOptions.objLicenceInfo.m_bExtraCodeEntered, CInt(gblOptions.objLicenceInfo.PCSerialNoGenMethod), gblOptions.objLicenceInfo.RemainingDays, gblOptions.bDotNet4Compatable, gblOptions.eTLS12Status)
            End If

            ' The request object is disposed before the result is used, because the result is a
            ' separate object returned by CheckLicenceFile.
            objFileImportRequest.Dispose()

            If objLicenceResult IsNot Nothing Then

                If objLicenceResult.WebServiceURL IsNot Nothing Then
                    If objLicenceResult.WebServiceURL.Length > 0 Then

                        ' A trailing slash is added so that the service names can be appended
                        ' directly. For example, base X becomes X/, then X/FileImportService,
                        ' X/EposDataImport, X/LoyaltyWebService and X/StockNetAPI.
                        If Not objLicenceResult.WebServiceURL.EndsWith("/") Then
                            objLicenceResult.WebServiceURL = objLicenceResult.WebServiceURL & "/"
                        End If

                        txtFileImportURL.Text = objLicenceResult.WebServiceURL & "FileImportService"
                        txtSalesPostingURL.Text = objLicenceResult.WebServiceURL & "EposDataImport"
                        txtWebService.Text = objLicenceResult.WebServiceURL & "LoyaltyWebService"
                        txtWebOrdersURL.Text = objLicenceResult.WebServiceURL & "StockNetAPI"

                        ' ShowError is also used for this success notice, with "AutoDiscovery" as
                        ' its title.
                        ShowError("AutoDiscovery", "Found Autodiscovery " & objLicenceResult.WebServiceURL)
                    Else
                        ShowError("Error", "No Autodiscovery available")
                    End If
                Else
                    ' A returned result with no URL, whether Nothing or empty, produces the same
                    ' message.
                    ShowError("Error", "No Autodiscovery available")
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows an OK-only message box that closes itself after the timeout of 10 passed to
    ''' SetAutoCloseTimeOut, selecting button 1 as if it were pressed.
    ''' </summary>
    Private Sub ShowMessage(ByVal szPrompt As String, ByVal szMsg As String)

        Dim objform As New frmMsgBox(szPrompt, szMsg)
        objform.initOK()

        objform.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)

        objform.ShowDialog()
        objform.Dispose()

    End Sub

    Private Sub btnAuthTill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuthTill.Click

        ' The authorisation request is built from the unsaved text-box credentials plus the global
        ' ECR, licence, version and proxy details.
        Dim objDataRequests As New cEPOSDataImportRequests(txtCompanyCode.Text, txtLocationCode.Text, gblOptions.cThisECR, _
            gblOptions.szAppPath, txtWebServiceUserName.Text, txtWebServicePassword.Text, gblOptions.objLicenceInfo, _
            gblOptions.szVersionString, _
            gblOptions.objProxyDetails)

        Dim objResult As EposDataImport.cAuthTillResult = objDataRequests.AuthTill(txtSalesPostingURL.Text)

        ' Outcomes are checked in a fixed order. No result shows LastException, an error flag
        ' shows m_szError, and otherwise the message says whether this POS number was already
        ' authorised or has just been authorised.
        If objResult IsNot Nothing Then
            If objResult.m_bError = True Then
                ShowError("Error", objResult.m_szError)
            Else
                If objResult.m_bAlreadyAuthed = True Then
                    ShowError("Authorised", "POS " & gblOptions.cThisECR.EcrNo & " Already Authorised")
                Else
                    ShowError("Authorised", "POS " & gblOptions.cThisECR.EcrNo & " Authorised OK")
                End If
            End If
        Else
            ShowError("Error", objDataRequests.LastException)
        End If

        ' The request object is disposed only after LastException may have been read above, since
        ' that message comes from this object.
        objDataRequests.Dispose()
        objDataRequests = Nothing

    End Sub

    Private Sub tabFlags3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabFlags3.Click

    End Sub
End Class
End Namespace
