' Handles several POS function keys on the engine: finding or allocating track pickup cards,
' creating a Windows Remote Assistance invitation and emailing it to support, emailing or printing
' reports, searching for a PLU to sell or to edit its barcodes, and removing the service charge.
' Each handler builds a KEYRETURN_STRUCT and returns it to the engine's key dispatcher. iRetCode,
' szText and bResetFunctionBarPage report the outcome. Handlers that need input and did not
' receive it open a modal dialog owned by m_ObjBaseForm, then dispose of it. Report handlers
' choose between the report in m_objReportViewer and a stored batch report, depending on the
' function record's settings.
Imports EposDatabase
Imports CustomControl
Imports EposWebComms
Imports SoapApis
Imports System.Xml.Serialization
Imports System.Management
Imports System.math
Imports NWML
Imports Newtonsoft.Json

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Track Pickup Card"

    ''' <summary>
    ''' Opens the track linked to a swiped or typed pickup card. An empty card number prompts the
    ''' clerk unless bUnattended is set; in that case it falls through to the "No Card Number"
    ''' error. The card is looked up through cTracking. Exactly one match is opened with OpenTable.
    ''' When no track matches, an error text is returned. When more than one track matches, nothing
    ''' is opened and the result stays as it was.
    ''' </summary>
    Private Function SwipeTrackPickupCard(ByRef objJournal As CustomJournal, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        'Get Card Number
        If szCardNo.Length = 0 AndAlso bUnattended = False Then
            ' The entry dialog is limited to 30 characters and uses the track-pickup card type, so
            ' a swipe can fill it as well as typing.
            Dim Entry As New frmEntry("Enter Card Number", cMagCardConfig.eNumCardTypes.eTrackPickup, 30, False, False, String.Empty)
            Entry.ShowDialog(m_ObjBaseForm)
            If Entry.DialogResult = Windows.Forms.DialogResult.OK Then
                szCardNo = Entry.ReturnString
            Else
                KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            Entry.Dispose() : Entry = Nothing
        End If

        ' Cancelling the prompt sets ResultError, which skips the whole lookup below and returns
        ' with an empty message.
        If KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If szCardNo.Length > 0 Then
                Dim bOutOfDate As Boolean
                Dim objTracks As Collection
                Dim cT As New cTracking
                ' Returns a VB Collection of cTrackMasterRec for the card. bOutOfDate is filled by
                ' the call, but this method does not read it.
                objTracks = cT.GetTrackListFromTrackCard(objJournal, szCardNo, bOutOfDate, True, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                ' Disconnects straight after the lookup, so the tracking connection is not kept
                ' open while OpenTable shows its own screens.
                cT.Disconnect()

                If objTracks IsNot Nothing Then
                    If objTracks.Count > 0 Then
                        ' Only a single match is acted on. With two or more matches the result
                        ' keeps its starting values and no message is shown.
                        If objTracks.Count = 1 Then
                            Dim cTrack As cTrackMasterRec
                            ' VB Collection indexes start at 1, so this is the first and only
                            ' match.
                            cTrack = objTracks.Item(1)

                            ' Opens the existing track using the record's type and offset. A False
                            ' return marks the key as failed, but it does not set any text of its
                            ' own.
                            If Not (OpenTable(objJournal, objTrans, cTrack.m_Type, True, cTrack.m_Offset, False, False, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, String.Empty, String.Empty, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice)) Then
                                KeyreturnStructure.bResetFunctionBarPage = False
                                KeyreturnStructure.szText = String.Empty
                                KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If
                            ' The keypad is reset whether or not the table opened, so a typed card
                            ' number does not stay in the entry.
                            ResetKeyPad(bUnattended)
                        End If
                    Else
                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                        ' A non-empty collection with no items is reported the same way as
                        ' Nothing: the card is not linked to any track.
                        KeyreturnStructure.szText = cUsrTxt.Txt("Card #1 Not Allocated", szCardNo)
                    End If
                Else
                    KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyreturnStructure.szText = cUsrTxt.Txt("Card #1 Not Allocated", szCardNo)
                End If
            Else
                KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyreturnStructure.szText = cUsrTxt.Txt("No Card Number")
            End If
        End If

        Return KeyreturnStructure

    End Function


    ''' <summary>
    ''' Links a pickup card to the current transaction's track. Clerk tracks are refused. The card
    ''' number is prompted for when empty; unlike the swipe handler, this prompt ignores
    ''' bUnattended. There are two duplicate checks: first against the transaction's own pickup card
    ''' lines, then against every track in the database. The card is added only when both checks
    ''' pass.
    ''' </summary>
    Private Function AllocateTrackPickupCard_Function(ByRef objTrans As cTransaction, ByVal szCardNo As String, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByRef objJournal As CustomJournal, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        If objTrans IsNot Nothing Then

            'you cant allocate track card to a clerk track
            If objTrans.TrackType <> EposDatabase.cTransaction.eTrackType.InternalCleckTrack Then

                'Get Card Number
                If szCardNo.Length = 0 Then
                    ' Same prompt as the swipe handler. Cancelling sets ResultError with no text,
                    ' so the key fails silently.
                    Dim Entry As New frmEntry("Enter Card Number", cMagCardConfig.eNumCardTypes.eTrackPickup, 30, False, False, String.Empty)
                    Entry.ShowDialog(m_ObjBaseForm)
                    If Entry.DialogResult = Windows.Forms.DialogResult.OK Then
                        szCardNo = Entry.ReturnString
                    Else
                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                    Entry.Dispose() : Entry = Nothing
                End If


                If KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    If szCardNo.Length > 0 Then


                        ' Pickup card lines store the card number in AltDescription, so that field
                        ' is what the typed number is compared with.
                        Dim aryLines As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.PickupCard, 0)
                        If aryLines IsNot Nothing Then
                            For Each cItem As cTransItem In aryLines
                                If cItem.ErrorCorrected = False Then
                                    ' Lines that were error-corrected are skipped, so a card
                                    ' removed from this track earlier can be allocated again.
                                    If cItem.AltDescription = szCardNo Then
                                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        KeyreturnStructure.szText = cUsrTxt.Txt("Card Already Allocated To This Track")
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        ' Runs only if the in-transaction check found no match. This second check
                        ' catches cards already held by other tracks.
                        If KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            'check to see if this card has already been assigned to a track.

                            Dim bOutOfDate As Boolean
                            Dim objTracks As Collection
                            Dim cT As New cTracking
                            objTracks = cT.GetTrackListFromTrackCard(objJournal, szCardNo, bOutOfDate, True, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                            cT.Disconnect()

                            If objTracks IsNot Nothing Then
                                If objTracks.Count > 0 Then
                                    ' Any match is an error, whichever track it is on. The first
                                    ' record's TypeString is used to tell the clerk where the card
                                    ' is in use.
                                    Dim cTrackRec As cTrackMasterRec = objTracks(1)
                                    KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    KeyreturnStructure.szText = cUsrTxt.Txt("Card Already Allocated On " & cTrackRec.TypeString)
                                End If
                            End If

                        End If

                        If KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ' Adds the card line to the transaction. Any security clerk override
                            ' carried by the key event is passed through to the new line.
                            objTrans.AddTrackPickupCard(objJournal, CurrencySymbolFormatted, szCardNo, objCurrentClerk, gblOptions.cThisECR, m_objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)
                        End If
                    Else
                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                End If
            Else
                ' Clerk tracks belong to clerks rather than customers, so this branch refuses the
                ' card and leaves the function bar page in place.
                KeyreturnStructure.bResetFunctionBarPage = False
                KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyreturnStructure.szText = cUsrTxt.Txt("Cannot Allocate To Clerk Tracks")

            End If
        Else
            KeyreturnStructure.bResetFunctionBarPage = False
            KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyreturnStructure.szText = cUsrTxt.NoTransaction
        End If

        Return KeyreturnStructure

    End Function

#End Region

    ''' <summary>
    ''' Creates a Remote Assistance invitation file with msra.exe, protected by a freshly generated
    ''' password. The password goes back to the caller through szPassword. When szEmail is not
    ''' empty, the file is emailed to that address with the password in the body. When szEmail is
    ''' empty, the file's bytes are returned in arrBytes instead. In both cases the file is deleted
    ''' afterwards.
    ''' </summary>
    Private Function RemoteAssistanceProc(ByVal szEmail As String, ByRef arrBytes As Byte(), ByRef szPassword As String) As KEYRETURN_STRUCT
        Dim KeyreturnStructure As New KEYRETURN_STRUCT

        Dim aryOut As New ArrayList
        ' The password is random letters and digits, as long as a two-digit day and month followed
        ' by the fixed suffix. It is returned to the caller and sent with the email so support can
        ' open the key file.
        szPassword = NewRemoteKeyPassword(4 + "PASSWORD_SUFFIX".Length)
        ' msra appends the .msrcincident extension to this base name. That is why every check
        ' below adds the extension.
        Dim szFile As String = gblOptions.szAppPath & "RemoteKey"
        Dim szCommand As String = "/saveasfile """ & szFile & """ " & szPassword
        ' Any earlier invitation file is removed first. Otherwise the wait loop could find an old
        ' file and send the wrong password with it.
        cUtilities.DeleteFile(szFile & ".msrcincident")
        ' Any running msra instance is closed before a new one is started with the save command.
        cSendMessage.KillApp("msra")
        ' Passes "/saveasfile <quoted path> <password>". The quotes keep an application path that
        ' contains spaces as a single argument.
        If cUtilities.RunDOSCommand("msra.exe", szCommand, aryOut, False) Then
            ' wait for it to complete
            For lCount As Integer = 1 To 20
                If cUtilities.FileExists(szFile & ".msrcincident") Then
                    Exit For
                Else
                    Threading.Thread.Sleep(1000)
                End If
            Next
            If cUtilities.FileExists(szFile & ".msrcincident") Then
                ' got the file, so send it by email to custom assistance
                If szEmail.Length > 0 Then
                    ' Sends the invitation file as an attachment, tagged with the company,
                    ' location, ECR and licence numbers and the version string. The body text
                    ' includes the password.
                    Dim cResult As cErrorSending.cSendErrorResult = cErrorSending.SendError(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode,
                                                                                        gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.LicenceNo, cUsrTxt.Txt("Remote Key File For Support"),
                                                                                        "Attached Is Remote Key File Password Is " & szPassword, szFile & ".msrcincident", gblOptions.szVersionString, szEmail, False)
                    If cResult.m_bError = True Then
                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyreturnStructure.szText = cUsrTxt.Txt("Failed To Email: #1", szEmail)
                        If cResult.m_szError.Length > 0 Then KeyreturnStructure.szText &= " " & cResult.m_szError
                    Else
                        ' sent email ok
                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultOK
                        KeyreturnStructure.szText = cUsrTxt.Txt("Waiting For Remote Support")
                        KeyreturnStructure.szMsgBoxTitleText = "Wait.."
                        KeyreturnStructure.bShowTextIfOKResult = True
                    End If
                Else  ' no email send so get attached file to attach to invoice
                    ' With no address, the file is read into arrBytes before the delete below
                    ' removes it.
                    arrBytes = cUtilities.FileToBytes(szFile & ".msrcincident")
                End If
                ' Deleted whether or not the email succeeded, so the invitation does not stay on
                ' disk.
                cUtilities.DeleteFile(szFile & ".msrcincident")
            Else
                KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyreturnStructure.szText = cUsrTxt.Txt("Failed To Find: #1", szFile & ".msrcincident")
            End If
        Else
            KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyreturnStructure.szText = cUsrTxt.Txt("Failed To Run msra.exe")
        End If
        Return KeyreturnStructure

    End Function

    ''' <summary>
    ''' Builds a random string of iLength letters and digits. Each byte comes from the cryptographic
    ''' RNG and is mapped onto the 62-character alphabet with Mod. For example, byte 200 gives 200
    ''' Mod 62 = 14, which is "O". An iLength of 0 gives an empty array and an empty string. Here
    ''' iLength is 4 plus the 15 characters of the literal, so 19.
    ''' </summary>
    Private Shared Function NewRemoteKeyPassword(ByVal iLength As Integer) As String
        Const szChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
        ' VB array bounds are inclusive, so an upper bound of iLength - 1 gives exactly iLength
        ' bytes.
        Dim arrRandom(iLength - 1) As Byte
        Using objRng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            objRng.GetBytes(arrRandom)
        End Using
        Dim sb As New System.Text.StringBuilder(iLength)
        For Each b As Byte In arrRandom
            ' Each random byte yields exactly one character, so the string's length equals the
            ' array's length.
            sb.Append(szChars.Chars(b Mod szChars.Length))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Asks for a support email address and starts a remote assistance request. An address
    ''' configured in the function record is used without asking; otherwise the popup keyboard asks
    ''' for one. Cancelling the keyboard fails the key and keeps the function bar page. Confirming
    ''' with an empty address returns OK and does nothing.
    ''' </summary>
    Private Function RemoteAssistance_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        Dim objMyFunction As New FunctionFlags.cRemoteAssistance(objRec)
        Dim szEmail As String = String.Empty
        ' The configured address takes priority over the keyboard prompt.
        If objMyFunction.m_szEmailToAddress.Length > 0 Then szEmail = objMyFunction.m_szEmailToAddress
        If szEmail.Length = 0 Then
            ' The popup keyboard takes its colours, button theme and full-keyboard flag from the
            ' global options and the ECR record, so it matches the rest of the till.
            Dim KeyBoard As New CustomControl.frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2,
                                                               cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, gblOptions.cThisECR.ButtonTheme,
                                                               gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.FullKeyboard), 0, False, cUsrTxt.Txt("Enter Email Address"),
                                                               cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)
            KeyBoard.Showdialog(m_ObjBaseForm)

            If KeyBoard.DialogResult = Windows.Forms.DialogResult.OK Then
                ' The address is used exactly as typed; it is not checked before it is passed to
                ' RemoteAssistanceProc.
                szEmail = KeyBoard.Text
            Else
                KeyreturnStructure.bResetFunctionBarPage = False
                KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            KeyBoard.Dispose() : KeyBoard = Nothing
        End If

        If KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If szEmail.Length > 0 Then
                ' Nothing and String.Empty are passed to ByRef parameters as literals, so the
                ' password and any file bytes set by RemoteAssistanceProc are not returned here.
                ' Because an address is always given, the file is emailed rather than returned.
                KeyreturnStructure = RemoteAssistanceProc(szEmail, Nothing, String.Empty)
            End If
        End If

        Return KeyreturnStructure

    End Function
    ''' <summary>
    ''' Emails a report to the address configured in the function record. A batch report number
    ''' below 1 means the report now in the viewer, and that is allowed only in reports mode. Any
    ''' other number loads that batch report header, switches it to emailed output with the
    ''' configured address, and runs it through RunBatchReport.
    ''' </summary>
    Private Function EmailReport_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByVal objThisECR As cECRRec) As KEYRETURN_STRUCT

        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        Dim objMyFunction As New FunctionFlags.cEMailReport(objRec)

        If objMyFunction.m_szEmailToAddress.Length > 0 Then
            ' Zero or a negative number selects the report currently on screen rather than a
            ' stored batch report.
            If objMyFunction.m_lBatchReportNo < 1 Then ' use current

                If CurrentMode = EngineEnums.eMode.eReportMode Then
                    KeyreturnStructure = EmailReport(objMyFunction.m_szEmailToAddress, objCurrentClerk, m_objReportViewer, False)
                Else
                    KeyreturnStructure.bResetFunctionBarPage = False
                    KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyreturnStructure.szText = cUsrTxt.Txt("Only Allowed In Reports Mode")
                End If

            Else ' get report no
                Dim cBRH As New cBatchReportsHead
                Dim cRep As cBatchReportsHeadRec = Nothing

                ' If the query fails to open, no error is set, so the key returns with its
                ' starting values.
                If cBRH.Open("Select * From " & cBRH.TableName & " Where ReportNo=" & objMyFunction.m_lBatchReportNo, False) = True Then
                    If cBRH.EOF = False Then
                        cRep = New cBatchReportsHeadRec
                        cRep.InitFromDatabase(cBRH)
                        ' Only the in-memory copy is changed to emailed output with the function's
                        ' address. The stored batch report record itself is not updated here.
                        cRep.m_eViewType = EposDatabase.cBatchReportsHead.eNumViewTypes.eEMailed
                        cRep.EMailReportTo = objMyFunction.m_szEmailToAddress
                        KeyreturnStructure = RunBatchReport(objTrans, cRep, False, Nothing, objCurrentClerk, m_objReportViewer, objKeyEventArgs, objRearDisplay, objThisECR)
                    Else
                        KeyreturnStructure.bResetFunctionBarPage = False
                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyreturnStructure.szText = cUsrTxt.Txt("Invalid Batch Report") & " " & objMyFunction.m_lBatchReportNo
                    End If
                End If
                ' Closed on every path, including a failed Open.
                cBRH.Close()

            End If
        Else
            KeyreturnStructure.bResetFunctionBarPage = False
            KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyreturnStructure.szText = cUsrTxt.Txt("No EMail Address Defined In Function")
        End If
        Return KeyreturnStructure
    End Function
    ''' <summary>
    ''' Prints a report on the ECR's receipt printer, which must be configured (ReceiptPrinter
    ''' greater than 0). The same rule as the email handler decides between the current viewer
    ''' report and a stored batch report. For the current report, the number of copies comes from
    ''' the function record. A batch report is run with its view type set to print.
    ''' </summary>
    Private Function PrintReport_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByVal objThisECR As cECRRec) As KEYRETURN_STRUCT

        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        Dim objMyFunction As New FunctionFlags.cPrintReport(objRec)

        ' A ReceiptPrinter value of 0 or less means no printer is set, so both report sources are
        ' refused.
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            If objMyFunction.m_lBatchReportNo < 1 Then ' use current

                If CurrentMode = EngineEnums.eMode.eReportMode Then
                    ' The False first argument is passed straight through; the copy count is the
                    ' function record's m_iNoOfCopies.
                    KeyreturnStructure = PrintReport(False, objMyFunction.m_iNoOfCopies, m_objReportViewer, objCurrentClerk)
                Else
                    KeyreturnStructure.bResetFunctionBarPage = False
                    KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyreturnStructure.szText = cUsrTxt.Txt("Only Allowed In Reports Mode")
                End If
            Else ' get report no
                Dim cBRH As New cBatchReportsHead
                Dim cRep As cBatchReportsHeadRec = Nothing

                If cBRH.Open("Select * From " & cBRH.TableName & " Where ReportNo=" & objMyFunction.m_lBatchReportNo, False) = True Then
                    If cBRH.EOF = False Then
                        cRep = New cBatchReportsHeadRec
                        cRep.InitFromDatabase(cBRH)
                        ' Only the view type is overridden; every other setting comes from the
                        ' stored header.
                        cRep.m_eViewType = EposDatabase.cBatchReportsHead.eNumViewTypes.ePrint
                        KeyreturnStructure = RunBatchReport(objTrans, cRep, False, Nothing, objCurrentClerk, m_objReportViewer, objKeyEventArgs, objRearDisplay, objThisECR)
                    Else
                        KeyreturnStructure.bResetFunctionBarPage = False
                        KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyreturnStructure.szText = cUsrTxt.Txt("Invalid Batch Report") & " " & objMyFunction.m_lBatchReportNo
                    End If
                End If
                cBRH.Close()

            End If
        Else
            KeyreturnStructure.bResetFunctionBarPage = False
            KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyreturnStructure.szText = cUsrTxt.Txt("No Receipt Printer Defined")
        End If
        Return KeyreturnStructure
    End Function

    ''' <summary>
    ''' Opens the PLU search form and rings up the chosen item as if its PLU key had been pressed.
    ''' The price level shown in the search is the transaction's level; a level below 1 falls back
    ''' to the ECR default. Cancelling returns OK with no item and keeps the function bar page. A
    ''' missing or disabled PLU returns an error text.
    ''' </summary>
    Private Function PluSearch_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal szKeyPadValue As String) As KEYRETURN_STRUCT

        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        Dim nPriceLevel As Integer = 0
        ' With no open transaction, the level starts at 0 and falls back to the ECR default on the
        ' next line.
        If objTrans IsNot Nothing Then nPriceLevel = objTrans.PriceLevel
        If nPriceLevel < 1 Then nPriceLevel = gblOptions.cThisECR.DefaultPriceLevel

        Dim objMyFunction As New FunctionFlags.cPluSearch(objRec)
        Dim frm As New frmPLUSearch(nPriceLevel)
        Dim lOffset As Long = 0
        ' The form's size is scaled against the working area before it is shown.
        frm.Size = EposDatabase.cUtilities.ScaleDimensions(frm.Size, Me.WorkingArea, 150)

        frm.SalesGroup = objMyFunction.m_iSalesGroup

        frm.SearchByPluNumber = objMyFunction.GetFlag(FunctionFlags.cPluSearch.Flags.eNumberSearchOnly)

        ' A configured sales group limits the search to that group and opens straight on PLU
        ' selection. Without one, the form starts on sales group selection.
        If objMyFunction.m_iSalesGroup > 0 Then
            frm.SalesGroupOnly = True
            frm.SelectMode = frmPLUSearch.eSelectMode.ePlu
        Else
            frm.SalesGroupOnly = False
            frm.SelectMode = frmPLUSearch.eSelectMode.eSalesGroup
        End If
        frm.ShowDialog(m_ObjBaseForm)

        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
            lOffset = frm.SelectedPlu

        Else
            KeyreturnStructure.bResetFunctionBarPage = False
        End If
        frm.Dispose() : frm = Nothing

        ' lOffset stays 0 when the form is cancelled, so nothing is added.
        If lOffset > 0 Then
            'Do plu Add here
            Dim cPRec As cPluRec = New cPlu().FindCache(lOffset)
            If cPRec IsNot Nothing Then

                If cPRec.m_bDisabled = False Then
                    ' A temporary numeric button is built with key type ePLU and the selected
                    ' offset. This lets the normal PLU key path do the pricing and posting.
                    Dim Button As New CustomControl.KeyboardControl.cButton(Color.AliceBlue, 0, 0, 1, 1.0, CustomControl.KeyboardControl.cButton.eKeyBoardType.eNumeric)
                    Button.KeyType() = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePLU
                    Button.KeyOffset = lOffset
                    ' The result from PLU_Keyaction becomes this key's result, replacing the
                    ' structure built above.
                    KeyreturnStructure = PLU_Keyaction(objJournal, objTrans, Button, objFromKeyboard, Nothing, False, False, bFromMacro, 0, False, 0, False, objKeyEventArgs, objRearForm, False, Nothing, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, szKeyPadValue, Nothing, Nothing, Nothing, Nothing)
                Else

                    KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyreturnStructure.bResetFunctionBarPage = False
                    KeyreturnStructure.szText = cPRec.DescriptionWithNumber & vbCrLf & cUsrTxt.Txt("Disabled")
                End If


            Else
                KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyreturnStructure.bResetFunctionBarPage = False
                KeyreturnStructure.szText = cUsrTxt.Txt("Invalid PLU #1", lOffset)
            End If
        End If

        Return KeyreturnStructure

    End Function

    ''' <summary>
    ''' Removes the service charge from the open transaction. On the payment screen, the subtotal
    ''' lines are taken out first and rebuilt with PrepareSubTotal afterwards. This way the
    ''' displayed subtotal reflects the totals without the charge. Outside the payment screen, only
    ''' the charge is removed.
    ''' </summary>
    Private Function NoServiceChange_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec, ByVal szAppPath As String) As KEYRETURN_STRUCT

        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        If objTrans IsNot Nothing Then
            ' RemoveServiceCharge reads SecurityClerkOverride, so a missing argument is replaced
            ' with an empty one. Because the parameter is ByRef, the caller's variable also
            ' receives this new instance.
            If objKeyEventArgs Is Nothing Then objKeyEventArgs = New PosLinkKeyEventArgs()

            If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                ' The subtotal lines must go before the charge is removed. Each removal is logged
                ' under the NoService log type.
                objTrans.RemoveSubTotalLines(szAppPath, cLog.eLogType.NoService, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)
            End If
            ' The True argument and any security clerk override from the key event are passed
            ' unchanged to the transaction.
            objTrans.RemoveServiceCharge(szAppPath, cLog.eLogType.NoService, objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, True, objKeyEventArgs.SecurityClerkOverride)
            If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                ' Rebuilds the subtotal after the charge has gone. This only happens on the
                ' payment screen, matching the earlier removal.
                PrepareSubTotal(objJournal, szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.NotDefined)
            End If
        Else
            KeyreturnStructure.bResetFunctionBarPage = False
            KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyreturnStructure.szText = cUsrTxt.NoTransaction
        End If

        Return KeyreturnStructure
    End Function

    ''' <summary>
    ''' Lets a clerk pick a PLU and edit its barcodes. After the barcode form is confirmed, the PLU
    ''' is sent out with SendData. When a stock link location and database path are configured,
    ''' every local barcode of that PLU missing from the stock link BARCODES table for that location
    ''' is then copied there.
    ''' </summary>
    Private Function AddBarCode_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim KeyreturnStructure As New KEYRETURN_STRUCT
        KeyreturnStructure.szJournalText = String.Empty
        KeyreturnStructure.szText = String.Empty

        Dim objMyFunction As New FunctionFlags.cAddBarcode(objRec)

        ' Price level 0 is passed because the search is used here only to pick a PLU, not to sell
        ' one.
        Dim frm As New frmPLUSearch(0)
        ' Nothing assigned to a Long gives 0, so a cancelled search leaves nothing to edit.
        Dim lOffset As Long = Nothing
        frm.Size = EposDatabase.cUtilities.ScaleDimensions(frm.Size, Me.WorkingArea, 150)

        frm.SalesGroup = objMyFunction.m_iSalesGroup

        frm.SearchByPluNumber = objMyFunction.GetFlag(FunctionFlags.cAddBarcode.Flags.eNumberSearchOnly)

        If objMyFunction.m_iSalesGroup > 0 Then
            frm.SalesGroupOnly = True
            frm.SelectMode = frmPLUSearch.eSelectMode.ePlu
        Else
            frm.SalesGroupOnly = False
            frm.SelectMode = frmPLUSearch.eSelectMode.eSalesGroup
        End If
        frm.ShowDialog(m_ObjBaseForm)

        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
            lOffset = frm.SelectedPlu

        Else
            KeyreturnStructure.bResetFunctionBarPage = False
        End If
        frm.Dispose() : frm = Nothing

        ' The barcode form is shown only for a real selection. Cancelling returns OK with the
        ' function bar page kept.
        If lOffset > 0 Then

            Dim bf As New frmAddRemoveBarcodes(lOffset)

            bf.ShowDialog(m_ObjBaseForm)
            If bf.DialogResult = Windows.Forms.DialogResult.OK Then
                ' The PLU is sent before the stock link sync. An unreachable remote drive
                ' therefore still leaves the PLU change sent.
                SendData(lOffset, cProgramItems.enumProgramOptions.ePLUs)
                If cGlobalOptions.GetOption.StockLinkLocationCode.Length > 0 Then
                    If cGlobalOptions.GetOption.StockLinkDataBasePath.Length > 0 Then

                        ' The stock link database is on a remote path. If it cannot be reached,
                        ' the key returns an error and no rows are synced.
                        If CheckRemoteDrive(gblOptions.cThisECR, cGlobalOptions.GetOption.StockLinkDataBasePath) = False Then
                            KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyreturnStructure.szText = cUsrTxt.Txt("Cannot Access Remote Drive")

                        End If

                        If KeyreturnStructure.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                            Dim cBars As New cBarcodes
                            Dim cBR As New cBarcodeRec

                            ' Walks every local barcode row for this PLU. A new stock link
                            ' recordset is opened and closed for each row.
                            If cBars.Find("PluNo=" & lOffset, True) = True Then
                                Do Until cBars.EOF = True
                                    cBR.InitFromDatabase(cBars)
                                    Dim objStkRSet As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                                    ' Location and barcode are placed inside quotes, with any
                                    ' embedded single quote doubled. The PLU is a Long, so it is
                                    ' added without quotes.
                                    If objStkRSet.Open("Select * From BARCODES Where PLU=" & lOffset & " AND Location='" & Replace(cGlobalOptions.GetOption.StockLinkLocationCode, "'", "''") & "' AND BarCode='" & Replace(cBR.m_szBarCode, "'", "''") & "'") = True Then
                                        ' A row is inserted only when none matches. The sync never
                                        ' changes or deletes existing stock link rows.
                                        If objStkRSet.EOF = True Then
                                            objStkRSet.AddNew()
                                            objStkRSet.SetFields("PLU", cBR.m_lPluNo)
                                            objStkRSet.SetFields("Location", cGlobalOptions.GetOption.StockLinkLocationCode)
                                            objStkRSet.SetFields("BarCode", cBR.m_szBarCode)
                                            objStkRSet.Update()
                                        End If
                                    End If
                                    objStkRSet.Close()
                                    cBars.MoveNext()
                                Loop
                            End If
                            cBars.Close()
                        End If
                    End If
                End If
            End If
            bf.Dispose() : bf = Nothing

        End If


        Return KeyreturnStructure
    End Function


    ''' <summary>
    ''' E-mails the report in the viewer to szEmailTo. When the mail cannot be sent the report is
    ''' printed instead, on a thread when bPrintOnThread is set, and an error is returned.
    ''' </summary>
    Private Function EmailReport(ByVal szEmailTo As String, ByRef objCurrentClerk As cClerkRec, ByRef objReportViewer As CustomControl.ReportView, ByVal bPrintOnThread As Boolean) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        Dim objPrintDoc As New cPrintDocument
        objPrintDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
        objPrintDoc.DocDesc = "Email Report"
        objPrintDoc.CurrencyChar = CurrencySymbolFormatted
        ' A return value below 1 means the print document could not be built from the viewer. The
        ' method returns at once, before any send is attempted.
        If cPrinting.CreatePrintDoc(objPrintDoc, objReportViewer, objCurrentClerk) < 1 Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("Failed To Create Print Document")
            Return objReturn
        End If

        ' The document is sent with the email send type to szEmailTo, using the ECR record and a
        ' count of 1. bPrintOnThread decides whether this runs on a thread.
        Dim objResult As cPrinting.cPrintResult = cPrinting.PrintTheDocument(objPrintDoc, bPrintOnThread, cPrinting.eNumSendType.eEmail, szEmailTo, gblOptions.cThisECR, 1)
        ' Only EmailFailed is checked. The rest of objResult does not affect the returned code.
        If objResult.EmailFailed Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("Failed To Email Report To") & " " & szEmailTo
        End If
        Return objReturn
    End Function
End Class
