' Implements the point-of-sale function keys that deal with customers and tracks. These keys link
' a checked-in loyalty customer, record a customer's allergens or dietary requirements on the
' sale, open a table or tab by its passcode, and browse stored tracks. Each handler receives the
' journal, the current transaction and the display devices, and returns a KEYRETURN_STRUCT whose
' iRetCode and szText tell the caller whether the key succeeded and what to show. Both the
' passcode route and the browse route open the chosen track through OpenTrackFromFunction. That
' method stores the current transaction as a track, clears it, and then loads the selected track
' into the ByRef objTrans so that later key events act on it.
Option Explicit On

Imports System.Collections.Generic
Imports PosLink.cTransaction
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cMediaRec
Imports EposDatabase.cUsrTxt
Imports EposDatabase.cGlobalOptions
Imports PosLink.EngineEnums
Imports EposDatabase.cGlobalFlags
Imports CustomControl
Imports EposDatabase.cOptionsRec
Imports PosLink.mainModule
Imports EposDatabase.ModifierCharge
Imports PosLink.cProductButtonFlags
Imports EposDatabase.cAllergens
Imports PosLink.PinToTableIntegration
Imports EposDatabase.cOptions
Imports CustomControl.Password
Imports CustomControl.RoundedListview
Imports gfunc = PosLink.globalFunctions
Imports PosLink.HttpSenderModule
Imports EposComms.cBircComms
Imports EposDatabase.cButtons
Imports EposDatabase.cMagCardConfig
Imports EposDatabase.cPasswordMasterRec
Imports EposDatabase.cFunctionsRec
Imports EposDatabase.ScaleBarcodeFunctions
Imports PosLink.cPrinterConfig
Imports EposDatabase.cSessionRec
Imports EposDatabase.cUserRec
Imports PosLink.BiometricControllerV2
Imports EposDatabase.cClerkRec
Imports PosLink.ResTableInterface
Imports PosLink.ResTableInterface.cResTableInterface
Imports EposWebComms
Imports System.Text.RegularExpressions
Imports EposDatabase.cImportLabourRec
Imports CustomControl.HTMLEditor
Imports EposComms
Imports PosLink.StatusEnums
Imports EposDatabase.cLoyaltyRec
Imports EposDatabase.cTransaction
Imports EposDatabase.cLoyaltyBookMarkRec
Imports PosLink.WordPress
Imports EposDatabase.cProductLinkRec
Imports System.Security.Cryptography
Imports System.Collections
Imports EposDatabase.cTrackMasterRec
Imports PosLink.OnlineEpos
Imports EposDatabase.cSITOfflineTransRec
Imports EposDatabase.cITSecurityOptionsRec
Imports PosLink.cTimeSheet

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Links a checked in customer to the current transaction
    ''' </summary>
    Private Function LinkCheckedInCustomer_Function(ByRef objJournal As CustomJournal, _
                                                ByRef objTrans As cTransaction, _
                                                ByVal objRec As cFunctionsRec, _
                                                ByRef objCurrentClerk As cClerkRec, _
                                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                ByRef objRearForm As frmRearScreen, _
                                                ByVal bUnattended As Boolean, _
                                                ByRef objRearDisplay As cRearDisplay, _
                                                ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT

        ' Links a checked-in customer to the current sale, using the provider chosen by the
        ' function record's mode. The result starts as ResultOK with empty texts, so a supported
        ' mode whose routine reports no error returns success with nothing to display.
        Dim res As New KEYRETURN_STRUCT

        res.szJournalText = String.Empty
        res.szText = String.Empty
        res.iRetCode = eNumRetCode.ResultOK

        ' The function record is wrapped so its mode can be read; the mode is compared against
        ' media type values to choose the loyalty provider.
        Dim fn As New EposDatabase.FunctionFlags.cLinkCheckedInCustomer(objRec)

        If (Not objTrans Is Nothing) Then

            ' Each supported mode calls its own loyalty-entry routine with the same leading
            ' arguments: empty initial text, -1, False, and True before the unattended flag. Only
            ' the error flag, message text and message-box title are copied back into the key
            ' result; anything else the routine returns is ignored here.
            Select Case fn.m_eMode
                Case cMediaRec.eNumMediaTypes.PepperPayment
                    Dim result As cEnterLoyaltyDetailsResult = EnterPepperLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If result.m_bError Then
                        res.iRetCode = eNumRetCode.ResultError
                        res.szText = result.m_szText
                        res.szMsgBoxTitleText = result.m_szMsgBoxTitleText
                    End If
                Case cMediaRec.eNumMediaTypes.PepperQRPayment
                    Dim result As cEnterLoyaltyDetailsResult = EnterPepperQRLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If result.m_bError Then
                        res.iRetCode = eNumRetCode.ResultError
                        res.szText = result.m_szText
                        res.szMsgBoxTitleText = result.m_szMsgBoxTitleText
                    End If
                Case cMediaRec.eNumMediaTypes.PepperManualCheckIn
                    Dim result As cEnterLoyaltyDetailsResult = EnterPepperManualCheckinLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If result.m_bError Then
                        res.iRetCode = eNumRetCode.ResultError
                        res.szText = result.m_szText
                        res.szMsgBoxTitleText = result.m_szMsgBoxTitleText
                    End If
                Case cMediaRec.eNumMediaTypes.PlaytechNeonID
                    ' This provider's routine takes four extra arguments beyond the shared set,
                    ' including this terminal's ECR record from the global options.
                    Dim result As cEnterLoyaltyDetailsResult = EnterPlaytechNeonCustomerDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, False, mainModule.gblOptions.cThisECR, True, False)
                    If result.m_bError Then
                        res.iRetCode = eNumRetCode.ResultError
                        res.szText = result.m_szText
                        res.szMsgBoxTitleText = result.m_szMsgBoxTitleText
                    End If
                ' Any mode other than the four media types above fails the key with a translated
                ' "Not Supported" message and calls no provider.
                Case Else
                    'Not supported
                    res.szText = cUsrTxt.Txt("Not Supported")
                    res.iRetCode = eNumRetCode.ResultError
            End Select

        Else
            ' Without a current transaction there is no sale to attach a customer to, so the key
            ' fails with the standard no-transaction text.
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.NoTransaction
        End If

        Return res

    End Function

    Private Function CustomerAllergens_Function(ByRef objJournal As CustomJournal, _
                                                ByRef objTrans As cTransaction, _
                                                ByVal objRec As cFunctionsRec, _
                                                ByRef objCurrentClerk As cClerkRec, _
                                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                ByRef objRearForm As frmRearScreen, _
                                                ByVal bUnattended As Boolean, _
                                                ByRef objRearDisplay As cRearDisplay, _
                                                ByRef objSalesBroadcast As cSalesBroadcast, _
                                                ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        ' Lets the operator tick the allergens or dietary requirements that apply to the current
        ' sale, and stores the ticked set on the transaction. iRetCode is assigned only on the
        ' error paths, so success depends on the struct's initial value.
        Dim res As New KEYRETURN_STRUCT

        res.szJournalText = String.Empty
        res.szText = String.Empty

        If (Not objTrans Is Nothing) Then

            ' These flags come from the pressed function record. Only the ShowAllergenWarnings
            ' flag is read, and it is copied onto the transaction for each selected entry.
            Dim bFlags As New cCustomerAllergens(objRec)
            ' A global option selects the catalogue. Dietary requirements use cDietaryRequirements
            ' records, and every other setting uses the plain allergen list. Both branches build
            ' the same dialog but differ in the record type, the image field, the in-use filter
            ' and the applies-to-all value.
            If cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = eAllergenAndDietarySuitabilityMethod.DietaryRequirements Then
                ' A Nothing cache and an empty cache are both reported as "No Allergens
                ' Configured", and no dialog is shown in either case.
                Dim lstAllergens As SortedList = New cDietaryRequirements().SortedCache

                If (Not lstAllergens Is Nothing) Then

                    If lstAllergens.Count > 0 Then
                        'create checkbox selection list showing all allergens
                        Dim frm As New frmListSelection()
                        frm.Title = cUsrTxt.Txt("Allergens")

                        ' The list has three columns: an image, the description and a centred
                        ' Selected toggle. Column numbers here must match those used by SetItem
                        ' and SetToggleCol below.
                        frm.AddCol(1, "XXXX", String.Empty)
                        frm.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Allergen"))
                        frm.AddCol(3, "SelectedX", cUsrTxt.Txt("Selected"), StringAlignment.Center)

                        frm.ShowHeaders = True

                        ' Column 3 becomes a tick box driven by each item's ToggleState, so the
                        ' dialog opens with the transaction's current choices already ticked.
                        frm.SetToggleCol(3, "Selected", String.Empty)
                        frm.ItemPadding(14)

                        ' Double-click is turned off, so the operator changes entries only by
                        ' toggling and confirms the dialog explicitly.
                        frm.DisableDoubleClick = True

                        For Each item As DictionaryEntry In lstAllergens

                            Dim allergenRec As cDietaryRequirementsRec = CType(item.Value, cDietaryRequirementsRec)

                            ' Only dietary records marked in use are offered; records not in use
                            ' never appear and so can never be selected.
                            If allergenRec.m_bInUse Then

                                Dim lvItem As New CustomControl.RoundedListview.RoundedListViewItem
                                ' The image is loaded from the Images\Keyboard folder under the
                                ' application path, using the record's image file name.
                                Dim szImagePath = mainModule.gblOptions.szAppPath & "Images\Keyboard\" & allergenRec.ImageFileName
                                lvItem.SetItem(1, 1, CustomControl.cImageCache.ImageFromFile(szImagePath, True))
                                lvItem.SetItem(2, 1, allergenRec.Description)

                                ' The transaction is asked for its state at this record's offset,
                                ' and the selected flag on that state pre-ticks the row.
                                Dim selectedAllergen As EposDatabase.cAllergenRec = objTrans.GetAllergenState(allergenRec.m_lOffset)
                                lvItem.ToggleState = selectedAllergen.m_bSelected

                                'use the tag to store the allergen record
                                lvItem.ItemData = allergenRec

                                frm.AddItem(lvItem)

                            End If

                        Next

                        ' The dialog is modal and owned by the engine's base form, so the function
                        ' does not continue until it closes.
                        frm.ShowDialog(m_ObjBaseForm)

                        ' On cancel or any other non-OK result, the transaction's allergen state
                        ' is left exactly as it was.
                        If (frm.DialogResult = DialogResult.OK) Then

                            Dim allergenList As ArrayList = frm.SelectedItems

                            ' Existing allergens are cleared before the ticked items are written
                            ' back. The result therefore replaces the previous set, and unticking
                            ' an entry removes it.
                            objTrans.ClearAllergens()

                            For Each entry As RoundedListViewItem In allergenList

                                Dim allergen As cDietaryRequirementsRec = CType(entry.ItemData, cDietaryRequirementsRec)
                                ' Each ticked record is stored by offset with its description, its
                                ' applies-to-all setting and a selected value of True.
                                objTrans.SetAllergenState(allergen.m_lOffset, allergen.Description, allergen.m_bAppliesToAll, True)

                                'we need to set the no warnings to match the global flag
                                'so that they get picked up on the ticket
                                objTrans.AllergenShowWarnings = bFlags.GetFlag(cCustomerAllergens.Flags.ShowAllergenWarnings)

                            Next

                        End If

                        ' The form is disposed whether or not OK was pressed.
                        frm.Dispose()
                        frm = Nothing

                        'update the keys on the keyboard to reflect the new dietary requirement
                        ReInitKeybaord = True
                        ' The keyboards are rebuilt after both OK and cancel, so product keys
                        ' reflect the transaction's current dietary state.
                        RefreshKeyboards(Nothing, objTrans)
                    Else
                        res.iRetCode = eNumRetCode.ResultError
                        res.szText = "No Allergens Configured"
                    End If
                Else
                    res.iRetCode = eNumRetCode.ResultError
                    res.szText = "No Allergens Configured"
                End If
            Else
                ' This is the same flow using the allergen list. The image comes from ThumbURL,
                ' every record is listed without an in-use check, and applies-to-all is always
                ' stored as False.
                Dim lstAllergens As SortedList = New cAllergens().SortedCache

                If (Not lstAllergens Is Nothing) Then

                    If lstAllergens.Count > 0 Then
                        'create checkbox selection list showing all allergens
                        Dim frm As New frmListSelection()
                        frm.Title = cUsrTxt.Txt("Allergens")

                        frm.AddCol(1, "XXXX", String.Empty)
                        frm.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Allergen"))
                        frm.AddCol(3, "SelectedX", cUsrTxt.Txt("Selected"), StringAlignment.Center)

                        frm.ShowHeaders = True

                        frm.SetToggleCol(3, "Selected", String.Empty)
                        frm.ItemPadding(14)

                        frm.DisableDoubleClick = True

                        For Each item As DictionaryEntry In lstAllergens

                            Dim allergenRec As cAllergens.cAllergenRec = CType(item.Value, cAllergens.cAllergenRec)

                            Dim lvItem As New CustomControl.RoundedListview.RoundedListViewItem
                            Dim szImagePath = mainModule.gblOptions.szAppPath & "Images\Keyboard\" & allergenRec.ThumbURL
                            lvItem.SetItem(1, 1, CustomControl.cImageCache.ImageFromFile(szImagePath, True))
                            lvItem.SetItem(2, 1, allergenRec.Description)

                            ' The transaction state is looked up by the allergen's offset, so both
                            ' catalogues share the transaction's offset-keyed allergen store.
                            Dim selectedAllergen As EposDatabase.cAllergenRec = objTrans.GetAllergenState(allergenRec.m_lOffset)
                            lvItem.ToggleState = selectedAllergen.m_bSelected

                            'use the tag to store the allergen record
                            lvItem.ItemData = allergenRec

                            frm.AddItem(lvItem)

                        Next

                        frm.ShowDialog(m_ObjBaseForm)

                        If (frm.DialogResult = DialogResult.OK) Then

                            Dim allergenList As ArrayList = frm.SelectedItems

                            objTrans.ClearAllergens()

                            For Each entry As RoundedListViewItem In allergenList

                                Dim allergen As cAllergens.cAllergenRec = CType(entry.ItemData, cAllergens.cAllergenRec)
                                ' Unlike the dietary branch, applies-to-all is always False here
                                ' because the allergen record supplies no such value.
                                objTrans.SetAllergenState(allergen.m_lOffset, allergen.Description, False, True)

                                'we need to set the no warnings to match the global flag
                                'so that they get picked up on the ticket
                                objTrans.AllergenShowWarnings = bFlags.GetFlag(cCustomerAllergens.Flags.ShowAllergenWarnings)

                            Next

                        End If

                        frm.Dispose()
                        frm = Nothing

                        'update the keys on the keyboard to reflect the new dietary requirement
                        ReInitKeybaord = True
                        RefreshKeyboards(Nothing, objTrans)
                    Else
                        res.iRetCode = eNumRetCode.ResultError
                        res.szText = "No Allergens Configured"
                    End If
                Else
                    res.iRetCode = eNumRetCode.ResultError
                    res.szText = "No Allergens Configured"
                End If

            End If
        Else
            ' No transaction means there is nowhere to record allergens, so the key fails with the
            ' no-transaction text.
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.NoTransaction
        End If

        Return res

    End Function

    Private Function OpenTrackWithPinCode_Function(ByRef objJournal As CustomJournal, _
                                                ByRef objTrans As cTransaction, _
                                                ByVal objRec As cFunctionsRec, _
                                                ByRef objCurrentClerk As cClerkRec, _
                                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                ByRef objRearForm As frmRearScreen, _
                                                ByVal bUnattended As Boolean, _
                                                ByRef objRearDisplay As cRearDisplay, _
                                                ByRef objSalesBroadcast As cSalesBroadcast, _
                                                ByRef objCCTVDevice As cCCTVDevice, _
                                                ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' Opens an existing table or tab identified by its passcode or passphrase. Open tracks are
        ' gathered first, then the operator types a code or picks from a list, depending on the
        ' function record.
        Dim res As New KEYRETURN_STRUCT

        res.szJournalText = String.Empty
        res.szText = String.Empty

        If (Not objTrans Is Nothing) Then

            ' The function record's entry type decides whether the operator uses a numeric keypad,
            ' an alphanumeric keyboard or a list of tracks.
            Dim bFlags As New cOpenTrackWithPasscode(objRec)
            Dim objTracking As New cTracking
            Dim dlgResult As DialogResult
            Dim sPassCode As String = String.Empty
            Dim arrFiltered As New ArrayList

            'Search for tables
            Dim bCheckShared As Boolean
            ' bCheckShared keeps its default of False while shared tracks are searched. The same
            ' two variables are passed to both lookups below.
            Dim bSearchShared As Boolean = True
            ' Tables are fetched first and tabs second with identical arguments. The
            ' passcode-bearing tracks from both lookups are merged into arrFiltered, tables first.
            Dim bGetTracksList As cTracking.GetTracksListResult = objTracking.GetTracksList( _
                                                                eTrackType.Table, _
                                                                bCheckShared, _
                                                                bSearchShared, _
                                                                True, _
                                                                cLog.eLogType.Open_Track, _
                                                                objCurrentClerk, _
                                                                mainModule.gblOptions.cThisECR, _
                                                                objTrans, _
                                                                bUnattended, _
                                                                mainModule.gblOptions.szAppPath, _
                                                                -1)

            ' The loop runs from 1 to Count and reads Item(i), so the track collection is indexed
            ' from 1.
            If bGetTracksList.m_arrTracks IsNot Nothing AndAlso bGetTracksList.m_arrTracks.Count > 0 Then
                Dim i As Integer
                Dim objtrack As EposDatabase.cTrackMasterRec
                For i = 1 To bGetTracksList.m_arrTracks.Count
                    objtrack = CType(bGetTracksList.m_arrTracks.Item(i), EposDatabase.cTrackMasterRec)
                    ' A track is kept only if it is a valid open track and carries a passcode or
                    ' passphrase. Entries that are null or closed are skipped.
                    If objtrack IsNot Nothing AndAlso objtrack.ValidOpenTrack Then
                        If objtrack.HasPasscodeorPassphrase Then
                            arrFiltered.Add(objtrack)
                        End If
                    End If
                Next
            End If

            'Search for tabs
            bGetTracksList = objTracking.GetTracksList( _
                                                                eTrackType.Tab, _
                                                                bCheckShared, _
                                                                bSearchShared, _
                                                                True, _
                                                                cLog.eLogType.Open_Track, _
                                                                objCurrentClerk, _
                                                                mainModule.gblOptions.cThisECR, _
                                                                objTrans, _
                                                                bUnattended, _
                                                                mainModule.gblOptions.szAppPath, _
                                                                -1)


            If bGetTracksList.m_arrTracks IsNot Nothing AndAlso bGetTracksList.m_arrTracks.Count > 0 Then
                Dim i As Integer
                Dim objtrack As EposDatabase.cTrackMasterRec
                For i = 1 To bGetTracksList.m_arrTracks.Count
                    objtrack = CType(bGetTracksList.m_arrTracks.Item(i), EposDatabase.cTrackMasterRec)
                    If objtrack IsNot Nothing AndAlso objtrack.ValidOpenTrack Then
                        If objtrack.HasPasscodeorPassphrase Then
                            arrFiltered.Add(objtrack)
                        End If
                    End If
                Next
            End If

            Dim objSelectedTrack As cTrackMasterRec = Nothing

            ' If neither lookup produced a passcode-bearing track, no entry dialog is shown and
            ' the key fails with "No Tracks Available".
            If arrFiltered.Count > 0 Then
                Select Case bFlags.m_eEntryType
                    Case cOpenTrackWithPasscode.enumEntryType.KeyPadENTRY
                        ' A blank confirmed entry is treated as a cancel. The track search then
                        ' never runs and the key ends without opening anything.
                        Dim frmKeyPadEntry As New frmEntry("Enter Code", cMagCardConfig.eNumCardTypes.Pin, 50, False, False, String.Empty)
                        frmKeyPadEntry.ShowDialog(m_ObjBaseForm)
                        dlgResult = frmKeyPadEntry.DialogResult
                        If dlgResult = DialogResult.OK Then
                            If frmKeyPadEntry.ReturnString.Length = 0 Then
                                dlgResult = DialogResult.Cancel
                            Else
                                sPassCode = frmKeyPadEntry.ReturnString
                                ' The first filtered track whose HasPinCode accepts the typed code
                                ' is chosen, so tables win over tabs when both match. If nothing
                                ' matches, no track is selected and the key returns without an
                                ' error message.
                                For Each objTrack As cTrackMasterRec In arrFiltered
                                    If objTrack.HasPinCode(sPassCode) Then
                                        objSelectedTrack = objTrack
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        frmKeyPadEntry.Dispose()
                        frmKeyPadEntry = Nothing
                    Case cOpenTrackWithPasscode.enumEntryType.AlphaNumericENTRY
                        ' The alphanumeric keyboard follows the same rules as the keypad: a blank
                        ' entry counts as a cancel and the first matching track wins.
                        Dim frmAlphaNumericalEntry As New frmAlphaEntry("Enter Code", cMagCardConfig.eNumCardTypes.Pin, 50, False, False, True, False)
                        frmAlphaNumericalEntry.ShowDialog(m_ObjBaseForm)
                        dlgResult = frmAlphaNumericalEntry.DialogResult
                        If dlgResult = DialogResult.OK Then
                            If frmAlphaNumericalEntry.ReturnString.Length = 0 Then
                                dlgResult = DialogResult.Cancel
                            Else
                                sPassCode = frmAlphaNumericalEntry.ReturnString
                                For Each objTrack As cTrackMasterRec In arrFiltered
                                    If objTrack.HasPinCode(sPassCode) Then
                                        objSelectedTrack = objTrack
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        frmAlphaNumericalEntry.Dispose()
                        frmAlphaNumericalEntry = Nothing

                    Case Else

                        ' For any other entry type, the operator picks directly from the filtered
                        ' tracks with no code typed. The dialog closes itself after the configured
                        ' dialog timeout.
                        Dim frmSelect As New frmIRCTrackSelect(eTrackType.Any, objTrans, True, False, objCurrentClerk, frmIRCTrackSelect.eViewType.eTracksWithPinCode, arrFiltered, objTrans)
                        frmSelect.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        frmSelect.ShowDialog(m_ObjBaseForm)
                        dlgResult = frmSelect.DialogResult
                        If dlgResult = DialogResult.OK Then
                            objSelectedTrack = frmSelect.SelectedTrack
                            If objSelectedTrack IsNot Nothing Then
                                sPassCode = objSelectedTrack.PassCode
                            End If
                        End If
                        frmSelect.Dispose()
                        frmSelect = Nothing

                End Select

                ' A track is opened only when the dialog returned OK, a track was chosen and its
                ' offset is positive. An offset of zero or less is ignored silently.
                If dlgResult = DialogResult.OK AndAlso objSelectedTrack IsNot Nothing Then
                    If objSelectedTrack.m_Offset > 0 Then
                        ' When the current transaction is a plain sale, the chosen track is opened
                        ' straight over it. Otherwise the current track must first be stored,
                        ' which OpenTrackFromFunction does before opening the chosen one.
                        If objTrans.TrackType = eTrackType.Sale Then
                            If Not OpenTable(objJournal, objTrans, objSelectedTrack.m_Type, True, objSelectedTrack.m_Offset, False, True, False, _
                                objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, String.Empty, String.Empty, Nothing, objRearDisplay, _
                                objSalesBroadcast, objCCTVDevice) Then
                                'failed to open the new table
                                res.bResetFunctionBarPage = False
                                ' A failed open returns an error with empty text and keeps the
                                ' current function bar page instead of resetting it.
                                res.szText = String.Empty
                                res.iRetCode = eNumRetCode.ResultError
                            End If
                        Else
                            res = OpenTrackFromFunction(objSelectedTrack, objTrans, objCurrentClerk, objJournal, _
                                                        bUnattended, objKeyEventArgs, objRearForm, objRearDisplay, _
                                                        objSalesBroadcast, objCCTVDevice, objThisEcr)
                        End If
                    End If
                End If
            Else
                res.iRetCode = eNumRetCode.ResultError
                res.szText = cUsrTxt.Txt("No Tracks Available")
            End If

            ' The tracking connection is closed on both the found and the not-found paths, but
            ' only when a transaction existed.
            objTracking.Disconnect()
            objTracking = Nothing

        Else
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.NoTransaction
        End If

        Return res

    End Function

    Private Function ViewTracks_Function(ByRef objJournal As CustomJournal, _
                                                ByRef objTrans As cTransaction, _
                                                ByVal objRec As cFunctionsRec, _
                                                ByRef objCurrentClerk As cClerkRec, _
                                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                ByRef objRearForm As frmRearScreen, _
                                                ByVal bUnattended As Boolean, _
                                                ByRef objRearDisplay As cRearDisplay, _
                                                ByRef objSalesBroadcast As cSalesBroadcast, _
                                                ByRef objCCTVDevice As cCCTVDevice, _
                                                ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' Shows a list of tracks of the type set on the function record, and can open the selected
        ' one. No transaction check is made here, so objTrans may be Nothing when it is handed to
        ' the list form.
        Dim res As New KEYRETURN_STRUCT

        res.szJournalText = String.Empty
        res.szText = String.Empty

        ' Two flags decide whether the list allows a track to be opened and whether track details
        ' are shown.
        Dim bFlags As New cViewTracks(objRec)

        Dim bCanOpenTracks As Boolean = bFlags.GetFlag(cViewTracks.Flags.CanOpenTrack)
        Dim bShowDetails As Boolean = bFlags.GetFlag(cViewTracks.Flags.ShowTrackDetails)

        ' Opening is allowed only in sales mode. In any other mode the list is view-only, whatever
        ' the flag says.
        If CurrentMode <> eMode.eSalesMode Then
            'can only open a track whilst in sales mode
            bCanOpenTracks = False
        End If

        Dim frmSel As New frmIRCTrackSelect(bFlags.m_eTrackType, objTrans, bCanOpenTracks, bShowDetails, objCurrentClerk, frmIRCTrackSelect.eViewType.eStandard, Nothing, objTrans)
        frmSel.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        frmSel.ShowDialog(m_ObjBaseForm)

        ' The selection and the dialog result are read before the form is disposed, since both
        ' come from the form.
        Dim objSelectedTrack As EposDatabase.cTrackMasterRec = frmSel.SelectedTrack
        Dim eResult As System.Windows.Forms.DialogResult = frmSel.DialogResult

        frmSel.Dispose()

        ' All four conditions must hold to open a track: opening allowed, OK pressed, a track
        ' selected and a positive offset. Otherwise res is returned with only its empty texts.
        If bCanOpenTracks AndAlso eResult = DialogResult.OK AndAlso objSelectedTrack IsNot Nothing Then
            If objSelectedTrack.m_Offset > 0 Then
                res = OpenTrackFromFunction(objSelectedTrack, objTrans, objCurrentClerk, objJournal, _
                                            bUnattended, objKeyEventArgs, objRearForm, objRearDisplay, _
                                            objSalesBroadcast, objCCTVDevice, objThisEcr)
            End If
        End If

        Return res

    End Function

    Private Function OpenTrackFromFunction(ByVal objSelected As cTrackMasterRec, _
                                           ByRef objTrans As cTransaction, _
                                           ByRef objCurrentClerk As cClerkRec, _
                                           ByRef objJournal As CustomJournal, _
                                           ByVal bUnattended As Boolean, _
                                           ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                           ByRef objRearForm As frmRearScreen, _
                                           ByRef objRearDisplay As cRearDisplay, _
                                           ByRef objSalesBroadcast As cSalesBroadcast, _
                                           ByRef objCCTVDevice As cCCTVDevice, _
                                           ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' Stores the current transaction as a track, clears it, then loads the selected track into
        ' objTrans. Because objTrans is ByRef, the caller continues with the newly opened track.
        Dim ret As KEYRETURN_STRUCT

        Dim objTracking As New cTracking

        ret = New KEYRETURN_STRUCT

        ' When kitchen-online is enabled, a kitchen preview runs first. A non-OK result from it
        ' stops the switch, and that result is returned unchanged.
        If (cGlobalFlags.GetOption(eFlagOptions.UseKitchenOnline) = True) Then
            ret = ShowKPPreview(objTrans, objCurrentClerk)
        End If

        ' When the kitchen option is off, ret is a freshly created struct, and the store step runs
        ' only if its iRetCode already equals ResultOK.
        If ret.iRetCode = eNumRetCode.ResultOK Then
            ' The current transaction is saved as a track before leaving it. The label
            ' "ViewTracks_Function" is passed to StoreTrack even when this method is reached from
            ' the passcode key.
            Dim bStoreTrack As cTracking.cStoreTrackResult = StoreTrack(objTracking, objJournal, objTrans, -1, _
                                                                        True, True, True, False, False, False, _
                                                                        True, False, False, m_objResInterface, m_ObjBaseForm, _
                                                                        False, objCurrentClerk, objRearForm, _
                                                                        False, False, m_objBillLodege, PosLink.mainModule.gblOptions.cThisECR, m_objPosError, "ViewTracks_Function", _
                                                                        bUnattended, m_objTabNotifications, PosLink.mainModule.gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, _
                                                                        GetCurrentSession)

            ' Only a successful store lets the engine drop the current transaction. On failure the
            ' operator stays on the current sale and sees the store error.
            If bStoreTrack.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then

                ' After storing the track we must move to the newly opened track for further processing of key events
                SetTransToNULL(PosLink.mainModule.gblOptions.szAppPath, objTrans, "OpenTrackFromFunction")

                ' Tables and tabs are opened through OpenTable, whose return value is not checked
                ' here. Every other track type is loaded directly with GetTrack, using the
                ' selected record's bill number and its suspend, training and engineer flags.
                Select Case objSelected.m_Type
                    Case cTransaction.eTrackType.Table
                        OpenTable(objJournal, objTrans, objSelected.m_Type, True, objSelected.m_Offset, False, False, True, objCurrentClerk, _
                                objKeyEventArgs, objRearForm, bUnattended, True, String.Empty, String.Empty, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    Case cTransaction.eTrackType.Tab
                        OpenTable(objJournal, objTrans, objSelected.m_Type, True, objSelected.m_Offset, False, False, True, objCurrentClerk, _
                        objKeyEventArgs, objRearForm, bUnattended, True, String.Empty, String.Empty, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    Case Else
                        Dim bGetTrack As cTracking.cGetTrackResult = objTracking.GetTrack(objJournal, _
                                True, objSelected.m_Type, _
                                objSelected.m_Offset, _
                                False, objSelected.m_bSaleSuspend, _
                                objSelected.m_bTraining, _
                                m_objStatusBarTop, m_objStatusBarBottom, CInt(objSelected.m_lBillNo), _
                                m_ObjBaseForm, String.Empty, String.Empty, False, False, objSelected.m_bEngineer, _
                                Nothing, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, _
                                PosLink.mainModule.gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "openTrackFromFunction", GetCurrentSession, _
                                PosLink.mainModule.gblOptions.szAppPath)
                        ' The loaded transaction replaces objTrans. A Nothing result marks the key
                        ' as failed and keeps the function bar page.
                        objTrans = bGetTrack.m_objTrans

                        If objTrans Is Nothing Then
                            ret.bResetFunctionBarPage = False
                            ret.iRetCode = eNumRetCode.ResultError
                            ret.szText = cUsrTxt.Txt("Failed To Get Transaction")
                        End If
                End Select

                ' If no transaction is current after opening, the clerk is logged off as a
                ' security logoff. Otherwise the rear display shows the clerk's sign-on message
                ' for the new transaction.
                If objTrans Is Nothing Then
                    LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.SecurityLogoff, False, False, True, False, False, _
                                objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "OpenTrackFromFunction", objThisEcr, False)
                Else
                    RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                End If
            Else
                ' A failed store returns StoreTrack's own error text, and the current transaction
                ' stays in place.
                ret.bResetFunctionBarPage = False
                ret.iRetCode = eNumRetCode.ResultError
                ret.szText = bStoreTrack.m_szError
            End If
        End If

        ' The tracking connection is closed on every path, including when the kitchen preview
        ' stopped the switch.
        objTracking.Disconnect()

        Return ret

    End Function

    Private ReadOnly Property InterNetOK As Boolean
        Get
            ' With no internet status object available, the connection is reported as OK. A false
            ' value therefore comes only from a status object that exists and reports a comms
            ' failure.
            If mainModule.gblOptions.objInternetCommsStatus IsNot Nothing Then
                Return mainModule.gblOptions.objInternetCommsStatus.CommsOK
            Else
                Return True
            End If
        End Get
    End Property


End Class
