' Shows the customers checked in through Pepper as a list of photo and name, with order ID, pin
' code and passphrase added for users who hold an open track with a passcode. The constructor sets
' up the columns and builds a map from user ID to track. The Load handler starts a worker thread
' that runs DoLoad, which fetches the tabs if the caller supplied none and then hands them to
' DisplayCheckInsProc. That routine downloads photos, builds the rows and passes each change to
' the form's thread through InvokeOnForm. The form closes with OK for a chosen row, Cancel, or Yes
' for a manual check-in.
Imports EposDatabase
Imports CustomControl
Imports EposWebComms
Imports System.Threading
Public Class frmListPepperCheckins

    ''' <summary>
    ''' When true, DisplayCheckInsProc clears the selection after the rows are added; the
    ''' constructor sets it to true.
    ''' </summary>
    Private m_bDontSelectFirstItem As Boolean
    ''' <summary>
    ''' Tabs result either passed to the constructor or fetched by DoLoad; when one is already
    ''' present, no service call is made.
    ''' </summary>
    Private m_objServericeResult As cPepperRequests.cGetPepperTabsResult = Nothing
    ''' <summary>
    ''' Maps each user ID string to its cTrackMasterRec; if it holds any entries, columns 3 to 5 are
    ''' added and filled.
    ''' </summary>
    Private m_arrPinCodeTracks As Hashtable = New Hashtable

    ''' <summary>
    ''' Adds a column to header row 1, left aligned; the width is taken from the sample string.
    ''' </summary>
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText)
    End Sub

    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, eAlign, szHeaderText)
    End Sub

    ' Adds a column to the given row of the header
    Public Sub AddCol2(ByVal iColNo As Integer, ByVal iRowNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, iRowNo, szWidthChars, eAlign, szHeaderText)
    End Sub

    ' Works out ideal col widths
    Public Sub AutoSetColWidths()
        RoundedListview1.AutoSetColWidths()
    End Sub

    Public Property DontSelectFirstItem() As Boolean
        Get
            Return m_bDontSelectFirstItem
        End Get
        Set(ByVal value As Boolean)
            m_bDontSelectFirstItem = value
        End Set
    End Property

    ' Adds an item to the list.
    Public Sub AddItem(ByVal exItem As RoundedListview.RoundedListViewItem)
        RoundedListview1.AddItem(exItem)
    End Sub

    Public Sub ItemPadding(ByVal iPad As Integer)
        RoundedListview1.ItemPadding = iPad
    End Sub

    Public Property NoRecordsText() As String
        Get
            Return RoundedListview1.NoRecordsText
        End Get
        Set(ByVal value As String)
            RoundedListview1.NoRecordsText = value
        End Set
    End Property

    Public Property ShowOkCancelKeys() As Boolean
        Get
            Return RoundedListview1.ShowOkCancelKeys
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowOkCancelKeys = value
        End Set
    End Property

    Public Property ShowHeaders() As Boolean
        Get
            Return RoundedListview1.ShowHeaders
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowHeaders = value
        End Set
    End Property

    Public Sub AddFooter(ByVal objItem As RoundedListview.RoundedListViewItem)
        RoundedListview1.AddFooterItem(objItem)
    End Sub

    Public Property ShowFooters() As Boolean
        Get
            Return RoundedListview1.ShowFooters
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowFooters = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the ItemData of the selected row, which here is the cPepperCheckinRec stored by
    ''' DisplayCheckInsProc, or Nothing when no row is selected.
    ''' </summary>
    Public Function SelectedItem() As Object

        Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem IsNot Nothing Then
            Return objItem.ItemData
        Else
            Return Nothing
        End If
    End Function

    Public Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem

        End Get
        Set(ByVal value As CustomControl.RoundedListview.RoundedListViewItem)
            RoundedListview1.SelectItemFromItem(value)
        End Set
    End Property

    Public Sub SortCol(ByVal iCol As Integer, ByVal eOrder As RoundedListview.RoundedListViewItem.eSortOrder)
        RoundedListview1.Sort(iCol, eOrder)
    End Sub

    ''' <summary>
    ''' Switching to multi-toggle mode also disables double click, so OnItemDoubleClicked no longer
    ''' closes the form.
    ''' </summary>
    Public Sub SetToggleCol(ByVal iCol As Integer, ByVal szToggleOn As String, ByVal szToggleOff As String)
        RoundedListview1.SetToggleCol(iCol, szToggleOn, szToggleOff)
        RoundedListview1.MultiToggleMode = True
        RoundedListview1.DisableDoubleClick = True
    End Sub

    Public ReadOnly Property SelectedItems() As ArrayList
        Get
            Return RoundedListview1.GetSelectedToggledItems
        End Get
    End Property

    ''' <summary>
    ''' Runs on the worker thread started in the Load handler, so every list change goes through
    ''' SetNoRecordsText or InvokeOnForm.
    ''' </summary>
    Private Sub DoLoad()


        If m_objServericeResult Is Nothing Then


            SetNoRecordsText("Please Wait...")
            ShowWaitCursor(True)

            ' The Pepper interface settings supply the URL, credentials, location and timeout for
            ' the request object.
            Dim objInterface As cInterfaces.cPepperInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath), cInterfaces.cPepperInterface)
            Dim objServiceHandler As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, _
                                                         objInterface.URL, objInterface.ApplicationID, objInterface.APIToken, objInterface.LocationID, _
                                                         objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)


            m_objServericeResult = objServiceHandler.GetPepperTabs(cLog.eLogType.eSync)

            ' A Nothing result means the request failed, so the handler's last exception text is
            ' shown instead of the list.
            If m_objServericeResult Is Nothing Then
                SetNoRecordsText("Error: " & objServiceHandler.LastException)
            End If

            ' The handler is disposed whether or not the request succeeded.
            objServiceHandler.Dispose()
            objServiceHandler = Nothing
            ShowWaitCursor(False)

        End If


        ' A returned result can still carry an error flag, and in that case its message replaces
        ' the list.
        If m_objServericeResult IsNot Nothing Then
            If m_objServericeResult.m_bError = False Then

                DisplayCheckInsProc(m_objServericeResult)

            Else
                SetNoRecordsText(m_objServericeResult.m_szError)
            End If
        End If
    End Sub


    Public Sub New(ByVal objServericeResult As cPepperRequests.cGetPepperTabsResult, collTracksList As Collection, ByVal objInterface As cInterfaces.cPepperInterface)
        InitializeComponent()
        ' The Add New button is shown only when an interface is given and its manual check-in flag
        ' is set.
        If objInterface IsNot Nothing Then
            If objInterface.PepperFlag(cInterfaces.cPepperInterface.eNumPepperFlags.eManualCheckInButtonEnabled) Then
                'Manual Checkin!
                WantAddNewButton = True
                AddNewButtonText = cUsrTxt.Txt("Manual Checkin")
            Else
                WantAddNewButton = False

            End If
        Else
            WantAddNewButton = False
        End If
        m_objServericeResult = objServericeResult
        ' The dialog closes by itself after the configured number of seconds.
        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, 600, StringAlignment.Near, "")

        If gblOptions.cThisECR IsNot Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisabledBeeps)
        End If
        RoundedListview1.ItemPadding = 10

        Me.NoRecordsText = cUsrTxt.Txt("No Customers Checked In")
        Me.Title = cUsrTxt.Txt("Select Pepper Customer")
        ShowHeaders = True 'Draw Headers.


        'Set up headers
        AddCol(1, "XXXXXXXXXXXXXX", cUsrTxt.Txt("Photo"), StringAlignment.Center)

        AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Name"), StringAlignment.Near)
        ItemPadding(50)
        DontSelectFirstItem = True

        ' See if we have Pin code passwords!!
        If collTracksList IsNot Nothing Then
            Dim objRec As cTrackMasterRec
            Dim iTotalRecs As Integer = collTracksList.Count
            Dim iCount As Integer = 1
            ' The Collection is 1-based, so the loop runs from 1 to Count inclusive.
            If iTotalRecs > 0 Then
                Do Until iCount > iTotalRecs
                    objRec = CType(collTracksList.Item(iCount), cTrackMasterRec)

                    If objRec IsNot Nothing Then
                        ' Only open tracks that have a passcode or passphrase and a user ID list
                        ' are mapped. When two tracks list the same user ID, the first one in the
                        ' collection is kept, because later duplicates are skipped.
                        If objRec.ValidOpenTrack AndAlso objRec.HasPasscodeorPassphrase AndAlso objRec.USERIDS IsNot Nothing Then
                            For Each UserID As String In objRec.USERIDS
                                If Not m_arrPinCodeTracks.ContainsKey(UserID) Then
                                    m_arrPinCodeTracks.Add(UserID, objRec)
                                End If
                            Next
                        End If
                    End If

                    iCount = iCount + 1
                Loop
            End If
        End If


        ' The pin code columns appear only when at least one track qualified, so a list with no
        ' such tracks shows just photo and name.
        If m_arrPinCodeTracks.Count > 0 Then
            AddCol(3, "XXXXXXXXX", cUsrTxt.Txt("OrderID"), StringAlignment.Near)
            AddCol(4, "PinCodeX", cUsrTxt.Txt("PinCode"), StringAlignment.Near)
            AddCol(5, "XXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Passphrase"), StringAlignment.Near)
        End If
    End Sub


    ''' <summary>
    ''' Runs a change of the list on the form's thread. The form may be closed and disposed
    ''' before the load thread ends; the change is then dropped.
    ''' </summary>
    Private Sub InvokeOnForm(ByVal objMethod As [Delegate], ByVal ParamArray arrArgs() As Object)
        Try
            Me.Invoke(objMethod, arrArgs)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SetNoRecordsText(ByVal szText As String)
        ' Called from the worker thread, it re-enters itself on the form's thread with the same
        ' text.
        If Me.InvokeRequired Then
            InvokeOnForm(New Action(Of String)(AddressOf SetNoRecordsText), szText)
        Else
            NoRecordsText = szText
        End If
    End Sub

    ''' <summary>
    ''' Builds one row per check-in record, with the record itself as the row's ItemData.
    ''' </summary>
    Private Sub DisplayCheckInsProc(ByVal objServericeResult As cPepperRequests.cGetPepperTabsResult)

        If objServericeResult IsNot Nothing Then
            If objServericeResult.m_arrCheckins IsNot Nothing Then

                For Each objValue As cPepperRequests.cPepperCheckinRec In objServericeResult.m_arrCheckins

                    ' Records with an empty UserId are skipped and get no row.
                    If objValue IsNot Nothing AndAlso objValue.UserId.Length > 0 Then

                        'Lets Get Any Photos!!
                        If objValue.m_arrPhotoBytes Is Nothing AndAlso objValue.m_szPhotoURL IsNot Nothing AndAlso objValue.m_szPhotoURL.Length > 0 Then
                            '/* Do a GET Request to get the membership Photo! */
                            Dim objRet As EposWebComms.cWebRequest.cWebRequestResult = New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString).DoGETRequest(objValue.m_szPhotoURL, Nothing, String.Empty, String.Empty)

                            ' Bytes are kept only when the status is not 404 and no error code is
                            ' set; otherwise the photo cell is Nothing.
                            If objRet.m_iStatusCode <> Net.HttpStatusCode.NotFound AndAlso objRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                objValue.m_arrPhotoBytes = objRet.m_arrBytes
                            End If
                        End If
                        'Add to List
                        Dim objPhoto As Image = Nothing
                        If objValue.m_arrPhotoBytes IsNot Nothing Then
                            objPhoto = cUtilities.ImageFromBytes(objValue.m_arrPhotoBytes)
                        Else
                            objPhoto = Nothing
                        End If
                        Dim objItem = New RoundedListview.RoundedListViewItem

                        objItem.ItemData = objValue
                        objItem.SetItem(1, 1, objPhoto)
                        objItem.SetItem(2, 1, objValue.FullName)
                        ' Rows for users without a mapped track get empty strings in columns 3 to
                        ' 5.
                        If m_arrPinCodeTracks.ContainsKey(objValue.UserId) Then

                            Dim objRec As cTrackMasterRec = CType(m_arrPinCodeTracks(objValue.UserId), cTrackMasterRec)
                            objItem.SetItem(3, 1, objRec.OrderID)
                            objItem.SetItem(4, 1, objRec.PassCode)
                            objItem.SetItem(5, 1, objRec.PassPhrase)
                        Else
                            objItem.SetItem(3, 1, "")
                            objItem.SetItem(4, 1, "")
                            objItem.SetItem(5, 1, "")
                        End If

                        ' Each row is added on the form's thread as soon as it is built, so rows
                        ' appear one by one while photos download.
                        InvokeOnForm(New Action(Of RoundedListview.RoundedListViewItem)(AddressOf AddItem), objItem)
                    End If
                Next

                ' Clearing the selection is sent once, after the last row has been added.
                If DontSelectFirstItem Then
                    InvokeOnForm(New Windows.Forms.MethodInvoker(AddressOf RoundedListview1.unselectAll))
                End If
            Else
                ' This message is set only when the check-in array is missing; an empty array
                ' simply adds no rows.
                SetNoRecordsText(cUsrTxt.Txt("No Customers Checked In"))
            End If
        Else
            SetNoRecordsText(cUsrTxt.Txt("No Customers Checked In"))
        End If
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        ' A double click that hits no item leaves the form open.
        If e.Item IsNot Nothing Then
            CloseForm(DialogResult.OK)
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Loading runs off the form's thread so the dialog can show "Please Wait..." while the request
    ''' and photo downloads run.
    ''' </summary>
    Private Sub frmListSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim obJThread As Thread
        obJThread = New Thread(AddressOf DoLoad)

        obJThread.Start()
    End Sub

    Public Sub SizeToCols(ByVal iColNo As Integer)
        RoundedListview1.SizeToCols(iColNo)

    End Sub

    Private Sub frmListPepperCheckins_OnAddNewPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        ' Yes tells the caller that the Manual Checkin button was pressed rather than a customer
        ' chosen.
        CloseForm(Windows.Forms.DialogResult.Yes)
    End Sub

    Private Sub frmListSelection_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub
End Class
