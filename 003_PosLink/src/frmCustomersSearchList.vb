''' <summary>
''' Loads casino customers from the Neon interface on a background thread and shows each one with
''' photo and name so the user can pick one. On load DoWork runs once on m_objLoadThread, and
''' m_eSystem decides whether it lists customers in the casino or searches by forename and surname.
''' The optional manual check-in button asks for a name, switches m_eSystem, rebuilds the list and
''' runs DoWork again on m_objLoadThread2. Picking an item first shows a photo confirmation dialog
''' fed from the image bytes kept on the item. Confirming closes the form with OK and
''' SelectedListItem holding the item; declining closes it with Cancel.
''' </summary>
Public Class frmCustomersSearchList

    ''' <summary>
    ''' Chooses which Neon query DoWork runs: all customers in the casino, or a search by the names
    ''' in m_szForename and m_szSurname.
    ''' </summary>
    Public Enum eSystem
        eCustomers = 0
        eManualCheckedInCustomer = 1
    End Enum

    Private m_arFields() As Global.SoapApis.Loyalty.EmployeeSearchField = Nothing
    Private m_lClerkID As Long
    Private m_bShowWithoutPhoto As Boolean
    ''' <summary>
    ''' Set from the manual check-in entry on the UI thread and read by DoWork on the worker thread.
    ''' </summary>
    Private m_szForename As String = ""
    Private m_szSurname As String = ""

    ''' <summary>
    ''' Written by DoWork on the worker thread; it keeps its last value between loads.
    ''' </summary>
    Private objPlaytechNeonResult As cPlaytechNeonRequests.cGetCustomersInCasinoResult = Nothing
    Private objNeonGetCustomerImageResult As cPlaytechNeonRequests.cGetCustomerImageResult = Nothing

    Private m_SelectedItem As Global.SoapApis.Loyalty.SmallEmployeeRec = Nothing
    Private m_objSelListItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
    ''' <summary>
    ''' Runs the initial load and is started at most once, from the Load handler.
    ''' </summary>
    Private m_objLoadThread As System.Threading.Thread = Nothing
    ''' <summary>
    ''' Runs manual check-in searches and is only replaced once the previous search has finished.
    ''' </summary>
    Private m_objLoadThread2 As System.Threading.Thread = Nothing
    Private m_collTracksList As Collection
    Private m_bEnableManualCheckin As Boolean
    Private m_arrPinCodeTracks As New Hashtable
    ''' <summary>
    ''' Starts as the constructor value; ManunalCheckinProc can switch it to
    ''' eManualCheckedInCustomer, and nothing here switches it back.
    ''' </summary>
    Private m_eSystem As eSystem

    Public ReadOnly Property SelectedItem() As Global.SoapApis.Loyalty.SmallEmployeeRec
        Get
            Return m_SelectedItem
        End Get
    End Property
    Public ReadOnly Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return m_objSelListItem
        End Get
    End Property

    ''' <summary>
    ''' The flags are stored before InitListCols runs, because it reads m_bEnableManualCheckin to
    ''' decide whether to show the add-new button.
    ''' </summary>
    Public Sub New(ByVal bEnableManualCheckin As Boolean, ByVal bShowWithoutPhoto As Boolean, ByVal eSystem As eSystem)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        SetControlFonts()
        m_bShowWithoutPhoto = bShowWithoutPhoto
        m_bEnableManualCheckin = bEnableManualCheckin
        m_eSystem = eSystem
        ' Add any initialization after the InitializeComponent() call.
        InitListCols()
        ' The sound setting is only applied when an ECR record is loaded; otherwise the list keeps
        ' its own default.
        If Not gblOptions.cThisECR Is Nothing Then
            lstCustomers.BeepDisabled = gblOptions.cThisECR.Flag1(EposDatabase.cECRRec.eFlags1.EnableListSoundFX)
        End If
    End Sub
    ''' <summary>
    ''' Builds two columns, photo first and name second, with column 2 the one that is resized. It
    ''' also empties the list, so a new search starts from a blank list.
    ''' </summary>
    Private Sub InitListCols()
      lstCustomers.ClearCols()
      lstCustomers.ClearItems()
      Title = EposDatabase.cUsrTxt.Txt("Select Neon Customer")
      lstCustomers.ShowHeaders = True
      lstCustomers.AddCol(1, 1, "XXXXXXXXX", StringAlignment.Near, "Photo")
      lstCustomers.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Name")
      lstCustomers.ResizeColNo = 2

      lstCustomers.ItemPadding = 50
      If m_bEnableManualCheckin Then
          AddNewButtonText = "Manual Checkin"
          WantAddNewButton = True
      End If
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        MyBase.CloseForm(objResult)

    End Sub
    ''' <summary>
    ''' Both selections are cleared so a caller reading them after Cancel gets Nothing.
    ''' </summary>
    Private Sub lstCustomers_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnCancelPressed
        m_SelectedItem = Nothing
        m_objSelListItem = Nothing
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub
    Private Sub frmCustomerSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lstCustomers.NoRecordsText = "Please Wait..."
        If m_objLoadThread Is Nothing Then
            m_objLoadThread = New System.Threading.Thread(AddressOf DoWork)
            m_objLoadThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Starts a search thread unless the previous one is still running;
    ''' it reuses DoWork, which branches on m_eSystem.
    ''' </summary>
    Private Sub FindNeonCustomers()

        lstCustomers.NoRecordsText = "Please Wait..."
        If m_objLoadThread2 Is Nothing OrElse Not m_objLoadThread2.IsAlive Then
            m_objLoadThread2 = New System.Threading.Thread(AddressOf DoWork)
            m_objLoadThread2.Start()
        End If
    End Sub
    ''' <summary>
    ''' A non-Nothing item is stored and closes the form with OK. Nothing clears m_SelectedItem and
    ''' leaves the form open.
    ''' </summary>
    Private Sub OnSelectItem(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        m_objSelListItem = objItem
        If objItem IsNot Nothing Then
            CloseForm(System.Windows.Forms.DialogResult.OK)
        Else
            m_SelectedItem = Nothing
        End If
    End Sub

    Private Sub lstCustomers_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnOkPressed
        Dim dlg As frmConfirmLoyaltyPicture

        ' With no selection no dialog is shown and the form stays open.
        If lstCustomers.SelectedItem IsNot Nothing Then
            ' ItemData2 holds the raw photo bytes set by DoWork, or Nothing when Neon returned no
            ' image bytes.
            dlg = New frmConfirmLoyaltyPicture(lstCustomers.SelectedItem, CType(lstCustomers.SelectedItem.ItemData2, Byte()))
            dlg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
            dlg.ShowDialog()
            If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
                OnSelectItem(lstCustomers.SelectedItem)
            Else
                ' Declining the photo closes the whole list with Cancel rather than returning to
                ' it.
                CloseForm(System.Windows.Forms.DialogResult.Cancel)
            End If
            dlg.Dispose()
        End If
    End Sub

    Private Sub lstCustomers_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnItemDoubleClicked
        Dim dlg As frmConfirmLoyaltyPicture

        ' The confirmation dialog uses the list's current selection, but the item handed to
        ' OnSelectItem is the one from the event.
        dlg = New frmConfirmLoyaltyPicture(lstCustomers.SelectedItem, CType(lstCustomers.SelectedItem.ItemData2, Byte()))
        dlg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
        dlg.ShowDialog()
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            OnSelectItem(e.Item)
        Else
            CloseForm(System.Windows.Forms.DialogResult.Cancel)
        End If
        dlg.Dispose()
    End Sub

    Private Sub frmEmployeeSearchList_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        ManunalCheckinProc()
    End Sub

    ''' <summary>
    ''' Asks for a name, switches the form to name search and reloads the list. A cancelled entry,
    ''' a single word or a load still running leaves the current list and mode unchanged.
    ''' </summary>
    Private Sub ManunalCheckinProc()
        Dim szUserName As String = String.Empty
        Dim dlgText As New frmAlphaEntry("Enter Neon User Name", EposDatabase.cMagCardConfig.eNumCardTypes.None, 0, False, True)

        dlgText.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
        dlgText.ShowDialog(Me)
        ' On cancel szUserName stays empty, so the check below rejects it.
        If dlgText.DialogResult = Windows.Forms.DialogResult.OK Then
            szUserName = dlgText.ReturnString
        End If
        dlgText.Dispose()
        dlgText = Nothing

        ' For example, "John Smith" splits into forename John and surname Smith. "Mary Ann Smith"
        ' gives Mary and Ann, and the third word is ignored. A double space gives an empty
        ' surname, and a single word yields one element and is rejected.
        Dim UserNames As String() = szUserName.Split(" "c)

        ' Both load threads must be idle, so changing m_eSystem and the names cannot affect a
        ' DoWork call that is still running.
        If szUserName.Length > 0 AndAlso UserNames.Length > 1 AndAlso (m_objLoadThread Is Nothing OrElse Not m_objLoadThread.IsAlive) AndAlso (m_objLoadThread2 Is Nothing OrElse Not m_objLoadThread2.IsAlive) Then
            m_eSystem = eSystem.eManualCheckedInCustomer
            InitListCols()
            m_szForename = UserNames(0)
            m_szSurname = UserNames(1)
            FindNeonCustomers()
        End If
    End Sub


    ''' <summary>
    ''' Runs on a worker thread. It builds a Neon request object from the interface settings and
    ''' global flags, fetches customers, then fetches each customer's image and fills the list.
    ''' </summary>
    Private Sub DoWork()
        Dim objLoyalties As EposDatabase.cInterfaces = New EposDatabase.cInterfaces()
        Dim objNeonInterface As EposDatabase.cInterfaces.cPlaytechNeonInterface = objLoyalties.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.INT_PLAYTECHNEON)
        Dim neon As New cPlaytechNeonRequests(gblOptions.cThisECR, gblOptions.szAppPath, objNeonInterface.URL, objNeonInterface.TimeOut, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.PlaytechNeonUseStagingCasinoID), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.PlaytechNeonUseStagingCashDeskID), objNeonInterface.UserName, objNeonInterface.Password, EposDatabase.cGlobalOptions.GetOption.LocationCode, objNeonInterface.CasinoID)

        ' The choice depends on the enum value at the moment the thread runs; the manual path uses
        ' the names stored just before the thread started.
        Select Case m_eSystem
            Case eSystem.eCustomers
                objPlaytechNeonResult = neon.GetNeonCustomersInCasino()
            Case eSystem.eManualCheckedInCustomer
                objPlaytechNeonResult = neon.FindNeonCustomers(m_szForename, m_szSurname)
        End Select

        ShowWaitCursor(False)
        ' Items from the previous load are removed before the new results are added.
        lstCustomers.ClearItems()
        lstCustomers.SafeInvalidate()

        ' A Nothing result shows neon.LastException. A result with m_bError set, or with no
        ' customer array, just leaves the list empty with the no-records text.
        If objPlaytechNeonResult IsNot Nothing Then
            If objPlaytechNeonResult.m_bError = False AndAlso objPlaytechNeonResult.m_arrCustomers IsNot Nothing Then
                Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

                For Each objCustomer As cPlaytechNeonRequests.CustomerData In objPlaytechNeonResult.m_arrCustomers
                    ' Entries that are Nothing or have a Number of zero or less are skipped.
                    If objCustomer IsNot Nothing AndAlso objCustomer.Number > 0 Then
                        objItem = New CustomControl.RoundedListview.RoundedListViewItem
                        Dim objCustomerImage As Image = Nothing

                        ' One image request is made per customer, one after another, so the total
                        ' load time grows with the number of customers.
                        objNeonGetCustomerImageResult = neon.GetNeonCustomerImage(objCustomer.Number)

                        ' When the image result itself is Nothing, ItemData2 is left unset, and
                        ' the confirmation dialog then receives whatever a new item holds.
                        If objNeonGetCustomerImageResult IsNot Nothing Then
                            If objNeonGetCustomerImageResult.m_arrImage IsNot Nothing Then
                                objCustomerImage = EposDatabase.cUtilities.ImageFromBytes(objNeonGetCustomerImageResult.m_arrImage)
                                objItem.ItemData2 = objNeonGetCustomerImageResult.m_arrImage
                            Else
                                objCustomerImage = Nothing
                                objItem.ItemData2 = Nothing
                            End If
                        Else
                            objCustomerImage = Nothing
                        End If

                        objItem.SetItem(1, 1, objCustomerImage)
                        ' Column 2 shows a name built by MakeName from the surname and forename;
                        ' ItemData below keeps the full CustomerData record.
                        objItem.SetItem(2, 1, EposDatabase.cUtilities.MakeName(0, Nothing, objCustomer.Surname, objCustomer.Forename))
                        objItem.ItemData = objCustomer
                        lstCustomers.AddItem(objItem)
                    End If
                Next
            End If
        Else
            ShowError("Error", neon.LastException)
        End If

        ' The "Please Wait..." text is replaced only after loading, so an empty list then reads as
        ' having no records.
        lstCustomers.NoRecordsText = EposDatabase.cUsrTxt.Txt("No Records To Display")
        lstCustomers.SizeToCols(3)

        lstCustomers.SafeInvalidate()
        ' The request object is disposed only after every image request has finished.
        neon.Dispose()
    End Sub

End Class
