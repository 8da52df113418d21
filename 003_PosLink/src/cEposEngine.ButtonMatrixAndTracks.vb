' Builds the on-screen numeric keypad, rebuilds the tracking tables from serialized transaction
' files, and keeps this terminal's records current. The font helpers give each terminal's own size
' priority over the global option, and InitButtonMatrix uses them to style every key.
' InitMasterTracks and InitLocalTracks each first delete their own share of TRACKINGMASTER rows,
' then re-store them from the .BIN files in the TRACKMASTER and TRACKS folders. SendPrinterLogos
' sends a logo once per physical printer connection, either directly or through
' SendPrinterLogosOnThread. BroadCastConfigChange marks every IRC terminal offline, re-registers
' this one through SetThisTerminalInIRC, and then pings the network over UDP.
Imports System.Drawing.Printing
Imports EposDatabase.cPrinters
Imports CustomControl.KeyboardControl
Imports SingleInstancing
Imports EposDatabase.cCashManagement

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Constants"

    'Fonts
    Private Function GetJournalFontSize() As Integer
        ' The terminal's own value is used only when a terminal record is loaded and its size is
        ' above zero. A zero or negative size falls back to the global option. For example, a
        ' JournalFontSize of 0 on this ECR returns the global JournalFontSize. The other font
        ' helpers below follow the same rule.
        If gblOptions.cThisECR IsNot Nothing AndAlso (gblOptions.cThisECR.JournalFontSize) > 0 Then
            Return gblOptions.cThisECR.JournalFontSize
        End If
        Return EposDatabase.cGlobalOptions.GetOption.JournalFontSize
    End Function

    Private Function GetSubTotalFontSize() As Single
        If gblOptions.cThisECR IsNot Nothing AndAlso (gblOptions.cThisECR.SubTotalFontSize > 0) Then
            Return gblOptions.cThisECR.SubTotalFontSize
        Else
            Return EposDatabase.cGlobalOptions.GetOption.SubTotalFontSize
        End If
    End Function

    Private Function GetHeaderFontSize() As Integer
        If gblOptions.cThisECR IsNot Nothing AndAlso (gblOptions.cThisECR.HeaderFontSize) > 0 Then
            Return gblOptions.cThisECR.HeaderFontSize
        End If
        Return EposDatabase.cGlobalOptions.GetOption.HeaderFontSize
    End Function

    ''' <summary>
    ''' This returns a Single and is read once, by InitButtonMatrix, for the keypad's header font.
    ''' </summary>
    Private Function GetKeypadTextFontSize() As Single
        If gblOptions.cThisECR IsNot Nothing AndAlso (gblOptions.cThisECR.KeyTextFontSize) > 0 Then
            Return gblOptions.cThisECR.KeyTextFontSize
        End If
        Return EposDatabase.cGlobalOptions.GetOption.KeyPadTextFontSize
    End Function

    ''' <summary>
    ''' InitButtonMatrix uses this for the control's default font and for every individual key,
    ''' including Clear, 00 and OK.
    ''' </summary>
    Private Function GetDefaultFontSize() As Integer
        If gblOptions.cThisECR IsNot Nothing AndAlso (gblOptions.cThisECR.FontSize > 0) Then
            Return gblOptions.cThisECR.FontSize
        End If
        Return EposDatabase.cGlobalOptions.GetOption.DefaultFontSize
    End Function

#End Region

    ''' <summary>
    ''' Fills a 3-wide, 4-high keypad. The rows are 7 8 9, 4 5 6 and 1 2 3, then Clear, 0 and a
    ''' mode-dependent key. Each key's column and row are the first two numbers after the colour in
    ''' the cButton constructor. For example, 8 is at column 2, row 1 and Clear is at column 1, row
    ''' 4.
    ''' </summary>
    Public Sub InitButtonMatrix(ByVal objControl As CustomControl.KeyboardControl, ByVal bSalesMode As Boolean)
        Dim cButton As cButton

        ' These dimensions must cover the positions used below, which are columns 1 to 3 and rows
        ' 1 to 4. A key placed outside that range would need these values raised.
        objControl.KeysDown = 4
        objControl.KeysAccross = 3
        objControl.DefaultButtonColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        ' Precondition: gblOptions.cThisECR must already be set, because ButtonTheme is read from
        ' it with no null check.
        objControl.KeyboardTheme = gblOptions.cThisECR.ButtonTheme
        objControl.DefaultFontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        objControl.DefaultFontSize = GetDefaultFontSize()
        objControl.DefaultFontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        objControl.DefaultFontColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        objControl.HeaderFontName = EposDatabase.cGlobalOptions.GetOption.m_KeyPadTextFontName
        objControl.HeaderFontSize = GetKeypadTextFontSize()
        objControl.HeaderFontStyle = EposDatabase.cGlobalOptions.GetOption.m_KeyPadTextFontStyle

        '7
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1, cButton.eKeyBoardType.eNumeric)
        ' Each digit key repeats the same pattern: it has a numeric key type, fonts and colours
        ' from the global options, and a KeyOffset equal to its digit plus 2. Here 7 gets 9;
        ' likewise 1 gets 3 and 0 gets 2.
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("7")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 9
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        ' DontDisableKeyboard is set to True on the ten digit keys only. Clear, 00 and OK leave it
        ' at whatever cButton starts with.
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '8
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 2, 1, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("8")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 10
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '9
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 3, 1, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("9")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 11
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '4
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 1, 2, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("4")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 6
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '5
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 2, 2, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("5")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 7
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '6
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 3, 2, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("6")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 8
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '1
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 1, 3, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("1")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 3
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '2
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 2, 3, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("2")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 4
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '3
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 3, 3, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("3")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 5
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        'Clear
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 1, 4, 1, 1, cButton.eKeyBoardType.eNumeric)
        ' Clear uses offset 12 and a fixed RGB colour instead of the global button colour, so it
        ' stands out from the digits.
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("Clear")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 12
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = Color.FromArgb(225, 82, 82)
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        '0
        cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 2, 4, 1, 1, cButton.eKeyBoardType.eNumeric)
        cButton.KeyText = EposDatabase.cUsrTxt.Txt("0")
        cButton.KeyType = cButton.enumKeyTypes.eNumeric
        cButton.KeyOffset = 2
        cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        cButton.FontSize = GetDefaultFontSize()
        cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        cButton.DontDisableKeyboard = True
        objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)

        ' The bottom-right cell (3,4) depends on the mode. Sales mode gets a 00 key with offset
        ' 51, while any other mode gets OK with offset 1 and its own fixed RGB colour. The 00
        ' label is a literal, not passed through cUsrTxt.Txt like the other labels.
        If bSalesMode Then
            '00
            cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, cButton.eKeyBoardType.eNumeric)
            cButton.KeyText = "00"
            cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
            cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            cButton.FontSize = GetDefaultFontSize()
            cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
            cButton.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
            cButton.KeyType = cButton.enumKeyTypes.eNumeric
            cButton.KeyOffset = 51
            objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)
        Else
            'ok
            cButton = New cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, cButton.eKeyBoardType.eNumeric)
            cButton.KeyText = EposDatabase.cUsrTxt.Txt("OK")
            cButton.KeyType = cButton.enumKeyTypes.eNumeric
            cButton.KeyOffset = 1
            cButton.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
            cButton.FontSize = GetDefaultFontSize()
            cButton.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            cButton.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
            cButton.ButtonColour = Color.FromArgb(82, 225, 82)
            objControl.InitFromButton(gblOptions.szAppPath, 1, 1, cButton)
        End If
    End Sub

    ''' <summary>
    ''' Returns how many transaction files were stored into the tracking master. It returns 0 if the
    ''' user declines, if the delete fails, or if no files are found. Without a message, eRetVal
    ''' stays eButton1, so the rebuild runs unconditionally. With a message, only the first button
    ''' ("Yes") proceeds.
    ''' </summary>
    Public Function InitMasterTracks(ByVal bWantMessage As Boolean) As Long
        Dim lCount As Long
        Dim szFile As String
        Dim szFiles() As String
        Dim szPath As String
        Dim cTransaction As EposDatabase.cTransaction
        Dim cRec As EposDatabase.cTrackMasterRec
        Dim cRecordset As EposDatabase.cRecordset
        Dim cTracking As cTracking
        Dim szError As String

        lCount = 0

        Dim eRetVal As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1
        If bWantMessage Then eRetVal = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Track Master"), EposDatabase.cUsrTxt.Txt("Rebuild Tracking Master File"), 30, EposDatabase.cUsrTxt.Txt("Yes"), EposDatabase.cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)

        If eRetVal = frmPopupBase.eButtonSelected.eButton1 Then
            cRecordset = New EposDatabase.cTrackingMaster()
            ' Only shared, non-backup rows are removed here; local rows are rebuilt by
            ' InitLocalTracks instead. If DeleteALL returns False, the folder is not scanned at
            ' all.
            If cRecordset.DeleteALL("LocalTrack = 0 And IsBackup = 0") Then
                'Dont delete backup or copy tracks (LocalTrack=0) because they are not in Tracking
                szPath = gblOptions.szAppPath & "TRACKMASTER" & "\"
                cTransaction = Nothing
                cRec = New EposDatabase.cTrackMasterRec()
                szFiles = Nothing
                cTracking = New cTracking()
                ' Reads every .BIN file in the TRACKMASTER subfolder of the application path. A
                ' Nothing or empty result leaves lCount at 0.
                szFiles = EposDatabase.cUtilities.GetFilesEx(szPath, "*.BIN")
                If szFiles IsNot Nothing AndAlso szFiles.Length > 0 Then
                    For Each szFile In szFiles
                        szError = ""
                        cTransaction = EposDatabase.cTransaction.Deserialize(szFile, False, szError)
                        ' A file that cannot be deserialized is logged and deleted. A transaction
                        ' with no items is deleted without a log entry. A local-mode transaction
                        ' is skipped and its file kept, since InitLocalTracks handles those.
                        If cTransaction Is Nothing Then
                            Call EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eSystemLogError, "InitMasterTracks Deserialize Error: " & szError, EposDatabase.cLog.SeverityLevel.eMedium)
                            Call EposDatabase.cUtilities.DeleteFile(szFile)
                        ElseIf cTransaction.AllTransItemsCount < 1 Then
                            Call EposDatabase.cUtilities.DeleteFile(szFile)
                        ElseIf cTransaction.LocalMode = False Then
                            ' The third argument is False here, where InitLocalTracks passes True.
                            ' Only a True return from StoreTrackFile adds to the count.
                            If cTracking.StoreTrackFile(cTransaction, 0, False, False, gblOptions.cThisECR) Then
                                lCount += 1
                            End If

                        End If
                    Next
                End If
                cRec = Nothing
                cRecordset = Nothing
            End If
        End If

        Return lCount
    End Function

    ''' <summary>
    ''' Does nothing when no terminal is loaded or its EcrNo is not positive. The ECR number is
    ''' concatenated into the SQL, so an EcrNo of 3 gives "UPDATE TRACKINGMASTER SET ONECR=0 WHERE
    ''' ONECR=3". Rows locked by any other terminal are left untouched.
    ''' </summary>
    Public Shared Sub ResetTrackLocks()
        If gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.EcrNo > 0 Then
            'Clear down locks placed on by THIS ECR for THIS ECR
            Dim recTrackingMaster As New EposDatabase.cTrackingMaster
            recTrackingMaster.Execute("UPDATE TRACKINGMASTER SET ONECR=0 WHERE ONECR=" & gblOptions.cThisECR.EcrNo, True)

            'If this is a critical terminal, clear down locks placed on all terminals (#95)
            If gblOptions.cThisECR.IsMaster Then
                recTrackingMaster.Execute("UPDATE TRACKINGMASTER SET ONECR=0 WHERE ONECR=" & 95, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the LocalTrack = 1 rows from the TRACKS folder. Unlike InitMasterTracks it shows no
    ''' prompt and deletes no files. Unreadable files are only logged, and transactions that are not
    ''' local-mode are skipped but kept on disk. The return value counts successful StoreTrackFile
    ''' calls, and is 0 if the delete fails.
    ''' </summary>
    Public Function InitLocalTracks() As Long
        Dim lCount As Long
        Dim szFile As String
        Dim szFiles() As String
        Dim cTransaction As EposDatabase.cTransaction
        Dim cTracking As cTracking
        Dim szError As String

        lCount = 0
        Dim cRecordset As EposDatabase.cRecordset = New EposDatabase.cTrackingMaster()

        If cRecordset.DeleteALL("LocalTrack = 1") Then
            szFiles = EposDatabase.cUtilities.GetFilesEx(gblOptions.szAppPath & "TRACKS" & "\", "*.BIN")
            cTracking = New cTracking
            If szFiles IsNot Nothing AndAlso szFiles.Length > 0 Then
                For Each szFile In szFiles
                    szError = ""
                    cTransaction = EposDatabase.cTransaction.Deserialize(szFile, False, szError)
                    If cTransaction IsNot Nothing Then
                        If cTransaction.LocalMode Then
                            If cTracking.StoreTrackFile(cTransaction, 0, True, False, gblOptions.cThisECR) Then lCount += 1 'could have been lunched/training etc
                        End If
                        ' Every transaction that deserialized is handed to SetTransToNULL after
                        ' use, whether or not it was stored.
                        SetTransToNULL(gblOptions.szAppPath, cTransaction, "InitLocalTracks")
                    Else
                        Call EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eSystemLogError, "InitLocalTracks Deserialize Error: " & szError, EposDatabase.cLog.SeverityLevel.eMedium)
                    End If
                Next
            End If
        End If

        Return lCount
    End Function 'InitLocalTracks

    ''' <summary>
    ''' Works in two passes. The first groups the cached printers by physical connection, keeping
    ''' the first printer seen for each key. The second sends a logo to those kept printers that
    ''' belong to this terminal. Printers flagged with m_bDontSendGraphicLogo are ignored
    ''' throughout.
    ''' </summary>
    Public Sub SendPrinterLogos()
        Dim c As New EposDatabase.cPrinters
        Dim objEnum As System.Collections.IDictionaryEnumerator, r As cPrintDocument = New cPrintDocument
        Dim objEntry As DictionaryEntry
        Dim cPrinter As EposDatabase.cPrintersRec
        Dim bSendLogo As Boolean
        Dim htCache As Hashtable = c.GetCache
        Dim szKey As String, szPrinterAdded As New Hashtable

        'First pass we need to walk round and get all COM port printers into laymans terms
        If htCache IsNot Nothing Then
            objEnum = htCache.GetEnumerator()

            While objEnum.MoveNext()
                objEntry = objEnum.Current
                cPrinter = objEntry.Value
                If cPrinter.m_bDontSendGraphicLogo = False Then

                    Select Case cPrinter.m_eCommsType
                        Case eNumCommsType.eTypeComPort
                            ' The key combines the comms type with whatever identifies the
                            ' connection. A COM printer on ECR 2, port 1 gives "type:2:1", so a
                            ' second printer record on the same ECR and port shares that key.
                            ' Network, OPOS and Windows printers are keyed by address or port
                            ' alone, with no ECR number.
                            szKey = cPrinter.m_eCommsType & ":" & cPrinter.m_iAttachedToECR & ":" & cPrinter.m_iCommPort
                        Case eNumCommsType.eTypeNetwork
                            szKey = cPrinter.m_eCommsType & ":" & cPrinter.IPAddress
                        Case eNumCommsType.eTypeUSB
                            szKey = cPrinter.m_eCommsType & ":" & cPrinter.m_iAttachedToECR & ":" & cPrinter.USBPortNo
                        Case eNumCommsType.eTypeOPOSPort
                            szKey = cPrinter.m_eCommsType & ":" & cPrinter.OPOSPort
                        Case eNumCommsType.eTypeWindowsPrinter
                            szKey = cPrinter.m_eCommsType & ":" & cPrinter.WindowsPort
                        Case Else
                            ' Any comms type not listed gets an empty key and so is never added
                            ' for the second pass.
                            szKey = String.Empty
                    End Select


                    If szKey.Length > 0 AndAlso Not szPrinterAdded.ContainsKey(szKey) Then
                        szPrinterAdded.Add(szKey, cPrinter)
                    End If
                    ' Every eligible printer is marked as having its logo sent during the first
                    ' pass. This includes printers whose key was a duplicate or empty, and it
                    ' happens before any logo is actually sent.
                    cPrintDocument.SetLogoSentToPrinter(cPrinter.m_lPrinterNo, True)
                End If


            End While
        End If
        'Second pass we can send graphics to just 1 printer of each type
        objEnum = szPrinterAdded.GetEnumerator()

        ' The Hashtable gives no fixed order, so the order in which printers receive logos is not
        ' defined.
        While objEnum.MoveNext()


            objEntry = objEnum.Current
            ' m_bRunning is checked before each printer, so the loop stops partway if the engine
            ' stops running.
            If Not m_bRunning Then Exit Sub
            cPrinter = objEntry.Value
            bSendLogo = False

            ' COM, OPOS, USB and Windows printers qualify when attached to this ECR's number. A
            ' network printer qualifies only when it is this ECR's receipt printer.
            If Not bSendLogo AndAlso (cPrinter.m_eCommsType = eNumCommsType.eTypeComPort And cPrinter.m_iAttachedToECR = gblOptions.cThisECR.EcrNo) Then
                bSendLogo = True
            End If
            If Not bSendLogo AndAlso (cPrinter.m_eCommsType = eNumCommsType.eTypeOPOSPort And cPrinter.m_iAttachedToECR = gblOptions.cThisECR.EcrNo) Then
                bSendLogo = True
            End If
            If Not bSendLogo AndAlso cPrinter.m_eCommsType = eNumCommsType.eTypeNetwork AndAlso gblOptions.cThisECR.ReceiptPrinter = cPrinter.m_lPrinterNo Then
                bSendLogo = True
            End If
            If Not bSendLogo AndAlso (cPrinter.m_eCommsType = eNumCommsType.eTypeUSB And cPrinter.m_iAttachedToECR = gblOptions.cThisECR.EcrNo) Then
                bSendLogo = True
            End If
            If Not bSendLogo AndAlso (cPrinter.m_eCommsType = eNumCommsType.eTypeWindowsPrinter And cPrinter.m_iAttachedToECR = gblOptions.cThisECR.EcrNo) Then
                bSendLogo = True
            End If
            If Not bSendLogo AndAlso (cPrinter.m_eCommsType = eNumCommsType.eTypeGlobalPrinter And cPrinter.m_iAttachedToECR = gblOptions.cThisECR.EcrNo) Then
                bSendLogo = True
            End If
            If bSendLogo Then
                ' In small-device mode nothing is sent, even for qualifying printers.
                If m_eDeviceMode <> enumDeviceMode.eSmallDevice Then
                    r.SendLogoToPrinter(gblOptions.szAppPath, gblOptions.cThisECR, cPrinter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True)
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Runs SendPrinterLogos on a separate, named, lowest-priority thread so the caller does not
    ''' wait for printer I/O. Only a failure to start the thread is caught here and passed to
    ''' DoAssert.
    ''' </summary>
    Public Sub SendPrinterLogosOnThread()
        Dim SendLogos As New System.Threading.Thread(AddressOf SendPrinterLogos)
        SendLogos.Name = "SendPrinterLogos"
        SendLogos.Priority = Threading.ThreadPriority.Lowest
        Try
            SendLogos.Start()
        Catch ex As System.Exception
            Call DoAssert(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only if this terminal's record was saved into the IRC table. It returns False
    ''' when no terminal is loaded or when EcrNo is not positive.
    ''' </summary>
    Private Function SetThisTerminalInIRC() As Boolean
        Dim cRecordSet As EposDatabase.cIRCFile, recTrackingMaster As EposDatabase.cTrackingMaster

        Dim bTerminalInIRC As Boolean = False

        cRecordSet = New EposDatabase.cIRCFile

        ' This runs before the null check, so rows with EcrNo below 1 are cleared even when no
        ' terminal record is loaded.
        cRecordSet.DeleteALL("EcrNo < 1") 'Clear VPS and Logged Add on / off records. no ECR can add any others

        If gblOptions.cThisECR Is Nothing Then Return False

        If gblOptions.cThisECR.VLan > 0 Then
            ' When this terminal has a VLAN number, rows for every other VLAN are removed, for
            ' example everything except VLanNo 2. A VLan of 0 or less keeps all rows.
            cRecordSet.DeleteALL("VLanNo <> " & gblOptions.cThisECR.VLan)
        End If

        If gblOptions.cThisECR.EcrNo > 0 Then
            gblOptions.cThisECR.SoftwareFrameWork = EposDatabase.cECRRec.SoftwareFrameWorkTypes.eWindows
            recTrackingMaster = New EposDatabase.cTrackingMaster
            ' Records the latest TimeLastStored among the shared, non-backup tracking rows, using
            ' the same filter InitMasterTracks uses for its delete.
            gblOptions.cThisECR.LastTableStoredTime = recTrackingMaster.MaxTime("TimeLastStored", "LocalTrack=0 AND IsBackup=0")
            gblOptions.cThisECR.PosLinkVersion = gblOptions.szVersionString
            bTerminalInIRC = cRecordSet.SaveEcrRec(gblOptions.cThisECR, True)
        End If

        Return bTerminalInIRC
    End Function 'SetThisTerminalInIRC

    ''' <summary>
    ''' Marks every IRC terminal offline, then re-adds this one through SetThisTerminalInIRC, and
    ''' only then sends the eSetECRConfig UDP job. That order leaves this terminal as the only row
    ''' left online from the update.
    ''' </summary>
    Private Sub BroadCastConfigChange()
        Dim cRecordSet As New EposDatabase.cIRCFile

        Dim recTerminalConfig As New EposDatabase.cTerminalConfig()
        Call cRecordSet.Execute("UPDATE IRC SET EcrOnline = 0", True)

        Call SetThisTerminalInIRC()
        Dim cECRPing As New EposComms.cUDPSender(gblOptions.szAppPath, EposComms.cUDPSender.eIRCJobTypes.eSetECRConfig, String.Empty, gblOptions.cThisECR, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eCloudNotifyPort), 11000, 12000)
        ' m_UDPServer_DataRecieved handles data received while RunJob runs. It is detached again
        ' at the end of the method.
        AddHandler cECRPing.DataRecieved, AddressOf m_UDPServer_DataRecieved
        cECRPing.RunJob(CType(Nothing, EposDatabase.cECRRec))

        If cECRPing IsNot Nothing Then
            cECRPing.CloseSocket()
            ' SameTerminalOnNetwork is read only after RunJob has returned and the socket is
            ' closed. Any positive value shows a warning with that number appended.
            If cECRPing.SameTerminalOnNetwork > 0 Then
                SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Duplicate Terminals"), EposDatabase.cUsrTxt.Txt("Duplicate Terminal On Network") & " " & cECRPing.SameTerminalOnNetwork.ToString, 30, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
        End If

        If cECRPing IsNot Nothing Then
            RemoveHandler cECRPing.DataRecieved, AddressOf m_UDPServer_DataRecieved
            cECRPing = Nothing
        End If

    End Sub

    ''' <summary>
    ''' This delegate lets UpdateControlText call itself through Control.Invoke.
    ''' </summary>
    Private Delegate Sub DelegateUpdateControlText(ByVal objControl As Control, ByVal szText As String)

    ''' <summary>
    ''' Does nothing for a null control. Off the UI thread it re-calls itself synchronously through
    ''' Invoke, where InvokeRequired is False, so the Else branch sets the text. Update then forces
    ''' an immediate repaint rather than waiting for the message loop. Exceptions from Invoke go to
    ''' DoAssert instead of the caller.
    ''' </summary>
    Private Sub UpdateControlText(ByVal objControl As Control, ByVal szText As String)
        If objControl Is Nothing Then Exit Sub
        If objControl.InvokeRequired Then
            Dim d As New DelegateUpdateControlText(AddressOf UpdateControlText)
            Try
                objControl.Invoke(d, New Object() {objControl, szText})
            Catch ex As System.Exception
                Call DoAssert(ex)
            End Try
        Else
            objControl.Text = szText
            Call objControl.Update()
        End If
    End Sub

End Class
