' Back-office editor for display themes: colours, font names, sizes and styles, journal gap and
' key gap. The constructor fills the combo boxes and registers each control with a cThemes object
' under a table kind and a key, and that object then loads, defaults, saves and applies the
' values. LoadRecord opens a theme file in the Themes folder by its item data name, or starts a
' new theme under a fresh GUID name; master themes are read-only. The apply button saves the
' theme, then a background thread sends the theme file to each other online terminal.
Imports System.Threading
Public Class frmThemes
    Inherits frmProgramBase

    ''' <summary>
    ''' Built from the application path; InitCombo in the constructor fills the five font name
    ''' combos from it.
    ''' </summary>
    Private m_objFontFamily As New EposDatabase.cFontFamily(gblOptions.szAppPath)
    Private m_szFileName As String = String.Empty
    Private m_arrControl As New ArrayList
    Private m_objThemes As New EposDatabase.cThemes
    ''' <summary>
    ''' Copied from the loaded theme's MasterTheme flag; while True the OK and Delete buttons are
    ''' hidden, deletion is skipped, and the flag is passed to Save.
    ''' </summary>
    Private m_bMaster As Boolean = False
    ''' <summary>
    ''' Shared, so theme sends from every instance of this form run one at a time; a second apply
    ''' queues behind a send already in progress.
    ''' </summary>
    Private Shared m_objLock As New Object
   
    Public Sub New()
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True

        EposDatabase.cGlobalOptions.InitKeyGap(comKeyGap)

        ' Created only to fill comTheme through InitThemesCombo, which is why nearly every other
        ' argument is Nothing.
        Dim objKeyboardSetupBase As New cKeyboardSetupBase(EposDatabase.cFunctions.ScreenType.eBackoffice, Nothing, comTheme, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, EposDatabase.cKeyboardHeadRec.eKeyBoardType.eTrader, 0, Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        objKeyboardSetupBase.InitThemesCombo()

        m_objFontFamily.InitCombo(comFontName, comJournalFontName, comHeaderFontName, comReportFontName, comKeyTextFontName)

        'Init Fonts
        comFontSize.BeginUpdate()
        comSubtotalFontSize.BeginUpdate()
        comJournalFontSize.BeginUpdate()
        comKioskJournalFontSize.BeginUpdate()
        comHeaderFontSize.BeginUpdate()
        comKeyTextFontSize.BeginUpdate()

        ' The same item objects go into all six size combos, so each lists the same 16 sizes from
        ' 8 to 72, with a value equal to the displayed text.
        Dim objFontSize As New ArrayList
        With objFontSize
            .Add(New CustomControl.ComboBoxExItem("8", 8))
            .Add(New CustomControl.ComboBoxExItem("9", 9))
            .Add(New CustomControl.ComboBoxExItem("10", 10))
            .Add(New CustomControl.ComboBoxExItem("11", 11))
            .Add(New CustomControl.ComboBoxExItem("12", 12))
            .Add(New CustomControl.ComboBoxExItem("14", 14))
            .Add(New CustomControl.ComboBoxExItem("16", 16))
            .Add(New CustomControl.ComboBoxExItem("18", 18))
            .Add(New CustomControl.ComboBoxExItem("20", 20))
            .Add(New CustomControl.ComboBoxExItem("22", 22))
            .Add(New CustomControl.ComboBoxExItem("24", 24))
            .Add(New CustomControl.ComboBoxExItem("26", 26))
            .Add(New CustomControl.ComboBoxExItem("28", 28))
            .Add(New CustomControl.ComboBoxExItem("36", 36))
            .Add(New CustomControl.ComboBoxExItem("48", 48))
            .Add(New CustomControl.ComboBoxExItem("72", 72))
        End With

        ' Each combo is cleared before its column is added, so it ends up holding only the sizes
        ' below.
        comFontSize.Items.Clear()
        comFontSize.AddCol(1, 100)
        comSubtotalFontSize.Items.Clear()
        comSubtotalFontSize.AddCol(1, 100)
        comKeyTextFontSize.Items.Clear()
        comKeyTextFontSize.AddCol(1, 100)
        comJournalFontSize.Items.Clear()
        comJournalFontSize.AddCol(1, 100)
        comKioskJournalFontSize.Items.Clear()
        comKioskJournalFontSize.AddCol(1, 100)
        comHeaderFontSize.Items.Clear()
        comHeaderFontSize.AddCol(1, 100)

        For Each objItem As CustomControl.ComboBoxExItem In objFontSize
            comFontSize.Items.Add(objItem)
            comSubtotalFontSize.Items.Add(objItem)
            comKeyTextFontSize.Items.Add(objItem)
            comJournalFontSize.Items.Add(objItem)
            comKioskJournalFontSize.Items.Add(objItem)
            comHeaderFontSize.Items.Add(objItem)
        Next
        comKeyTextFontSize.EndUpdate()
        comFontSize.EndUpdate()
        comSubTotalFontSize.EndUpdate()
        comJournalFontSize.EndUpdate()
        comKioskJournalFontSize.EndUpdate()
        comHeaderFontSize.EndUpdate()

        ' Only four combos get a style; in each, Regular has value 0 and Bold has value 1. The
        ' subtotal and kiosk journal sizes have no matching style combo.
        comFontStyle.BeginUpdate()
        comJournalFontStyle.BeginUpdate()
        comHeaderFontStyle.BeginUpdate()
        comKeyTextFontStyle.BeginUpdate()
        comFontStyle.Items.Clear()
        comKeyTextFontStyle.Items.Clear()
        comJournalFontStyle.Items.Clear()
        comHeaderFontStyle.Items.Clear()
        comKeyTextFontStyle.AddCol(1, 200)
        comFontStyle.AddCol(1, 200)
        comJournalFontStyle.AddCol(1, 200)
        comHeaderFontStyle.AddCol(1, 200)
        comFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Regular", 0))
        comFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Bold", 1))
        comKeyTextFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Regular", 0))
        comKeyTextFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Bold", 1))
        comJournalFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Regular", 0))
        comJournalFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Bold", 1))
        comHeaderFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Regular", 0))
        comHeaderFontStyle.Items.Add(New CustomControl.ComboBoxExItem("Bold", 1))
        comFontStyle.EndUpdate()
        comJournalFontStyle.EndUpdate()
        comHeaderFontStyle.EndUpdate()
        comKeyTextFontStyle.EndUpdate()

        ' Each control is bound to a named setting in eTable1; that string is the key cThemes uses
        ' when it loads, defaults, saves or applies the value.
        m_objThemes.AddControl(btnButtonColour, EposDatabase.cThemes.cControlRec.eTable.eTable1, "ButtonColour")
        m_objThemes.AddControl(btnMsgColour1, EposDatabase.cThemes.cControlRec.eTable.eTable1, "BackGround1")
        m_objThemes.AddControl(btnScreenColor, EposDatabase.cThemes.cControlRec.eTable.eTable1, "ScreenBackGroundColour")
        m_objThemes.AddControl(btnTableNotOpen, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TableStatus1Colour")
        m_objThemes.AddControl(btnTableStored, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TableStatus2Colour")
        m_objThemes.AddControl(btnTableBillPrinted, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TableStatus3Colour")
        m_objThemes.AddControl(btnHeaderTextColour, EposDatabase.cThemes.cControlRec.eTable.eTable1, "HeaderTextColour")
        m_objThemes.AddControl(btnButtonTextColour, EposDatabase.cThemes.cControlRec.eTable.eTable1, "ButtonTextColour")
        m_objThemes.AddControl(btnMsgColour2, EposDatabase.cThemes.cControlRec.eTable.eTable1, "BackGround2")
        m_objThemes.AddControl(btnTextColour, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TextColour")
        m_objThemes.AddControl(btnTableInUse, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TableStatus4Colour")
        m_objThemes.AddControl(btnTableFlash, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TableStatusFlashColour")
        m_objThemes.AddControl(btnTableHold, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TableStatusHoldColour")
        m_objThemes.AddControl(btnHeaderColour1, EposDatabase.cThemes.cControlRec.eTable.eTable1, "HeaderBackGround1")
        m_objThemes.AddControl(btnTableInuseItemsAdded, EposDatabase.cThemes.cControlRec.eTable.eTable1, "TableStatus5Colour")

        m_objThemes.AddControl(comJournalFontName, EposDatabase.cThemes.cControlRec.eTable.eTable1, "JournalFontName")
        m_objThemes.AddControl(comJournalFontSize, EposDatabase.cThemes.cControlRec.eTable.eTable1, "JournalFontSize")
        m_objThemes.AddControl(comJournalFontStyle, EposDatabase.cThemes.cControlRec.eTable.eTable1, "JournalFontStyle")
        m_objThemes.AddControl(comHeaderFontName, EposDatabase.cThemes.cControlRec.eTable.eTable1, "HeaderFontName")
        m_objThemes.AddControl(comHeaderFontSize, EposDatabase.cThemes.cControlRec.eTable.eTable1, "HeaderFontSize")
        m_objThemes.AddControl(comHeaderFontStyle, EposDatabase.cThemes.cControlRec.eTable.eTable1, "HeaderFontStyle")
        m_objThemes.AddControl(comKeyTextFontName, EposDatabase.cThemes.cControlRec.eTable.eTable1, "KeyPadTextFontName")
        m_objThemes.AddControl(comKeyTextFontSize, EposDatabase.cThemes.cControlRec.eTable.eTable1, "KeyPadTextFontSize")
        m_objThemes.AddControl(comKeyTextFontStyle, EposDatabase.cThemes.cControlRec.eTable.eTable1, "KeyPadTextFontStyle")
        m_objThemes.AddControl(txtJournalItemGap, EposDatabase.cThemes.cControlRec.eTable.eTable1, "JournalItemGap")
        m_objThemes.AddControl(comSubTotalFontSize, EposDatabase.cThemes.cControlRec.eTable.eTable1, "SubTotalFontSize")
        m_objThemes.AddControl(comReportFontName, EposDatabase.cThemes.cControlRec.eTable.eTable1, "ReportFontName")
        m_objThemes.AddControl(comKioskJournalFontSize, EposDatabase.cThemes.cControlRec.eTable.eTable1, "KioskJournalFontSize")
        m_objThemes.AddControl(comTheme, EposDatabase.cThemes.cControlRec.eTable.eTable1, "DefaultTheme")
        m_objThemes.AddControl(comFontName, EposDatabase.cThemes.cControlRec.eTable.eTable1, "DefaultFontName")
        m_objThemes.AddControl(comFontSize, EposDatabase.cThemes.cControlRec.eTable.eTable1, "DefaultFontSize")
        m_objThemes.AddControl(comFontStyle, EposDatabase.cThemes.cControlRec.eTable.eTable1, "DefaultFontStyle")
        m_objThemes.AddControl(comKeyGap, EposDatabase.cThemes.cControlRec.eTable.eTable1, "KeyGap")

        ' The two check boxes are registered against eGlobalOptions with an empty key, unlike the
        ' named eTable1 settings.
        m_objThemes.AddControl(chkApplyToAllKeyboards, EposDatabase.cThemes.cControlRec.eTable.eGlobalOptions, "")
        m_objThemes.AddControl(chkApplyColour, EposDatabase.cThemes.cControlRec.eTable.eGlobalOptions, "")

        ' The journal colours are keyed by number in eConfig rather than by name; registration
        ' order does not follow the numbers.
        m_objThemes.AddControl(btnJournalBackColour, EposDatabase.cThemes.cControlRec.eTable.eConfig, 231)
        m_objThemes.AddControl(btnJournalSelectColour, EposDatabase.cThemes.cControlRec.eTable.eConfig, 233)
        m_objThemes.AddControl(btnJournalTextColour, EposDatabase.cThemes.cControlRec.eTable.eConfig, 232)

    End Sub


    ''' <summary>
    ''' A Nothing name is replaced by an empty string and the function returns False, the Boolean
    ''' default. A master theme also returns False without deleting anything.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        If m_szStringItemData Is Nothing Then
            m_szStringItemData = String.Empty
        Else
            ' The path is the app path, then "Themes\", then the name, then ".txt"; no separator
            ' is inserted, so szAppPath must end with one.
            Dim theme As EposDatabase.cThemes.cThemeRec = m_objThemes.Load(gblOptions.szAppPath & "Themes\" & m_szStringItemData & ".txt")
            If theme IsNot Nothing Then
                ' When the file cannot be loaded, m_bMaster keeps the value LoadRecord gave it.
                m_bMaster = theme.MasterTheme
            End If

            If Not m_bMaster Then
                Return m_objThemes.DeleteFile(gblOptions.szAppPath, m_szStringItemData, EposDatabase.cGlobalOptions.GetOption.CompanyCode, m_bMaster)
            End If
        End If
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' For a new theme the name is the GUID made in LoadRecord, so the first save creates a new
        ' file and later saves rewrite that same file.
        Return m_objThemes.Save(gblOptions.szAppPath, m_szStringItemData, Me.txtDescription.Text, m_bMaster, EposDatabase.cGlobalOptions.GetOption.CompanyCode)
    End Function


    'Placed in the thread call
    'Calls to send Theme to kiosks,
    'If Accepted Theme Will Be Changed.
    'This Will Happen So Customer Does
    'Not Have To Wait For Call To Send
    'Theme To Kiosks
    Private Sub SendThemesToApply()
        ' Runs on a worker thread started by the apply button, so the dialog can close without
        ' waiting for the terminals.
        SyncLock m_objLock
            Dim objTCPClient As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)

            Dim objLoad As New EposDatabase.cIRCFile()
            ' Each value in the cache is treated as a terminal record (cECRRec); a Nothing cache
            ' sends nothing.
            Dim objCache As Hashtable = objLoad.GetCache(True)
            Dim objRecord As EposDatabase.cECRRec

            If objCache IsNot Nothing Then
                For Each entry As DictionaryEntry In objCache
                    objRecord = entry.Value

                    If objRecord IsNot Nothing Then
                        ' Skips terminals that are offline and skips this terminal, which has
                        ' already applied the theme locally.
                        If objRecord.OnLine AndAlso Not objRecord.EcrNo = gblOptions.cThisECR.EcrNo Then
                            ' A terminal that fails to connect is skipped with no retry; 16000 is
                            ' passed through to Connect unchanged.
                            If objTCPClient.Connect(objRecord, 16000) Then
                                ' The file name is read from the form's field at send time, so it
                                ' is whatever theme the form held when this line runs.
                                objTCPClient.SendTheme(gblOptions.szAppPath & "Themes\" & m_szStringItemData & ".txt", objRecord)
                                objTCPClient.Disconnect()
                            End If
                        End If
                    End If
                Next
            End If

            ' Closed only after every terminal has been tried.
            objLoad.Close()
            objLoad = Nothing
        End SyncLock

    End Sub

    ''' <summary>
    ''' Calls Cache on a fresh cGlobalOptions after the theme is applied, so the cache is built from
    ''' the new values; the apply button calls only cThemes.ApplyTheme and skips this step.
    ''' </summary>
    Public Sub ApplyTheme()
        m_objThemes.ApplyTheme()

        Dim objGblOptions As New EposDatabase.cGlobalOptions
        objGblOptions.Cache()
    End Sub

    ''' <summary>
    ''' lOffset is not used; the theme is chosen only by its name in szItemData.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_szStringItemData = szItemData
        ' Reset before loading so a master flag left by an earlier theme does not lock a theme
        ' opened later.
        m_bMaster = False

        If m_szStringItemData Is Nothing Then
            m_szStringItemData = String.Empty
        End If

        ' An empty name means a new theme: the controls take their defaults, Delete is hidden
        ' because no file exists yet, and a GUID becomes the file name.
        If m_szStringItemData.Length > 0 Then
            'Load A Theme...
            Dim theme As EposDatabase.cThemes.cThemeRec = m_objThemes.Load(gblOptions.szAppPath & "Themes\" & m_szStringItemData & ".txt")

            ' If the file fails to load, the controls and the Delete button keep their earlier
            ' state, and m_bMaster stays False, so OK is shown.
            If theme IsNot Nothing Then
                Me.DELETEButtonVisible = True
                m_bMaster = theme.MasterTheme ' Prevent Saving
                txtDescription.Text = theme.Description

                If theme.MasterTheme Then
                    ' A master theme's controls are disabled, so its values can be viewed but not
                    ' edited.
                    m_objThemes.DisableControls()
                End If
            End If
        Else
            'Apply Defaults To All Controls
            m_objThemes.LoadFromDefaults()
            Me.DELETEButtonVisible = False
            m_szStringItemData = System.Guid.NewGuid.ToString()
        End If

        ' Example: a master theme ends with both OK and Delete hidden, so the form cannot save or
        ' delete it.
        If m_bMaster Then
            Me.OKButtonVisible = False
            Me.DELETEButtonVisible = False
        Else
            Me.OKButtonVisible = True
        End If


        ' Returns True in every case, including when the theme file did not load.
        Return True
    End Function

#Region "  PRIVATE EVENTS  "

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' The result of DeleteRecord is ignored, so a refused master delete gives no feedback
        ' here.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        ' The save result is ignored here, unlike the apply button, which acts only on success.
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Applies the theme locally before saving it. The send thread is started and the dialog is
    ''' closed only if Save succeeds; on failure the dialog stays open and nothing is sent.
    ''' </summary>
    Private Sub FsButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FsButton1.Click
        m_objThemes.ApplyTheme()
        If m_objThemes.Save(gblOptions.szAppPath, m_szStringItemData, Me.txtDescription.Text, m_bMaster, EposDatabase.cGlobalOptions.GetOption.CompanyCode) Then
            ' The thread is not joined, so sending to terminals continues after the dialog closes.
            Dim thread As New Thread(New ThreadStart(AddressOf SendThemesToApply))
            thread.Start()

            Me.CloseDialog()
        End If
    End Sub

    Private Sub FsButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FsButton2.Click
        ' Resets the registered controls to their defaults without saving; the file changes only
        ' when the theme is saved.
        m_objThemes.LoadFromDefaults()
    End Sub


#End Region

End Class
