' Shows a modal picker list filled from one of three sources chosen by eSystem: a loyalty employee
' search, a Pepper user query built from the search fields, or the Pepper checked-in users. The
' constructor stores its inputs and calls InitListCols, which sets the title and columns and
' indexes open tracks that have a passcode or passphrase by user ID. The Load event then starts
' DoWork on a separate thread, which fetches records and fills lstCustomers. Double-click or OK
' sends the chosen row through OnSelectItem, which records it and closes with OK, while Cancel
' clears both selection properties. The add-new button, when shown, runs ManunalCheckinProc, which
' switches the form to ePepper mode and re-runs InitListCols and DoWork with a typed name.
Imports System.Threading
Imports EposDatabase
Imports CustomControl

Public Class frmEmployeeSearchList
    ''' <summary>
    ''' The mode chooses the title, the columns, the data source, and which type each row stores in
    ''' ItemData.
    ''' </summary>
    Public Enum eSystem As Integer
        eEmployee = 0
        ePepper = 1
        ePepperCheckedInUsers = 2
    End Enum

    ''' <summary>
    ''' Search criteria. In eEmployee they go whole to EmployeeSearch; in ePepper only the string
    ''' fields are joined into the query text. ManunalCheckinProc replaces them with a single typed
    ''' field.
    ''' </summary>
    Private m_arFields As SoapApis.Loyalty.EmployeeSearchField() = Nothing
    Private m_lClerkID As Long
    Private m_bShowWithoutPhoto As Boolean
    ''' <summary>
    ''' Holds the last employee search result after DoWork; Nothing means the request returned no
    ''' result object.
    ''' </summary>
    Private m_objResult As SoapApis.Loyalty.EmployeeSearchResult = Nothing
    ''' <summary>
    ''' Set from ItemData only in eEmployee mode, and cleared on cancel or an empty selection. The
    ''' Pepper modes leave it untouched, so callers in those modes read SelectedListItem.ItemData
    ''' instead.
    ''' </summary>
    Private m_SelectedItem As SoapApis.Loyalty.SmallEmployeeRec = Nothing
    ''' <summary>
    ''' Set to whatever row OnSelectItem receives, including Nothing.
    ''' </summary>
    Private m_objSelListItem As RoundedListview.RoundedListViewItem = Nothing

    ''' <summary>
    ''' Created once by the Load handler. ManunalCheckinProc checks IsAlive so that it does not
    ''' rebuild the list while the first load is still running.
    ''' </summary>
    Private m_objLoadThread As Thread = Nothing
    Private m_eSystem As eSystem
    ''' <summary>
    ''' A 1-based VB Collection of cTrackMasterRec, read only by InitListCols; it may be Nothing.
    ''' </summary>
    Private m_collTracksList As Collection
    Private m_bEnableManualCheckin As Boolean
    ''' <summary>
    ''' Maps a user ID string to the first valid open track that has a passcode or passphrase and
    ''' lists that ID. InitListCols fills it and nothing clears it, so a later rebuild adds only new
    ''' keys. Its count decides whether the OrderID, PinCode and Passphrase columns exist.
    ''' </summary>
    Private m_arrPinCodeTracks As New Hashtable

    Public ReadOnly Property SelectedItem() As SoapApis.Loyalty.SmallEmployeeRec
        Get
            Return m_SelectedItem
        End Get
    End Property

    Public ReadOnly Property SelectedListItem() As RoundedListview.RoundedListViewItem
        Get
            Return m_objSelListItem
        End Get
    End Property

    Public Sub New(ByVal arFields As SoapApis.Loyalty.EmployeeSearchField(), ByVal lClerkID As Long, ByVal eSystem As eSystem, ByVal collTracksList As Collection, ByVal bEnableManualCheckin As Boolean, ByVal bShowWithoutPhoto As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        ' These fields must be set before InitListCols, because it reads the mode, the track list
        ' and the manual-checkin flag.
        m_bShowWithoutPhoto = bShowWithoutPhoto
        m_arFields = arFields
        m_lClerkID = lClerkID
        m_eSystem = eSystem
        m_collTracksList = collTracksList
        m_bEnableManualCheckin = bEnableManualCheckin

        InitListCols()
        If gblOptions.cThisECR IsNot Nothing Then
            ' The list's beep follows the current terminal's DisableBeep flag. Without a terminal
            ' record the list keeps its own default.
            lstCustomers.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableBeep)
        End If
    End Sub

    ''' <summary>
    ''' Clears all columns and items and then rebuilds the columns for m_eSystem. Called from the
    ''' constructor and again from ManunalCheckinProc after the mode changes.
    ''' </summary>
    Private Sub InitListCols()
        lstCustomers.ClearCols()
        lstCustomers.ClearItems()

        Select Case m_eSystem
            Case eSystem.eEmployee
                Title = cUsrTxt.Txt("Select Employee")
                lstCustomers.ShowHeaders = True
                ' The Name column is number 3, which matches ResizeColNo here and SizeToCols(3) in
                ' DoWork.
                lstCustomers.AddCol(1, 1, "XXXXXXXXXXXX", System.Drawing.StringAlignment.Near, "EmployeeID")
                lstCustomers.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXX", System.Drawing.StringAlignment.Near, "Location")
                lstCustomers.AddCol(3, 1, "XXXXXXXXXXXXXXXXXXXXXX", System.Drawing.StringAlignment.Near, "Name")
                lstCustomers.AddCol(4, 1, "XXXXXXXXXXXXX", System.Drawing.StringAlignment.Near, "Scheme")
                lstCustomers.ResizeColNo = 3
                lstCustomers.ItemPadding = 16
            Case eSystem.ePepperCheckedInUsers
                Title = cUsrTxt.Txt("Select Customer")
                lstCustomers.ShowHeaders = True
                lstCustomers.AddCol(1, 1, "XXXXXXXXX", System.Drawing.StringAlignment.Near, "Photo")
                lstCustomers.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXX", System.Drawing.StringAlignment.Near, "Name")
                lstCustomers.ResizeColNo = 2
                lstCustomers.ItemPadding = 50

                ' Only the checked-in mode turns on the button. The ePepper branch never resets
                ' it, so after a manual checkin switches modes the button stays as it was.
                If m_bEnableManualCheckin Then
                    Me.AddNewButtonText = "Manual Checkin"
                    Me.WantAddNewButton = True
                End If

                If m_collTracksList IsNot Nothing Then
                    If m_collTracksList.Count > 0 Then
                        ' VB Collections are 1-based, hence 1 To Count. Nothing entries and tracks
                        ' that fail any of the checks below are skipped.
                        For li As Integer = 1 To m_collTracksList.Count
                            Dim tmrec As cTrackMasterRec

                            tmrec = m_collTracksList.Item(li)
                            If tmrec IsNot Nothing Then
                                If tmrec.ValidOpenTrack Then
                                    If tmrec.HasPasscodeorPassphrase Then
                                        If tmrec.USERIDS IsNot Nothing Then
                                            For Each key As String In tmrec.USERIDS
                                                ' When a user ID appears on several tracks, the
                                                ' first track in collection order wins. The
                                                ' ContainsKey check also stops Hashtable.Add from
                                                ' throwing on a duplicate key when InitListCols runs
                                                ' a second time after a manual checkin.
                                                If m_arrPinCodeTracks.ContainsKey(key) = False Then
                                                    m_arrPinCodeTracks.Add(key, tmrec)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' With no qualifying track, only the Photo and Name columns exist, although DoWork
                ' still writes empty strings into item slots 3 to 5.
                If m_arrPinCodeTracks.Count > 0 Then
                    lstCustomers.AddCol(3, 1, "XXXXXXXXX", System.Drawing.StringAlignment.Near, cUsrTxt.Txt("OrderID"))
                    lstCustomers.AddCol(4, 1, "PinCodeX", System.Drawing.StringAlignment.Near, cUsrTxt.Txt("PinCode"))
                    lstCustomers.AddCol(5, 1, "XXXXXXXXXXXXXXXXXXXXXX", System.Drawing.StringAlignment.Near, cUsrTxt.Txt("Passphrase"))
                End If
            ' Same column and track setup as the checked-in branch, but without the manual-checkin
            ' button.
            Case eSystem.ePepper
                Title = cUsrTxt.Txt("Select Customer")
                lstCustomers.ShowHeaders = True
                lstCustomers.AddCol(1, 1, "XXXXXXXXX", System.Drawing.StringAlignment.Near, "Photo")
                lstCustomers.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXX", System.Drawing.StringAlignment.Near, "Name")
                lstCustomers.ResizeColNo = 2
                lstCustomers.ItemPadding = 50

                If m_collTracksList IsNot Nothing Then
                    If m_collTracksList.Count > 0 Then
                        For li As Integer = 1 To m_collTracksList.Count
                            Dim tmrec As cTrackMasterRec

                            tmrec = m_collTracksList.Item(li)
                            If tmrec IsNot Nothing Then
                                If tmrec.ValidOpenTrack Then
                                    If tmrec.HasPasscodeorPassphrase Then
                                        If tmrec.USERIDS IsNot Nothing Then
                                            For Each key As String In tmrec.USERIDS
                                                If m_arrPinCodeTracks.ContainsKey(key) = False Then
                                                    m_arrPinCodeTracks.Add(key, tmrec)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                If m_arrPinCodeTracks.Count > 0 Then
                    lstCustomers.AddCol(3, 1, "XXXXXXXXX", System.Drawing.StringAlignment.Near, cUsrTxt.Txt("OrderID"))
                    lstCustomers.AddCol(4, 1, "PinCodeX", System.Drawing.StringAlignment.Near, cUsrTxt.Txt("PinCode"))
                    lstCustomers.AddCol(5, 1, "XXXXXXXXXXXXXXXXXXXXXX", System.Drawing.StringAlignment.Near, cUsrTxt.Txt("Passphrase"))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only delegates to the base form's CloseForm.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        MyBase.CloseForm(objResult)
    End Sub

    ''' <summary>
    ''' Both selection fields are cleared so that a caller reading either property after Cancel gets
    ''' Nothing.
    ''' </summary>
    Private Sub lstGuests_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnCancelPressed
        m_SelectedItem = Nothing
        m_objSelListItem = Nothing
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub lstCustomers_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnItemDoubleClicked
        OnSelectItem(e.Item)
    End Sub

    ''' <summary>
    ''' Shared by double-click and OK. It closes the form with OK only when a row is given and, in
    ''' eEmployee mode, only when that row carries an employee record.
    ''' </summary>
    Private Sub OnSelectItem(ByVal objItem As RoundedListview.RoundedListViewItem)
        m_objSelListItem = objItem
        If objItem IsNot Nothing Then
            Select Case m_eSystem
                Case eSystem.eEmployee
                    ' In eEmployee, DoWork always stores a SmallEmployeeRec in ItemData. A row
                    ' without one leaves the form open.
                    m_SelectedItem = objItem.ItemData
                    If m_SelectedItem IsNot Nothing Then
                        CloseForm(Windows.Forms.DialogResult.OK)
                    End If
                ' Pepper rows carry a cPepperUserRec in ItemData, not a SmallEmployeeRec, so the
                ' form closes without setting SelectedItem.
                Case eSystem.ePepper
                    CloseForm(Windows.Forms.DialogResult.OK)
                Case eSystem.ePepperCheckedInUsers
                    CloseForm(Windows.Forms.DialogResult.OK)
            End Select
        Else
            ' A Nothing row, for example OK pressed with no selection, keeps the form open with
            ' the selection cleared.
            m_SelectedItem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills lstCustomers for the current mode. It runs on the load thread started by Load, or
    ''' directly on the calling thread from ManunalCheckinProc. Clearing NoRecordsText first removes
    ''' the waiting message before the request runs.
    ''' </summary>
    Private Sub DoWork()
        lstCustomers.NoRecordsText = String.Empty

        Select Case m_eSystem
            Case eSystem.eEmployee
                Dim objLoyalty As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                ' Synchronous call. A Nothing result falls through to show LastException in the
                ' Else branch below.
                m_objResult = objLoyalty.EmployeeSearch(m_lClerkID, 200, m_arFields)
                ShowWaitCursor(False)
                lstCustomers.ClearItems()
                If m_objResult IsNot Nothing Then
                    If m_objResult.m_arrEmployees IsNot Nothing Then
                        Dim szName As String
                        Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem

                        For Each rec As SoapApis.Loyalty.SmallEmployeeRec In m_objResult.m_arrEmployees
                            objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                            szName = cUtilities.MakeName(0, rec.m_szTitle, rec.m_szFirstName, rec.m_szLastName)
                            ' Records for which MakeName returns an empty string are not listed at
                            ' all.
                            If szName.Length > 0 Then
                                objListItem.SetItem(1, 1, rec.m_szEmployeeID)
                                objListItem.SetItem(2, 1, rec.m_szLocationDesc)
                                objListItem.SetItem(3, 1, szName)
                                objListItem.SetItem(4, 1, rec.m_szSchemeName)
                                objListItem.ItemData = rec
                                lstCustomers.AddItem(objListItem)
                            End If
                        Next
                    End If
                Else
                    ShowError("Error", objLoyalty.LastException)
                End If
                lstCustomers.NoRecordsText = cUsrTxt.Txt("No Records To Display")
                lstCustomers.SizeToCols(3)
                lstCustomers.SafeInvalidate()
                ' The request object is disposed after the list is filled, on both the success and
                ' the failure path.
                objLoyalty.Dispose()
                objLoyalty = Nothing

            Case eSystem.ePepperCheckedInUsers
                ' Checked-in mode sends no search text. GetInterFace supplies the URL, application
                ' ID, token, location and timeout used to build the request object.
                lstCustomers.NoRecordsText = "Please Wait.."
                Dim objResult As cPepperRequests.cGetPepperTabsResult = Nothing
                Dim objToGoPepper As cPepperRequests

                Dim objInterfaces As New cInterfaces
                Dim objPepperInterface As cInterfaces.cPepperInterface

                objPepperInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.ite_Pepper, gblOptions.szAppPath)

                objToGoPepper = New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, _
                                                gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, _
                                                objPepperInterface.URL, objPepperInterface.ApplicationID, _
                                                objPepperInterface.APIToken, objPepperInterface.LocationID, _
                                                objPepperInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, _
                                                cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                ' Three outcomes are handled: a result with m_bError shows m_szError, a Nothing
                ' result shows LastException, and otherwise the checkins are listed.
                objResult = objToGoPepper.GetPepperTabs(cLog.eLogType.PepperLink)

                lstCustomers.ClearItems()

                If objResult IsNot Nothing Then
                    If Not objResult.m_bError Then
                        If objResult.m_arrCheckins IsNot Nothing Then
                            For Each rec As cPepperRequests.cPepperCheckinRec In objResult.m_arrCheckins
                                Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem
                                Dim objPhotoImage As System.Drawing.Image = Nothing

                                Dim objCurrentTrackRec As cTrackMasterRec

                                objListItem = New CustomControl.RoundedListview.RoundedListViewItem

                                ' When photo bytes are missing, the photo cell is set to Nothing.
                                If rec.m_arrPhotoBytes IsNot Nothing Then
                                    objPhotoImage = EposDatabase.cUtilities.ImageFromBytes(rec.m_arrPhotoBytes)
                                Else
                                    objPhotoImage = Nothing
                                End If
                                objListItem.SetItem(1, 1, objPhotoImage)
                                objListItem.SetItem(2, 1, rec.FullName)

                                ' Track data comes from m_arrPinCodeTracks keyed by user ID. Users
                                ' without a track get empty strings so every row has the same
                                ' slots.
                                If m_arrPinCodeTracks.ContainsKey(rec.UserId) Then
                                    objCurrentTrackRec = m_arrPinCodeTracks.Item(rec.UserId)
                                    objListItem.SetItem(3, 1, objCurrentTrackRec.OrderID)
                                    objListItem.SetItem(4, 1, objCurrentTrackRec.PassCode)
                                    objListItem.SetItem(5, 1, objCurrentTrackRec.PassPhrase)
                                Else
                                    objListItem.SetItem(3, 1, "")
                                    objListItem.SetItem(4, 1, "")
                                    objListItem.SetItem(5, 1, "")
                                End If

                                ' A new cPepperUserRec holding only USERID and FullName is stored,
                                ' so rows in both Pepper modes carry the same ItemData type.
                                Dim recPepperUser As New cPepperRequests.cPepperUserRec
                                recPepperUser.USERID = rec.UserId
                                recPepperUser.FullName = rec.FullName
                                objListItem.ItemData = recPepperUser
                                lstCustomers.AddItem(objListItem)
                            Next
                        End If
                    Else
                        ShowError("Error", objResult.m_szError)
                    End If
                Else
                    ShowError("Error", objToGoPepper.LastException)
                End If
                lstCustomers.NoRecordsText = cUsrTxt.Txt("No Users Checked In")
                lstCustomers.SafeInvalidate()
                objToGoPepper.Dispose()
                objToGoPepper = Nothing


            Case eSystem.ePepper
                Dim objResult As cPepperRequests.cQueryUsersResult = Nothing
                Dim objToGoPepper As cPepperRequests
                Dim szSearchEntry As String = String.Empty

                ' Only string fields are used, joined by single spaces. For example, fields
                ' ("Ann", string), (5, not string) and ("Lee", string) give the query "Ann Lee".
                If m_arFields IsNot Nothing Then
                    For Each rec As SoapApis.Loyalty.EmployeeSearchField In m_arFields
                        If rec.m_bString Then
                            If szSearchEntry.Length > 0 Then
                                szSearchEntry &= " "
                            End If
                            szSearchEntry &= rec.m_szVal
                        End If
                    Next
                End If

                ' With empty search text no request is made. The list keeps its items, which
                ' InitListCols already cleared.
                If szSearchEntry.Length > 0 Then
                    Dim objInterfaces As New cInterfaces
                    Dim objPepperInterface As cInterfaces.cPepperInterface

                    objPepperInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.ite_Pepper, gblOptions.szAppPath)

                    objToGoPepper = New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, _
                                                        gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, _
                                                        objPepperInterface.URL, objPepperInterface.ApplicationID, _
                                                        objPepperInterface.APIToken, objPepperInterface.LocationID, _
                                                        objPepperInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, _
                                                        cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                    ' m_bShowWithoutPhoto from the constructor is passed straight through to
                    ' QueryUsers.
                    objResult = objToGoPepper.QueryUsers(szSearchEntry, cLog.eLogType.PepperLink, m_bShowWithoutPhoto)


                    lstCustomers.ClearItems()

                    If objResult IsNot Nothing Then
                        If Not objResult.m_bError Then
                            If objResult.m_arrUsers IsNot Nothing Then
                                For Each rec As cPepperRequests.cPepperUserRec In objResult.m_arrUsers
                                    Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem
                                    Dim objPhotoImage As System.Drawing.Image = Nothing

                                    Dim objCurrentTrackRec As cTrackMasterRec

                                    objListItem = New CustomControl.RoundedListview.RoundedListViewItem

                                    If rec.m_arrPhotoBytes IsNot Nothing Then
                                        objPhotoImage = EposDatabase.cUtilities.ImageFromBytes(rec.m_arrPhotoBytes)
                                    Else
                                        objPhotoImage = Nothing
                                    End If
                                    objListItem.SetItem(1, 1, objPhotoImage)
                                    objListItem.SetItem(2, 1, rec.FullName)

                                    If m_arrPinCodeTracks.ContainsKey(rec.USERID) Then
                                        objCurrentTrackRec = m_arrPinCodeTracks.Item(rec.USERID)
                                        objListItem.SetItem(3, 1, objCurrentTrackRec.OrderID)
                                        objListItem.SetItem(4, 1, objCurrentTrackRec.PassCode)
                                        objListItem.SetItem(5, 1, objCurrentTrackRec.PassPhrase)
                                    Else
                                        objListItem.SetItem(3, 1, "")
                                        objListItem.SetItem(4, 1, "")
                                        objListItem.SetItem(5, 1, "")
                                    End If

                                    ' The returned user record itself becomes ItemData.
                                    objListItem.ItemData = rec
                                    lstCustomers.AddItem(objListItem)
                                Next
                            End If
                        Else
                            ShowError("Error", objResult.m_szError)
                        End If
                    Else
                        ShowError("Error", objToGoPepper.LastException)
                    End If
                    objToGoPepper.Dispose()
                    objToGoPepper = Nothing
                End If

                ' These steps run whether or not a query was sent, so the list always ends with
                ' the no-records text and sized columns.
                ShowWaitCursor(False)
                lstCustomers.NoRecordsText = cUsrTxt.Txt("No Records To Display")
                lstCustomers.SizeToCols(2)
                lstCustomers.SafeInvalidate()
        End Select
    End Sub

    ''' <summary>
    ''' Shows a waiting message, then starts DoWork on a new thread so the form can appear while the
    ''' request runs. The null check keeps a second Load from starting another thread.
    ''' </summary>
    Private Sub frmLoyaltyCustomerSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lstCustomers.NoRecordsText = "Please Wait..."
        If m_objLoadThread Is Nothing Then
            m_objLoadThread = New Thread(AddressOf DoWork)
            m_objLoadThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Passes the list's current selection, which may be Nothing, to the same path as double-click.
    ''' </summary>
    Private Sub lstCustomers_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnOkPressed
        OnSelectItem(lstCustomers.SelectedItem())
    End Sub

    ''' <summary>
    ''' Only the two Pepper modes respond; in eEmployee the add-new event does nothing.
    ''' </summary>
    Private Sub frmEmployeeSearchList_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        Select Case m_eSystem
            Case eSystem.ePepper
                ManunalCheckinProc()
            Case eSystem.ePepperCheckedInUsers
                ManunalCheckinProc()
        End Select
    End Sub

    ''' <summary>
    ''' Asks for a user name and re-runs the list as an ePepper query for that name.
    ''' </summary>
    Private Sub ManunalCheckinProc()
        Dim szNewUserSearch As String = String.Empty
        Dim frmEnter As frmAlphaEntry
        Dim arrSearchFields(0) As SoapApis.Loyalty.EmployeeSearchField

        ' The load search must finish first, since DoWork and InitListCols share the list and mode.
        If m_objLoadThread IsNot Nothing AndAlso m_objLoadThread.IsAlive Then
            Exit Sub
        End If

        frmEnter = New frmAlphaEntry("Enter Pepper User Name", cMagCardConfig.eNumCardTypes.All, 0, _
                                                False, True, True, False)
        frmEnter.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        frmEnter.ShowDialog(Me)
        ' ReturnString is read only on OK. Cancel or a timeout leaves the string empty, and then
        ' nothing below changes.
        If frmEnter.DialogResult = Windows.Forms.DialogResult.OK Then
            szNewUserSearch = frmEnter.ReturnString
        End If
        frmEnter.Dispose()
        frmEnter = Nothing

        If szNewUserSearch.Length > 0 Then
            ' The mode change is permanent, so later selections behave as ePepper. The order
            ' matters: the mode is set before InitListCols builds the columns, and the fields are
            ' set before DoWork reads them.
            m_eSystem = eSystem.ePepper
            InitListCols()
            arrSearchFields(0) = New SoapApis.Loyalty.EmployeeSearchField
            arrSearchFields(0).m_bString = True
            arrSearchFields(0).m_szVal = szNewUserSearch
            m_arFields = arrSearchFields
            ' Called directly rather than on a thread, so the form waits until the query finishes
            ' and the list is filled.
            DoWork()
        End If
    End Sub

    ''' <summary>
    ''' Handles the base form's OK event without doing anything; list selections go through
    ''' lstCustomers_OnOkPressed instead.
    ''' </summary>
    Private Sub frmEmployeeSearchList_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed

    End Sub
End Class
