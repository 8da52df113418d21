' Lists Playtech Neon customers in a popup, either those currently in the casino or the matches
' for a name typed in for a manual check-in. m_eSystem selects the query. On Load, DoWork runs it
' on m_objLoadThread. A manual check-in asks for a name, stores the forename and surname, switches
' m_eSystem to the search, stops the running loads, resets the columns and starts DoWork again on
' m_objLoadThread2. Picking a row closes the form with OK, and the caller reads SelectedListItem,
' whose ItemData holds the CustomerData.
Imports EposDatabase
Imports EposDatabase.cTranTypeRec


Public Class frmNeonCustomersSearchList
    Inherits frmPopupBase

    ''' <summary>
    ''' Chooses which query DoWork sends: the customers in the casino, or a name search.
    ''' </summary>
    Enum eSystem
        eCustomers
        eManualCheckedInCustomer
    End Enum

    Private m_arFields() As SoapApis.Loyalty.EmployeeSearchField = Nothing
    Private m_lClerkID As Long
    Private m_bShowWithoutPhoto As Boolean
    ''' <summary>
    ''' The forename and surname are filled by ManunalCheckinProc and read by DoWork when the search
    ''' mode is active.
    ''' </summary>
    Private m_szForename As String = ""
    Private m_szSurname As String = ""
    Private objPlaytechNeonResult As cPlaytechNeonRequests.cGetCustomersInCasinoResult = Nothing
    Private objNeonGetCustomerImageResult As cPlaytechNeonRequests.cGetCustomerImageResult = Nothing
    Private m_SelectedItem As SoapApis.Loyalty.SmallEmployeeRec = Nothing
    Private m_objSelListItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
    ''' <summary>
    ''' The first thread is for the initial load; the second is for manual searches and is aborted
    ''' and replaced on each new search.
    ''' </summary>
    Private m_objLoadThread As Threading.Thread = Nothing
    Private m_objLoadThread2 As Threading.Thread = Nothing
    Private m_collTracksList As Collection
    Private m_bEnableManualCheckin As Boolean
    Private m_arrPinCodeTracks As New Hashtable
    Private m_eSystem As eSystem

    Public ReadOnly Property SelectedItem() As SoapApis.Loyalty.SmallEmployeeRec
        Get
            Return m_SelectedItem
        End Get
    End Property

    ''' <summary>
    ''' Set by OnSelectItem. ItemData holds the CustomerData and ItemData2 holds the raw image
    ''' bytes.
    ''' </summary>
    Public ReadOnly Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return m_objSelListItem
        End Get
    End Property

    Public Sub New(bEnableManualCheckin As Boolean,
                   bShowWithoutPhoto As Boolean, eSystem As eSystem)
        MyBase.New()

        InitializeComponent()

        SetControlFonts()

        m_bShowWithoutPhoto = bShowWithoutPhoto
        m_bEnableManualCheckin = bEnableManualCheckin
        m_eSystem = eSystem

        'Set up the listview columns
        InitListCols()

        If gblOptions.cThisECR IsNot Nothing Then
            lstCustomers.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableEmpBeeps)
        End If

    End Sub

    ''' <summary>
    ''' Clears both columns and items, so it can be called again before a new search. The manual
    ''' check-in button appears only when enabled in the constructor.
    ''' </summary>
    Private Sub InitListCols()

        lstCustomers.ClearCols()
        lstCustomers.ClearItems()

        Title = cUsrTxt.Txt("Select Neon Customer")
        lstCustomers.ShowHeaders = True
        ' Column numbers 1 and 2 match the SetItem calls in DoWork.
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

    Private Sub lstCustomers_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnCancelPressed

        m_SelectedItem = Nothing
        m_objSelListItem = Nothing
        CloseForm(DialogResult.Cancel)

    End Sub

    Private Sub frmCustomerSearch_Load(sender As Object, e As EventArgs) Handles Me.Load

        lstCustomers.NoRecordsText = "Please Wait..."

        'Start a background thread which will do the actual loading
        If m_objLoadThread Is Nothing Then
            m_objLoadThread = New Threading.Thread(AddressOf DoWork)
            m_objLoadThread.Start()
        End If

    End Sub

    ''' <summary>
    ''' Aborts any search still running before starting another, so two searches never add rows to
    ''' the same list. Errors from the abort are ignored.
    ''' </summary>
    Private Sub FindNeonCustomers()

        lstCustomers.NoRecordsText = "Please Wait..."

        Try
            If m_objLoadThread2 IsNot Nothing Then
                cUtilities.AbortThread(m_objLoadThread2)
                m_objLoadThread2 = Nothing
            End If
        Catch ex As Exception
        End Try

        'Start a background thread which will do the actual loading
        If m_objLoadThread2 Is Nothing Then
            m_objLoadThread2 = New Threading.Thread(AddressOf DoWork)
            m_objLoadThread2.Start()
        End If

    End Sub


    ''' <summary>
    ''' A non-null item closes the form with OK. Nothing clears m_SelectedItem and leaves the form
    ''' open.
    ''' </summary>
    Private Sub OnSelectItem(objItem As CustomControl.RoundedListview.RoundedListViewItem)

        m_objSelListItem = objItem

        If objItem IsNot Nothing Then
            CloseForm(DialogResult.OK)
            Return
        End If

        m_SelectedItem = Nothing

    End Sub

    Private Sub lstCustomers_OnOkPressed(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnOkPressed

        If lstCustomers.SelectedItem IsNot Nothing Then
            OnSelectItem(lstCustomers.SelectedItem)
        End If

    End Sub

    Private Sub lstCustomers_OnItemDoubleClicked(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnItemDoubleClicked

        OnSelectItem(e.Item)

    End Sub

    Private Sub frmEmployeeSearchList_OnAddNewPressed(sender As Object, e As EventArgs) Handles Me.OnAddNewPressed

        ManunalCheckinProc()

    End Sub

    ''' <summary>
    ''' Aborts any running search before prompting. The name is split on single spaces: "Ann Lee
    ''' Smith" gives forename "Ann" and surname "Lee", and "Smith" is dropped. "Ann" alone leaves
    ''' the surname empty. "Ann  Lee" with two spaces gives an empty surname, because the split
    ''' yields an empty second part. A cancelled or empty entry leaves the forename empty and starts
    ''' no search.
    ''' </summary>
    Private Sub ManunalCheckinProc()

        Dim szNewName As String
        Dim frmNewName As frmAlphaEntry
        Dim arrNames As String()

        Try
            If m_objLoadThread2 IsNot Nothing Then
                cUtilities.AbortThread(m_objLoadThread2)
                m_objLoadThread2 = Nothing
            End If
        Catch ex As Exception
        End Try

        m_szForename = ""
        m_szSurname = ""

        szNewName = String.Empty
        frmNewName = New frmAlphaEntry("Enter Neon User Name", cMagCardConfig.eNumCardTypes.ePlaytech, 0, False, True, True, False)
        frmNewName.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        frmNewName.ShowDialog(Me)

        If frmNewName.DialogResult = DialogResult.OK Then
            szNewName = frmNewName.ReturnString
        End If

        frmNewName.Dispose()
        frmNewName = Nothing

        If szNewName.Length > 0 Then
            arrNames = szNewName.Split(" "c)
            For iLoop As Integer = 0 To arrNames.Length - 1
                Select Case iLoop
                    Case 0
                        m_szForename = arrNames(iLoop)
                    Case 1
                        m_szSurname = arrNames(iLoop)
                    Case Else
                        'do nothing
                End Select
            Next
        End If

        ' m_eSystem is switched before FindNeonCustomers so that the new DoWork run takes the
        ' search branch.
        If m_szForename.Length > 0 Then
            m_eSystem = eSystem.eManualCheckedInCustomer
            ' The in-casino load is stopped so it cannot overwrite the search results.
            Try
                If m_objLoadThread IsNot Nothing Then
                    cUtilities.AbortThread(m_objLoadThread)
                End If
            Catch ex As Exception
            End Try
            'Set up the listview columns
            InitListCols()
            FindNeonCustomers()
        End If


    End Sub

    ''' <summary>
    ''' Runs on a background thread. It builds a request from the Neon interface settings and global
    ''' flags, then sends the query chosen by m_eSystem. It clears the list and adds one row per
    ''' customer whose Number is above zero. An empty or missing array shows "No Records To
    ''' Display", a failed result shows its error text, and a Nothing result shows the request's
    ''' LastException. Exceptions are swallowed, and the request is disposed in Finally.
    ''' </summary>
    Private Sub DoWork()

        Dim _objNeonRequest As cPlaytechNeonRequests = Nothing

        Try


            Dim _objNeonInterface As cInterfaces.cPlaytechNeonInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.PlaytechNeon)
            _objNeonRequest = New cPlaytechNeonRequests(gblOptions.cThisECR,
                                                                                     gblOptions.szAppPath,
                                                                                     _objNeonInterface.URL,
                                                                                     _objNeonInterface.TimeOut,
                                                                                     cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePlaytechDebugFile),
                                                                                     cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePlaytechProfileStateMachine),
                                                                                     _objNeonInterface.UserName,
                                                                                     _objNeonInterface.Password,
                                                                                     cGlobalOptions.GetOption.LocationCode,
                                                                                     _objNeonInterface.CasinoID)

            Select Case m_eSystem

                Case eSystem.eCustomers
                    objPlaytechNeonResult = _objNeonRequest.GetNeonCustomersInCasino()
                Case eSystem.eManualCheckedInCustomer
                    objPlaytechNeonResult = _objNeonRequest.FindNeonCustomers(m_szForename, m_szSurname)
            End Select

            ShowWaitCursor(False)
            lstCustomers.ClearItems()
            lstCustomers.SafeInvalidate()
            If objPlaytechNeonResult IsNot Nothing Then
                If objPlaytechNeonResult.m_bSuccess Then
                    If objPlaytechNeonResult.m_arrCustomers IsNot Nothing Then
                        If objPlaytechNeonResult.m_arrCustomers.Length > 0 Then
                            Dim objNewItem As CustomControl.RoundedListview.RoundedListViewItem
                            For Each objCustomer As cPlaytechNeonRequests.CustomerData In objPlaytechNeonResult.m_arrCustomers
                                If objCustomer IsNot Nothing Then
                                    If objCustomer.Number > 0 Then
                                        objNewItem = New CustomControl.RoundedListview.RoundedListViewItem
                                        ' The raw image bytes are kept alongside the decoded image
                                        ' shown in column 1.
                                        objNewItem.ItemData2 = objCustomer.ImageData

                                        Dim objCustomerImage As Image

                                        objCustomerImage = cUtilities.ImageFromBytes(objCustomer.ImageData)
                                        objNewItem.SetItem(1, 1, objCustomerImage)
                                        objNewItem.SetItem(2, 1, cUtilities.MakeName(0, objCustomer.Title, objCustomer.Forename, objCustomer.Surname))

                                        objNewItem.ItemData = objCustomer

                                        lstCustomers.AddItem(objNewItem)
                                    End If
                                End If
                            Next
                        Else
                            lstCustomers.NoRecordsText = cUsrTxt.Txt("No Records To Display")
                        End If
                    Else
                        lstCustomers.NoRecordsText = cUsrTxt.Txt("No Records To Display")
                    End If

                Else
                    lstCustomers.NoRecordsText = cUsrTxt.Txt(objPlaytechNeonResult.m_szError)
                End If
            Else
                lstCustomers.NoRecordsText = _objNeonRequest.LastException
            End If

            lstCustomers.SizeToCols(3)
            lstCustomers.SafeInvalidate()

        Catch ex As Exception
        Finally
            If _objNeonRequest IsNot Nothing Then
                _objNeonRequest.Dispose()
            End If
        End Try

    End Sub

    Private Sub frmCustomersSearchList_OnOKPressed(sender As Object, e As EventArgs) Handles Me.OnOKPressed
        CloseForm(DialogResult.OK)
    End Sub
End Class
