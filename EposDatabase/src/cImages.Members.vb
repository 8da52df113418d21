''' <summary>
''' The till's image files, kept in folders under Images (not in a table: a program of them is
''' sent as files). GetImagePath gives each kind's folder.
''' </summary>
Partial Public Class cImages
    Inherits cRecordset

    Public Sub New()
        MyBase.New()
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgTenderImages, .Description = "Tender Images", .CanSend = True, .IsImageProgram = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgParkingImages, .Description = "Parking Images", .CanSend = True, .IsImageProgram = True})
    End Sub

    ''' <summary>The folder (ending with "\") the images of a kind are kept in, under szAppPath.</summary>
    Public Shared Function GetImagePath(ByVal szAppPath As String, ByVal eType As eImageType) As String
        Dim szFolder As String
        Select Case eType
            Case eImageType.eWhiteZapper : Return szAppPath
            Case eImageType.eBioMetrics, eImageType.eClerkBioMetricTemplate, eImageType.BIOSCAN : Return szAppPath & "BioTemplates\"
            Case eImageType.eKeyboardImages, eImageType.KEYBOARD : szFolder = "Keyboard"
            Case eImageType.eNotesImages, eImageType.PLU : szFolder = "PluNotes"
            Case eImageType.ePrinterLogoImages, eImageType.PRINTERLOGO, eImageType.Till_Receipt_Logo : szFolder = "PrinterLogo"
            Case eImageType.eReceiptImages, eImageType.RECEIPTIMAGE : szFolder = "ReceiptImages"
            Case eImageType.eRearDisplayImages, eImageType.eRearDisplay, eImageType.m_kiRearImage, eImageType.eRearDisplayPole, eImageType.eRearDisplayVideos : szFolder = "RearDisplay"
            Case eImageType.eScreenSaverImages, eImageType.SCREENSAVER : szFolder = "ScreenSaver"
            Case eImageType.eTablePlanImages, eImageType.eTablePlan, eImageType.TABLEPLAN : szFolder = "TablePlan"
            Case eImageType.eKioskImages, eImageType.KIOSK : szFolder = "Kiosk"
            Case eImageType.eKioskScreenSaverImages, eImageType.KIOSKSCREENSAVER : szFolder = "KioskScreenSaver"
            Case eImageType.eZapperImages : szFolder = "Zapper"
            Case eImageType.All : Return szAppPath & "Images\"
            Case Else : szFolder = eType.ToString
        End Select
        Return szAppPath & "Images\" & szFolder & "\"
    End Function

    ''' <summary>Lists the image files of a kind by name (ItemData the file name), after "None" (ItemData empty).</summary>
    Public Shared Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szAppPath As String, ByVal eType As eImageType)
        objCombo.Items.Clear()
        objCombo.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt("None"), String.Empty))
        Dim szFolder As String = GetImagePath(szAppPath, eType)
        If Not IO.Directory.Exists(szFolder) Then Return
        For Each szFile As String In IO.Directory.GetFiles(szFolder).OrderBy(Function(sz) sz, StringComparer.OrdinalIgnoreCase)
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(IO.Path.GetFileName(szFile), IO.Path.GetFileName(szFile)))
        Next
    End Sub

End Class
