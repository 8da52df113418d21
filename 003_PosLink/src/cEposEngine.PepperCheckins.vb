' Resolves which checked-in customer a tender belongs to for the Loke, Pepper and Neon media
' types, and reports the outcome in a cListCheckedinGuestsResult: the chosen tab or customer, an
' error flag with optional text, and a cancel flag. ListCheckedinGuests is the dispatcher. It
' branches on the media type and either shows a list dialog itself or hands off to
' PepperManualCheckinProc, which finds a user ID, checks that user in through
' cPepperRequests.ManualCheckin, and then calls ListPepperCheckinProc to choose among that user's
' check-ins. Each Pepper path that ends with a chosen tab passes its UserId to
' GetPepperUserDetail. One result object is passed between these calls, and every later stage
' first checks m_bError before doing any work.
Imports Newtonsoft.Json
Imports System.Drawing
Imports EposWebComms
Imports EposDatabase.cPharmacyXmlFile

Imports EposDatabase.cUtilities

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Lets the clerk pick one Pepper user and returns that user's USERID in m_szCode and FullName
    ''' in m_szUserName. If bPromptForName is set, it first asks for a name and opens the search
    ''' list in ePepper mode with that name as the only search field. Otherwise it opens the list in
    ''' ePepperCheckedInUsers mode with no search fields. Nobody is checked in here; the method only
    ''' identifies a user. Failures set m_bError, and cancels also set m_bCancelPressed.
    ''' </summary>
    Private Function ListPepperUsers(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean _
                                     , ByVal collTracksList As Collection _
                                     , ByVal bPromptForName As Boolean _
                                     , ByVal bIsRefund As Boolean) As cListCheckedinGuestsResult

        Dim objInterfaces As New EposDatabase.cInterfaces
        Dim objPepperInterface As EposDatabase.cInterfaces.cPepperInterface

        Dim objResult As New cListCheckedinGuestsResult

        ' The interface settings are loaded from the application path on each call. LocationID is
        ' copied into the result before any dialog opens, so it is filled in even when the clerk
        ' cancels.
        objPepperInterface = objInterfaces.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath)
        objResult.m_szLocationID = objPepperInterface.LocationID

        ' The result is new, so m_szCode keeps its default value unless a user is actually chosen
        ' below.
        objResult.m_bCancelPressed = False
        objResult.m_bError = False
        objResult.m_szUserName = String.Empty

        Dim bNameOnMagCard As Boolean = False
        ' Refunds and check-ins read separate interface flags. The chosen value is only handed on
        ' to the search list form.
        If bIsRefund = True Then
            bNameOnMagCard = objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.eNameOnMagCardForRefunds)
        Else
            bNameOnMagCard = objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.eNameOnMagCardForCheckins)
        End If

        If bPromptForName = True Then
            ' The boolean arguments differ from those in the name prompt in
            ' PepperManualCheckinProc: the fifth argument is False here and True there.
            Dim frmNewAlpha As New frmAlphaEntry("Enter Pepper User Name", EposDatabase.cMagCardConfig.eNumCardTypes.eNoExtraData, 0, False, False, True, False)

            ' The prompt closes itself after the global dialog timeout. Any result other than OK,
            ' whatever closed the dialog, is treated as a cancel.
            frmNewAlpha.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

            frmNewAlpha.ShowDialog(m_ObjBaseForm)

            If frmNewAlpha.DialogResult = Windows.Forms.DialogResult.OK Then
                objResult.m_szUserName = frmNewAlpha.ReturnString
            Else
                objResult.m_bError = True
                objResult.m_bCancelPressed = True
            End If

            frmNewAlpha.Dispose()
            frmNewAlpha = Nothing

            ' If OK was pressed with an empty name, control drops to the branch that sets both the
            ' error and cancel flags. An empty entry is therefore handled the same way as pressing
            ' Cancel.
            If objResult.m_bError = False Then
                If objResult.m_szUserName.Length > 0 Then
                    ' Builds a single string-typed search field holding the typed name. For
                    ' example, "Smith" gives one field with m_bString True and m_szVal "Smith".
                    Dim arrSearchFields(0) As SoapApis.Loyalty.EmployeeSearchField
                    arrSearchFields(0) = New SoapApis.Loyalty.EmployeeSearchField
                    arrSearchFields(0).m_bString = True
                    arrSearchFields(0).m_szVal = objResult.m_szUserName

                    ' The allow-multiple-check-ins flag is read from the interface here.
                    ' PepperManualCheckinProc passes False in the same position instead.
                    Dim objFrmList As New frmEmployeeSearchList(arrSearchFields, objCurrentClerk.ClerkID, frmEmployeeSearchList.eSystem.ePepper, collTracksList, objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.eAllowMultipleCheckins), bNameOnMagCard)

                    ' The list is sized relative to the base form's client area. A client area of
                    ' 1024 x 768 gives a list of 974 x 618.
                    objFrmList.Width = m_ObjBaseForm.ClientSize.Width - 50
                    objFrmList.Height = m_ObjBaseForm.ClientSize.Height - 150
                    objFrmList.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objFrmList.ShowDialog(m_ObjBaseForm)

                    If objFrmList.DialogResult = Windows.Forms.DialogResult.OK Then

                        ' The selection is checked at three levels: the list item, its ItemData,
                        ' and the converted user record. A failure at any level sets m_bError
                        ' without m_bCancelPressed and leaves m_szError empty.
                        Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = objFrmList.SelectedListItem

                        If objSelectedItem IsNot Nothing Then

                            If objSelectedItem.ItemData IsNot Nothing Then
                                ' The ItemData object is implicitly converted to cPepperUserRec.
                                ' ItemData must therefore hold that type, because the conversion
                                ' throws an InvalidCastException for any other type.
                                Dim objPepperUser As cPepperRequests.cPepperUserRec = objSelectedItem.ItemData
                                If objPepperUser IsNot Nothing Then
                                    objResult.m_szCode = objPepperUser.USERID
                                    objResult.m_szUserName = objPepperUser.FullName
                                Else
                                    objResult.m_bError = True
                                End If
                            Else
                                objResult.m_bError = True
                            End If

                        Else
                            objResult.m_bError = True
                        End If

                    Else
                        objResult.m_bError = True
                        objResult.m_bCancelPressed = True
                    End If

                    objFrmList.Dispose()
                    objFrmList = Nothing

                Else
                    objResult.m_bError = True
                    objResult.m_bCancelPressed = True
                End If
            Else
                ' Reached only when the name prompt was cancelled. The cancel flag was already set
                ' there, and the error text is cleared so the caller shows no message.
                objResult.m_bError = True
                objResult.m_szError = String.Empty
            End If
        Else

            ' In this mode the list receives Nothing for the search fields. It is opened in
            ' ePepperCheckedInUsers mode instead of searching by a typed name.
            Dim frmList As New frmEmployeeSearchList(Nothing, objCurrentClerk.ClerkID, frmEmployeeSearchList.eSystem.ePepperCheckedInUsers, collTracksList, objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.eAllowMultipleCheckins), bNameOnMagCard)

            frmList.Width = m_ObjBaseForm.ClientSize.Width - 50
            frmList.Height = m_ObjBaseForm.ClientSize.Height - 150
            frmList.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmList.ShowDialog(m_ObjBaseForm)

            If frmList.DialogResult = Windows.Forms.DialogResult.OK Then

                Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = frmList.SelectedListItem

                If objSelectedItem IsNot Nothing Then

                    If objSelectedItem.ItemData IsNot Nothing Then
                        Dim objPepperUser As cPepperRequests.cPepperUserRec = objSelectedItem.ItemData
                        If objPepperUser IsNot Nothing Then
                            objResult.m_szCode = objPepperUser.USERID
                            objResult.m_szUserName = objPepperUser.FullName
                        Else
                            objResult.m_bError = True
                        End If
                    Else
                        objResult.m_bError = True
                    End If

                Else
                    objResult.m_bError = True
                End If

            Else
                ' Closing the list with anything other than OK counts as a cancel, exactly as in
                ' the prompted branch.
                objResult.m_bError = True
                objResult.m_bCancelPressed = True
            End If

            frmList.Dispose()
            frmList = Nothing

        End If
        ' Callers should test m_bError first. m_bCancelPressed then tells a deliberate cancel
        ' apart from a failed selection.
        Return objResult

    End Function

    ''' <summary>
    ''' Fills objResult in place in three stages. First it finds a Pepper user ID, then it checks
    ''' that user in with ManualCheckin, then it calls ListPepperCheckinProc to choose a check-in
    ''' and load the customer's details. When attended, the ID comes from the clerk's pick in
    ''' frmEmployeeSearchList. When unattended, szCardNo must match exactly one user through
    ''' QueryUsers. Each stage runs only while m_bError is still False, so the first failure stops
    ''' everything that follows.
    ''' </summary>
    Private Sub PepperManualCheckinProc(ByRef objResult As cListCheckedinGuestsResult _
                                        , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                        , ByVal dValue As Decimal _
                                        , ByVal bUnattended As Boolean _
                                        , ByVal collTracksList As Collection _
                                        , ByVal bIsRefund As Boolean _
                                        , ByVal szCardNo As String)

        Dim objInterfaces As New EposDatabase.cInterfaces
        Dim objPepperInterface As EposDatabase.cInterfaces.cPepperInterface

        objPepperInterface = objInterfaces.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath)

        Dim bNameOnMagCard As Boolean = False
        If bIsRefund = True Then
            bNameOnMagCard = objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.eNameOnMagCardForRefunds)
        Else
            bNameOnMagCard = objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.eNameOnMagCardForCheckins)
        End If

        ' Every result field this method reports is reset first, because the caller's object can
        ' come straight from an earlier pass of the checked-in loop in ListCheckedinGuests. That
        ' loop calls this method again after a cancel.
        objResult.m_szCode = String.Empty
        objResult.m_szUserName = String.Empty
        objResult.m_szLocationID = objPepperInterface.LocationID

        objResult.m_bCancelPressed = False
        objResult.m_bError = False

        ' When attended, a non-empty card number is used directly as the search text; otherwise
        ' the clerk is prompted. When unattended, nobody can type, so a missing card number is
        ' treated as a cancel.
        If bUnattended = False Then

            If szCardNo.Length > 0 Then
                objResult.m_szUserName = szCardNo
            Else

                ' OK with an empty entry is allowed through here. The empty name is caught by the
                ' length test further down and ends as a cancel.
                Dim frmNewAlpha As New frmAlphaEntry("Enter Pepper User Name", EposDatabase.cMagCardConfig.eNumCardTypes.eNoExtraData, 0, False, True, True, False)

                frmNewAlpha.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                frmNewAlpha.ShowDialog(m_ObjBaseForm)

                If frmNewAlpha.DialogResult = Windows.Forms.DialogResult.OK Then
                    objResult.m_szUserName = frmNewAlpha.ReturnString
                Else
                    objResult.m_bError = True
                    objResult.m_bCancelPressed = True
                End If

                frmNewAlpha.Dispose()
                frmNewAlpha = Nothing

            End If
        Else
            If szCardNo.Length > 0 Then
                objResult.m_szUserName = szCardNo
            Else
                objResult.m_bError = True
                objResult.m_bCancelPressed = True
            End If
        End If

        If objResult.m_bError = False Then
            ' A search only runs for a non-empty name. An empty name ends in the error-and-cancel
            ' branch at the bottom of the method.
            If objResult.m_szUserName.Length > 0 Then

                Dim arrSearchFields(0) As SoapApis.Loyalty.EmployeeSearchField
                arrSearchFields(0) = New SoapApis.Loyalty.EmployeeSearchField
                arrSearchFields(0).m_bString = True
                arrSearchFields(0).m_szVal = objResult.m_szUserName

                ' Attended use resolves the ID through the clerk's choice in the search list. Only
                ' USERID is copied from the chosen record, so m_szUserName keeps the typed text or
                ' card number rather than the user's FullName.
                If bUnattended = False Then


                    Dim objFrmList As New frmEmployeeSearchList(arrSearchFields, objCurrentClerk.ClerkID, frmEmployeeSearchList.eSystem.ePepper, collTracksList, False, bNameOnMagCard)

                    objFrmList.Width = m_ObjBaseForm.ClientSize.Width - 50
                    objFrmList.Height = m_ObjBaseForm.ClientSize.Height - 150
                    objFrmList.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objFrmList.ShowDialog(m_ObjBaseForm)

                    If objFrmList.DialogResult = Windows.Forms.DialogResult.OK Then

                        Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = objFrmList.SelectedListItem

                        If objSelectedItem IsNot Nothing Then

                            If objSelectedItem.ItemData IsNot Nothing Then
                                Dim objPepperUser As cPepperRequests.cPepperUserRec = objSelectedItem.ItemData
                                If objPepperUser IsNot Nothing Then
                                    objResult.m_szCode = objPepperUser.USERID
                                Else
                                    objResult.m_bError = True
                                End If
                            Else
                                objResult.m_bError = True
                            End If

                        Else
                            objResult.m_bError = True
                        End If

                    Else
                        objResult.m_bError = True
                        objResult.m_bCancelPressed = True
                    End If

                    objFrmList.Dispose()
                    objFrmList = Nothing


                ElseIf szCardNo.Length > 0 Then

                    ' When unattended, the earlier check guarantees a non-empty card number
                    ' whenever m_bError is still False. So whenever this branch is reached, the
                    ' card number always holds text. The server is queried directly instead of
                    ' showing a list.
                    Dim objPepperService As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode _
                                                                , gblOptions.szAppPath, objPepperInterface.URL, objPepperInterface.ApplicationID, objPepperInterface.APIToken _
                                                                , objPepperInterface.LocationID, objPepperInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode _
                                                                , gblOptions.szVersionString)


                    ' The card number is the query text, and the call is logged under the
                    ' ePepperCheckinCriteria log type.
                    Dim objResultQuery As cPepperRequests.cQueryUsersResult = objPepperService.QueryUsers(szCardNo, EposDatabase.cLog.eLogType.ePepperCheckinCriteria, True)
                    If objResultQuery.m_bError = True Then
                        objResult.m_bError = True
                        objResult.m_szError = objResultQuery.m_szError
                    Else
                        If objResultQuery.m_arrUsers IsNot Nothing Then
                            ' Exactly one match is required. For example, three matching users
                            ' give the error "3 Users Match Query", an empty array gives "0 Users
                            ' Match Query", and a Nothing array gives "User Not Found".
                            If objResultQuery.m_arrUsers.Length = 1 Then
                                objResult.m_szCode = objResultQuery.m_arrUsers(0).USERID
                            Else
                                objResult.m_bError = True
                                objResult.m_szError = objResultQuery.m_arrUsers.Length & " Users Match Query"
                            End If
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = "User Not Found"
                        End If
                    End If

                    ' This query service is disposed here. The check-in step below creates its own
                    ' separate instance.
                    objPepperService.Dispose()
                    objPepperService = Nothing

                End If

                If objResult.m_bError = False Then

                    ' A second service is built with the same ECR, interface and global settings.
                    ' It is passed to ListPepperCheckinProc and disposed only after that call
                    ' returns, so the check-in listing runs while the service is still alive.
                    Dim objPepperService As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode _
                                                                , gblOptions.szAppPath, objPepperInterface.URL, objPepperInterface.ApplicationID, objPepperInterface.APIToken _
                                                                , objPepperInterface.LocationID, objPepperInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode _
                                                                , gblOptions.szVersionString)

                    ' The check-in is created first, and the user's check-ins are only requested
                    ' after ManualCheckin reports success. If it fails, its error text is passed
                    ' through to the result.
                    Dim objResultAddTab As cPepperRequests.cManualCheckInResult = objPepperService.ManualCheckin(objResult.m_szCode, EposDatabase.cLog.eLogType.ePepperCheckinCriteria)

                    If objResultAddTab.m_bError = False Then
                        ' dValue is declared as Decimal here but ListPepperCheckinProc takes a
                        ' Double, so the value is widened implicitly in this call.
                        ListPepperCheckinProc(objPepperService, objResult.m_szCode, objResult, bUnattended, dValue)

                    Else
                        objResult.m_bError = True
                        objResult.m_szError = objResultAddTab.m_szError
                    End If


                    objPepperService.Dispose()
                    objPepperService = Nothing

                End If

            Else
                ' Reached when the name or card number was empty. This is reported as a cancel
                ' rather than as an error with a message.
                objResult.m_bError = True
                objResult.m_bCancelPressed = True
            End If

        Else
            ' Reached after the name prompt was cancelled, or when unattended with no card number.
            ' In both cases the cancel flag is already set and the message is cleared.
            objResult.m_bError = True
            objResult.m_szError = String.Empty
        End If

    End Sub


    ''' <summary>
    ''' Fetches the check-ins for szUserID and stores the chosen one in objResult.m_objPepperTab,
    ''' then loads that customer's details through GetPepperUserDetail. A single check-in is taken
    ''' directly. With several, unattended use takes the first and attended use shows a photo list
    ''' for the clerk to pick from. The caller owns objPepperService and disposes it; this method
    ''' only uses it.
    ''' </summary>
    Private Sub ListPepperCheckinProc(ByRef objPepperService As cPepperRequests, ByVal szUserID As String _
                                      , ByRef objResult As cListCheckedinGuestsResult _
                                      , ByVal bUnattended As Boolean _
                                      , ByVal dValue As Double)

        Dim objResultGetTabs As cPepperRequests.cGetPepperTabsResult = Nothing

        ' The check-ins are requested through the caller's service. For ePepperCheckedIn,
        ' ListCheckedinGuests instead works from a stored copy of the check-ins; this method
        ' always requests a fresh list.
        objResultGetTabs = objPepperService.GetPepperCustomerCheckins(gblOptions.szAppPath, szUserID, EposDatabase.cLog.eLogType.ePepperCheckinCriteria)

        If objResultGetTabs.m_bError = False Then
            If objResultGetTabs.m_arrCheckins IsNot Nothing Then
                If objResultGetTabs.m_arrCheckins.Length > 0 Then

                    If objResultGetTabs.m_arrCheckins.Length = 1 Then
                        objResult.m_objPepperTab = objResultGetTabs.m_arrCheckins(0)
                    Else

                        ' Unattended use cannot show a dialog, so the first check-in, in the order
                        ' the service returned them, is taken.
                        If bUnattended = True Then
                            objResult.m_objPepperTab = objResultGetTabs.m_arrCheckins(0)
                        Else

                            Dim frm As New frmListSelection
                            Dim szfrmSize As Size

                            szfrmSize = EposDatabase.cUtilities.ScaleDimensions(frm.Size, WorkingArea, 250)
                            frm.Size = szfrmSize
                            frm.Title = EposDatabase.cUsrTxt.Txt("Select Pepper Customer")

                            frm.AddCol(1, "XXXXXXXXXXXXXX", String.Empty)
                            frm.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", EposDatabase.cUsrTxt.Txt("Name"))

                            frm.ItemPadding(60)

                            frm.DontSelectFirstItem = True

                            ' Entries that are Nothing or have an empty UserId are left out. The
                            ' list can therefore show fewer rows than the array holds.
                            For Each objCheckin As cPepperRequests.cPepperCheckinRec In objResultGetTabs.m_arrCheckins

                                If objCheckin IsNot Nothing Then
                                    If objCheckin.UserId.Length > 0 Then

                                        ' The downloaded photo bytes are stored back on the
                                        ' check-in record itself. Any later listing of the same
                                        ' record skips the request. A failed download leaves the
                                        ' bytes as Nothing and the row shows no image.
                                        If objCheckin.m_arrPhotoBytes Is Nothing Then
                                            If objCheckin.m_szPhotoURL IsNot Nothing Then
                                                If objCheckin.m_szPhotoURL.Length > 0 Then
                                                    ' A new cWebRequest is created for each photo, and a
                                                    ' plain GET is sent to the record's photo URL.
                                                    Dim objWebResult As cWebRequest.cWebRequestResult = New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString).DoGETRequest(objCheckin.m_szPhotoURL, Nothing, String.Empty, String.Empty)
                                                    If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                                        objCheckin.m_arrPhotoBytes = objWebResult.m_arrBytes
                                                    End If
                                                End If
                                            End If
                                        End If

                                        Dim objImage As Image = Nothing

                                        If objCheckin.m_arrPhotoBytes IsNot Nothing Then
                                            objImage = EposDatabase.cUtilities.ImageFromBytes(objCheckin.m_arrPhotoBytes)
                                        Else
                                            objImage = Nothing
                                        End If


                                        Dim objListItem As New CustomControl.RoundedListview.RoundedListViewItem
                                        ' Each row carries the whole check-in record as its
                                        ' ItemData. Its cells use the column numbers defined by
                                        ' AddCol: column 1 for the photo and column 2 for the
                                        ' name.
                                        objListItem.ItemData = objCheckin
                                        objListItem.SetItem(1, 1, objImage)
                                        objListItem.SetItem(2, 1, objCheckin.FullName)
                                        frm.AddItem(objListItem)

                                    End If
                                End If
                            Next

                            frm.ShowDialog(m_ObjBaseForm)

                            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                                objResult.m_objPepperTab = frm.SelectedItem()
                            Else
                                ' Leaving the list without OK sets m_bError with no text.
                                ' m_bCancelPressed stays False here, unlike the other dialogs in
                                ' this file.
                                objResult.m_bError = True
                                objResult.m_szError = String.Empty
                            End If

                            frm.Dispose()
                            frm = Nothing

                        End If
                    End If

                    ' Customer details are loaded only when a check-in was actually chosen. A
                    ' Nothing selection after OK is reported as an error with an empty message.
                    If objResult.m_bError = False Then
                        If objResult.m_objPepperTab IsNot Nothing Then
                            GetPepperUserDetail(objResult.m_objPepperTab.UserId, objResult, dValue, bUnattended, EposDatabase.cLog.eLogType.ePepperCheckinCriteria)
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = String.Empty
                        End If
                    End If
                Else
                    ' An empty array and a Nothing array both produce the same localised "No
                    ' Customers Checked In" message.
                    objResult.m_bError = True
                    objResult.m_szError = EposDatabase.cUsrTxt.Txt("No Customers Checked In")
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = EposDatabase.cUsrTxt.Txt("No Customers Checked In")
            End If
        Else
            ' The service's own error text is passed through unchanged.
            objResult.m_bError = True
            objResult.m_szError = objResultGetTabs.m_szError
        End If

    End Sub


    ''' <summary>
    ''' Entry point that picks a checked-in customer for a tender of media type eType and returns a
    ''' new result object. Each Case handles one media type; any other type returns the "Not
    ''' Supported" error. Pepper types end in GetPepperUserDetail, either directly or through
    ''' PepperManualCheckinProc. PepperManualCheckinProc receives dValue converted to Decimal.
    ''' </summary>
    Private Function ListCheckedinGuests(ByVal dValue As Double _
                                         , ByVal eType As EposDatabase.cMediaRec.eNumMediaTypes _
                                         , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                         , ByVal bUnattended As Boolean _
                                         , ByRef objRearDisplay As EposDatabase.cRearDisplay _
                                         , ByRef objCCTVDevice As EposDatabase.cCCTVDevice _
                                         , ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast _
                                         , ByVal szCardNo As String _
                                         , ByVal bIsRefund As Boolean) As cListCheckedinGuestsResult

        Dim objResult As New cListCheckedinGuestsResult

        objResult.m_bError = False
        objResult.m_szError = String.Empty

        Select Case eType

            ' Each branch of the inner Select sets bContinue to False, so this loop always shows
            ' the Loke list exactly once. objPageOfResults stays Nothing, so the form is given no
            ' preloaded page.
            Case EposDatabase.cMediaRec.eNumMediaTypes.eLokeCheckedIn

                Dim objInterfaces As New EposDatabase.cInterfaces
                Dim objLokeInterface As EposDatabase.cInterfaces.cLokeInterface = objInterfaces.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eLoke, gblOptions.szAppPath)
                Dim objPageOfResults As cLokeRequests.cGetCustomersResult = Nothing

                Dim bContinue As Boolean = True

                While bContinue = True

                    objResult.m_bError = False
                    objResult.m_szError = String.Empty

                    Dim frmCheckins As New frmListLokeCheckins(objPageOfResults, objLokeInterface)
                    Dim szfrmSize As Size = EposDatabase.cUtilities.ScaleDimensions(frmCheckins.Size, WorkingArea, 350)
                    frmCheckins.Size = szfrmSize
                    frmCheckins.ShowDialog(m_ObjBaseForm)

                    ' The dialog result and the selection are read before Dispose, so nothing is
                    ' read from a disposed form.
                    Dim eRes As Windows.Forms.DialogResult = frmCheckins.DialogResult
                    Dim objSelectedCheckedInGuest As cLokeRequests.cCustomerRec = frmCheckins.SelectedItem()

                    frmCheckins.Dispose()

                    Select Case eRes
                        Case Windows.Forms.DialogResult.OK
                            bContinue = False
                            objResult.m_objLokeCustomer = objSelectedCheckedInGuest

                        ' Yes is handled the same way as any other non-OK result: an error with no
                        ' message and no cancel flag.
                        Case Windows.Forms.DialogResult.Yes
                            bContinue = False
                            objResult.m_bError = True
                            objResult.m_szError = String.Empty

                        Case Else
                            bContinue = False
                            objResult.m_bError = True
                            objResult.m_szError = String.Empty
                    End Select

                End While


            ' For this media type, the manual check-in path runs immediately with no tracks list.
            Case EposDatabase.cMediaRec.eNumMediaTypes.ePepperCheckinNumRequired
                PepperManualCheckinProc(objResult, objCurrentClerk, New Decimal(dValue), bUnattended, Nothing, bIsRefund, szCardNo)

            ' This branch gets a scan from the device or a supplied card number. OK checks in the
            ' scanned value and lists its check-ins. Yes hands over to PepperManualCheckinProc.
            ' Any other result is an error.
            Case EposDatabase.cMediaRec.eNumMediaTypes.ePepperCheckinCriteria

                Dim objInterfaces As New EposDatabase.cInterfaces
                Dim objPepperInterface As EposDatabase.cInterfaces.cPepperInterface = objInterfaces.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath)

                objResult.m_szLocationID = objPepperInterface.LocationID

                Dim szCriteria As String = String.Empty
                Dim eRes As Windows.Forms.DialogResult

                ' A supplied card number skips the scan dialog and is treated as an OK scan
                ' carrying that number.
                If szCardNo.Length = 0 Then

                    Dim frm As New frmScanEntry("Pepper", EposDatabase.cMagCardConfig.eNumCardTypes.ePepper, False, 0, "Manual Checkin", "Scan Pepper User ID On Device", frmScanEntry.eManualEntryType.eCloseForm)
                    frm.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                    frm.ShowDialog(m_ObjBaseForm)
                    eRes = frm.DialogResult
                    szCriteria = frm.ReturnString
                    frm.Dispose()
                Else
                    eRes = Windows.Forms.DialogResult.OK
                    szCriteria = szCardNo
                End If

                Select Case eRes
                    Case Windows.Forms.DialogResult.OK

                        If szCriteria.Length > 0 Then

                            Dim objPepperService As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode _
                                                                , gblOptions.szAppPath, objPepperInterface.URL, objPepperInterface.ApplicationID, objPepperInterface.APIToken _
                                                                , objPepperInterface.LocationID, objPepperInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode _
                                                                , gblOptions.szVersionString)

                            ' The scanned text is used both as the ID for ManualCheckin and as the
                            ' user ID for GetPepperCustomerCheckins. The check-in is logged with
                            ' type None and the listing with ePepperCheckinCriteria.
                            Dim objResultAddTab As cPepperRequests.cManualCheckInResult = objPepperService.ManualCheckin(szCriteria, EposDatabase.cLog.eLogType.None)

                            If objResultAddTab.m_bError = False Then

                                Dim objResultGetTabs As cPepperRequests.cGetPepperTabsResult = objPepperService.GetPepperCustomerCheckins(gblOptions.szAppPath, szCriteria, EposDatabase.cLog.eLogType.ePepperCheckinCriteria)

                                If objResultGetTabs.m_bError = False Then
                                    If objResultGetTabs.m_arrCheckins IsNot Nothing Then
                                        ' Unlike ListPepperCheckinProc, this branch has no
                                        ' unattended shortcut and no empty-array message. Any
                                        ' count other than 1, including 0, opens the selection
                                        ' list.
                                        If objResultGetTabs.m_arrCheckins.Length = 1 Then
                                            objResult.m_objPepperTab = objResultGetTabs.m_arrCheckins(0)
                                        Else
                                            Dim frm As New frmListSelection
                                            Dim szfrmSize As Size

                                            szfrmSize = EposDatabase.cUtilities.ScaleDimensions(frm.Size, WorkingArea, 250)
                                            frm.Size = szfrmSize
                                            frm.Title = EposDatabase.cUsrTxt.Txt("Select Pepper Customer")

                                            frm.AddCol(1, "XXXXXXXXXXXXXX", String.Empty)
                                            frm.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", EposDatabase.cUsrTxt.Txt("Name"))

                                            frm.ItemPadding(60)

                                            frm.DontSelectFirstItem = True

                                            For Each objCheckin As cPepperRequests.cPepperCheckinRec In objResultGetTabs.m_arrCheckins

                                                If objCheckin IsNot Nothing Then
                                                    If objCheckin.UserId.Length > 0 Then
                                                        If objCheckin.m_arrPhotoBytes Is Nothing Then
                                                            If objCheckin.m_szPhotoURL IsNot Nothing Then
                                                                If objCheckin.m_szPhotoURL.Length > 0 Then
                                                                    Dim objWebResult As cWebRequest.cWebRequestResult = New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString).DoGETRequest(objCheckin.m_szPhotoURL, Nothing, String.Empty, String.Empty)
                                                                    If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                                                        objCheckin.m_arrPhotoBytes = objWebResult.m_arrBytes
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        Dim objImage As Image = Nothing

                                                        If objCheckin.m_arrPhotoBytes IsNot Nothing Then
                                                            objImage = EposDatabase.cUtilities.ImageFromBytes(objCheckin.m_arrPhotoBytes)
                                                        Else
                                                            objImage = Nothing
                                                        End If


                                                        Dim objListItem As New CustomControl.RoundedListview.RoundedListViewItem
                                                        objListItem.ItemData = objCheckin
                                                        objListItem.SetItem(1, 1, objImage)
                                                        objListItem.SetItem(2, 1, objCheckin.FullName)
                                                        frm.AddItem(objListItem)
                                                    End If
                                                End If

                                            Next

                                            frm.ShowDialog(m_ObjBaseForm)

                                            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                                                objResult.m_objPepperTab = frm.SelectedItem()
                                            Else
                                                objResult.m_bError = True
                                                objResult.m_szError = String.Empty
                                            End If

                                            frm.Dispose()
                                            frm = Nothing
                                        End If

                                        If objResult.m_bError = False Then
                                            If objResult.m_objPepperTab IsNot Nothing Then
                                                GetPepperUserDetail(objResult.m_objPepperTab.UserId, objResult, dValue, bUnattended, EposDatabase.cLog.eLogType.ePepperCheckinCriteria)
                                            Else
                                                objResult.m_bError = True
                                                objResult.m_szError = String.Empty
                                            End If
                                        End If
                                    Else
                                        objResult.m_bError = True
                                        objResult.m_szError = EposDatabase.cUsrTxt.Txt("No Customers Checked In")
                                    End If
                                Else
                                    objResult.m_bError = True
                                    objResult.m_szError = objResultGetTabs.m_szError
                                End If


                            Else
                                objResult.m_bError = True
                                objResult.m_szError = objResultAddTab.m_szError
                            End If

                            ' The service is disposed only after both the check-in and the listing
                            ' are finished. The photo downloads use their own cWebRequest objects.
                            objPepperService.Dispose()
                            objPepperService = Nothing

                        Else
                            ' OK with an empty scan is an error with no message.
                            objResult.m_bError = True
                            objResult.m_szError = String.Empty
                        End If

                    Case Windows.Forms.DialogResult.Yes
                        PepperManualCheckinProc(objResult, objCurrentClerk, New Decimal(dValue), bUnattended, Nothing, bIsRefund, szCardNo)

                    ' Any other dialog result sets m_bError but not m_bCancelPressed, and leaves
                    ' m_szError as initialised above.
                    Case Else
                        szCriteria = String.Empty
                        objResult.m_bError = True
                End Select

            ' This branch works from the check-ins stored in m_objPepperCheckinsResult instead of
            ' querying the server. It copies them field by field into a new result, so the list
            ' form gets its own records. m_arrPhotoBytes is assigned by reference, so each copy
            ' still shares its byte array with the stored original.
            Case EposDatabase.cMediaRec.eNumMediaTypes.ePepperCheckedIn

                Dim objInterfaces As New EposDatabase.cInterfaces
                Dim objPepperInterface As EposDatabase.cInterfaces.cPepperInterface = objInterfaces.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath)

                Dim objModCheckinsResult As cPepperRequests.cGetPepperTabsResult = Nothing

                objResult.m_szLocationID = objPepperInterface.LocationID

                If m_objPepperCheckinsResult IsNot Nothing Then
                    If m_objPepperCheckinsResult.m_arrCheckins IsNot Nothing Then
                        objModCheckinsResult = New cPepperRequests.cGetPepperTabsResult

                        Try
                            Dim nPtr As Integer = 0
                            For Each objCheckin As cPepperRequests.cPepperCheckinRec In m_objPepperCheckinsResult.m_arrCheckins
                                ' ReDim Preserve grows the array by one element for each record.
                                ' Three records give sizes of 1, 2 and 3, so the upper bound
                                ' always equals nPtr.
                                ReDim Preserve objModCheckinsResult.m_arrCheckins(nPtr)
                                objModCheckinsResult.m_arrCheckins(nPtr) = New cPepperRequests.cPepperCheckinRec
                                objModCheckinsResult.m_arrCheckins(nPtr).UserId = objCheckin.UserId
                                objModCheckinsResult.m_arrCheckins(nPtr).FullName = objCheckin.FullName
                                objModCheckinsResult.m_arrCheckins(nPtr).m_szType = objCheckin.m_szType
                                objModCheckinsResult.m_arrCheckins(nPtr).m_szTrigger = objCheckin.m_szTrigger
                                objModCheckinsResult.m_arrCheckins(nPtr).m_szTenantId = objCheckin.m_szTenantId
                                objModCheckinsResult.m_arrCheckins(nPtr).m_szState = objCheckin.m_szState
                                objModCheckinsResult.m_arrCheckins(nPtr).m_szLocationTitle = objCheckin.m_szLocationTitle
                                objModCheckinsResult.m_arrCheckins(nPtr).LocationID = objCheckin.LocationID
                                objModCheckinsResult.m_arrCheckins(nPtr).m_arrPhotoBytes = objCheckin.m_arrPhotoBytes
                                objModCheckinsResult.m_arrCheckins(nPtr).m_dtCreated = objCheckin.m_dtCreated
                                objModCheckinsResult.m_arrCheckins(nPtr).m_dtUpdated = objCheckin.m_dtUpdated
                                nPtr = nPtr + 1
                            Next
                        Catch ex As Exception
                            ' Any exception while copying, such as a Nothing entry in the stored
                            ' array, discards the partial copy. The form then receives Nothing
                            ' instead of a shortened list.
                            objModCheckinsResult = Nothing
                        End Try

                    End If
                End If

                ' The same objUserCollection variable is handed to the form and to
                ' PepperManualCheckinProc on every pass of the loop.
                Dim objUserCollection As Collection = Nothing
                Dim bContinue As Boolean = True
                While bContinue = True

                    objResult.m_bError = False
                    objResult.m_szError = String.Empty

                    Dim eRes As Windows.Forms.DialogResult

                    Dim objSelectedCheckedInGuest As cPepperRequests.cPepperCheckinRec = Nothing

                    ' Unattended use shows no list. A card number acts like choosing manual
                    ' check-in (Yes); without one, Abort falls through to the error case.
                    If bUnattended = False Then
                        Dim frmCheckins As New frmListPepperCheckins(objModCheckinsResult, objUserCollection, objPepperInterface)
                        Dim szfrmSize As Size = EposDatabase.cUtilities.ScaleDimensions(frmCheckins.Size, WorkingArea, 350)
                        frmCheckins.Size = szfrmSize
                        frmCheckins.ShowDialog(m_ObjBaseForm)
                        eRes = frmCheckins.DialogResult
                        objSelectedCheckedInGuest = frmCheckins.SelectedItem()

                        frmCheckins.Dispose()
                    Else
                        If szCardNo.Length > 0 Then
                            eRes = Windows.Forms.DialogResult.Yes
                        Else
                            eRes = Windows.Forms.DialogResult.Abort
                        End If

                    End If

                    Select Case eRes
                        Case Windows.Forms.DialogResult.OK
                            bContinue = False

                            objResult.m_objPepperTab = objSelectedCheckedInGuest

                            If objResult.m_objPepperTab IsNot Nothing Then
                                ' Customer details are loaded for the chosen check-in. A Nothing
                                ' selection after OK becomes an error with an empty message.
                                GetPepperUserDetail(objResult.m_objPepperTab.UserId, objResult, dValue, bUnattended, EposDatabase.cLog.eLogType.ePepperCheckinCriteria)

                            Else
                                objResult.m_bError = True
                                objResult.m_szError = String.Empty
                            End If

                        Case Windows.Forms.DialogResult.Yes
                            PepperManualCheckinProc(objResult, objCurrentClerk, New Decimal(dValue), bUnattended, objUserCollection, bIsRefund, szCardNo)

                            ' The loop repeats only when manual check-in was cancelled, so the
                            ' checked-in list is shown again. Any error or success ends the loop.
                            ' When unattended, a non-empty card number means
                            ' PepperManualCheckinProc never sets the cancel flag, so this branch
                            ' runs only once.
                            If objResult.m_bCancelPressed = True Then
                                bContinue = True
                            Else
                                bContinue = False
                            End If

                        Case Else
                            bContinue = False
                            objResult.m_bError = True
                            objResult.m_szError = String.Empty

                    End Select

                End While

            ' The Neon branch stores the selected row's ItemData as m_objPlayTechNeonTab. It
            ' converts the row's ItemData2 bytes to an ASCII string and stores it in m_szPhoto.
            ' Cancelling the list sets both the error and cancel flags.
            Case EposDatabase.cMediaRec.eNumMediaTypes.eNeon

                Dim objFrmList As New frmNeonCustomersSearchList(True, False, frmNeonCustomersSearchList.eSystem.eCustomers)
                objFrmList.Width = m_ObjBaseForm.ClientSize.Width - 50
                objFrmList.Height = m_ObjBaseForm.ClientSize.Height - 150
                objFrmList.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                objFrmList.ShowDialog(m_ObjBaseForm)

                If objFrmList.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = objFrmList.SelectedListItem

                    If objItem IsNot Nothing Then

                        If objItem.ItemData IsNot Nothing Then
                            objResult.m_objPlayTechNeonTab = objItem.ItemData
                            objResult.m_szPhoto = EposDatabase.cUtilities.ConvertByteArrayToString(objItem.ItemData2, EposDatabase.cUtilities.EncodingFormat.eAscii)
                        Else
                            objResult.m_bError = True
                        End If

                    Else
                        objResult.m_bError = True
                    End If

                Else
                    objResult.m_bError = True
                    objResult.m_bCancelPressed = True
                End If

                objFrmList.Dispose()

            ' Any media type without a Case above returns a localised "Not Supported" error.
            Case Else
                objResult.m_bError = True
                objResult.m_szError = EposDatabase.cUsrTxt.Txt("Not Supported")
        End Select

        ' Each branch has left the shared result either holding a selection or with m_bError set.
        Return objResult

    End Function

End Class
