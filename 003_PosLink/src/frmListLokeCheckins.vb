' Shows the customers checked in through the Loke service in a popup list so the operator can pick
' one. The constructor may be given a customer result that has already been fetched. On Load a
' background thread runs DoLoad, which calls the service only when no result was given, then
' passes the result to DisplayCheckInsProc. DisplayCheckInsProc builds one row per customer,
' downloading missing photos, and hands each row to the form's thread through InvokeOnForm. After
' the dialog closes with OK, the caller reads the chosen cCustomerRec through SelectedItem; most
' other public members simply forward to RoundedListview1.
Imports System.Drawing.Drawing2D
Imports EposDatabase
Imports EposDatabase.cTranTypeRec


Public Class frmListLokeCheckins
    Inherits frmPopupBase

    ''' <summary>
    ''' The width is given as a sample string such as "XXXXXXXX" rather than a number, and this
    ''' overload always puts the column on row 1 and left-aligns it.
    ''' </summary>
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText)
    End Sub

    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, eAlign, szHeaderText)
    End Sub

    ''' <summary>
    ''' Same as the AddCol overloads, but the caller picks the row number that the other overloads
    ''' fix at 1.
    ''' </summary>
    Public Sub AddCol2(ByVal iColNo As Integer, ByVal iRowNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, iRowNo, szWidthChars, eAlign, szHeaderText)
    End Sub

    Public Sub AutoSetColWidths()
        RoundedListview1.AutoSetColWidths()
    End Sub

    ''' <summary>
    ''' When True, DisplayCheckInsProc clears the selection after all rows are added; the
    ''' constructor sets it to True.
    ''' </summary>
    Private m_bDontSelectFirstItem As Boolean
    Public Property DontSelectFirstItem() As Boolean
        Get
            Return (m_bDontSelectFirstItem)
        End Get
        Set(ByVal value As Boolean)
            m_bDontSelectFirstItem = value
        End Set
    End Property

    Public Sub AddItem(ByVal exItem As CustomControl.RoundedListview.RoundedListViewItem)
        RoundedListview1.AddItem(exItem)
    End Sub

    Public Sub ItemPadding(ByVal iPad As Integer)

        RoundedListview1.ItemPadding = iPad

    End Sub

    Public Property NoRecordsText() As String
        Get
            Return (RoundedListview1.NoRecordsText)
        End Get
        Set(ByVal value As String)
            RoundedListview1.NoRecordsText = value
        End Set
    End Property

    Public Property ShowOkCancelKeys() As Boolean
        Get
            Return (RoundedListview1.ShowOkCancelKeys)
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowOkCancelKeys = value
        End Set
    End Property

    Public Property ShowHeaders() As Boolean
        Get
            Return (RoundedListview1.ShowHeaders)
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowHeaders = value
        End Set
    End Property

    Public Sub AddFooter(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        RoundedListview1.AddFooterItem(objItem)
    End Sub

    Public Property ShowFooters() As Boolean
        Get
            Return (RoundedListview1.ShowFooters)
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowFooters = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the ItemData of the selected row, which for this form is the cCustomerRec attached
    ''' in DisplayCheckInsProc, or Nothing when no row is selected.
    ''' </summary>
    Public Function SelectedItem() As Object

        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem()

        If objItem IsNot Nothing Then
            Return objItem.ItemData
        Else
            Return Nothing
        End If

    End Function

    Public Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem()
        End Get
        Set(ByVal value As CustomControl.RoundedListview.RoundedListViewItem)
            ' Selects the list row that matches the given item instead of storing anything on the
            ' form.
            RoundedListview1.SelectItemFromItem(value)
        End Set
    End Property

    Public Sub SortCol(ByVal iCol As Integer, ByVal eOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder)
        RoundedListview1.Sort(iCol, eOrder)
    End Sub

    ''' <summary>
    ''' Besides registering the toggle texts, this switches the list to multi-toggle mode and turns
    ''' off double-click, so picks are made by toggling rows and read back through SelectedItems.
    ''' </summary>
    Public Sub SetToggleCol(ByVal iCol As Integer, ByVal szToggleOn As String, _
                            ByVal szToggleOff As String)
        RoundedListview1.SetToggleCol(iCol, szToggleOn, szToggleOff)
        RoundedListview1.MultiToggleMode = True : RoundedListview1.DisableDoubleClick = True
    End Sub

    Public ReadOnly Property SelectedItems() As System.Collections.ArrayList
        Get
            Return RoundedListview1.GetSelectedToggledItems()
        End Get
    End Property


    ''' <summary>
    ''' Holds the customer result. The constructor sets it when the caller already has one, and
    ''' otherwise DoLoad fills it; once it is set, DoLoad skips the service call.
    ''' </summary>
    Private m_objServericeResult As cLokeRequests.cGetCustomersResult = Nothing

    ''' <summary>
    ''' Runs on the background thread started in Load, so the blocking service call does not freeze
    ''' the form. On error the list ends up showing the bare error message, because the branch
    ''' further down overwrites the "Error: " text set here.
    ''' </summary>
    Private Sub DoLoad()

        If m_objServericeResult Is Nothing Then

            SetNoRecordsText("Please Wait...")
            ShowWaitCursor(True)

            ' The Loke interface settings supply the URL, API key and timeout for the request.
            Dim _objNeonInterface As cInterfaces.cLokeInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.LokeService, gblOptions.szAppPath)
            Dim _objLokeRequest As cLokeRequests = New cLokeRequests(gblOptions.cThisECR,
                                                                                     gblOptions.szAppPath,
                                                                                     _objNeonInterface.URL,
                                                                                     _objNeonInterface.APIKey,
                                                                                     _objNeonInterface.TimeOut,
                                                                                     cGlobalOptions.GetOption.LocationCode,
                                                                                     cGlobalOptions.GetOption.CompanyCode,
                                                                                     gblOptions.szVersionString)

            m_objServericeResult = _objLokeRequest.GetCustomers()
            If m_objServericeResult.m_bError Then
                SetNoRecordsText("Error: " & m_objServericeResult.m_szError)
            End If

            ' The request object is disposed straight after the call; the result stays in the
            ' field for display.
            _objLokeRequest.Dispose() : _objLokeRequest = Nothing

            ShowWaitCursor(False)

        End If

        ' Reached for both a cached and a freshly fetched result, so a result passed to the
        ' constructor is displayed without any network call.
        If m_objServericeResult IsNot Nothing Then
            If Not m_objServericeResult.m_bError Then
                DisplayCheckInsProc(m_objServericeResult)
            Else
                SetNoRecordsText(m_objServericeResult.m_szError)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A Nothing result makes the load thread fetch the customers itself.
    ''' </summary>
    Public Sub New(ByVal objServericeResult As cLokeRequests.cGetCustomersResult,
                   ByVal objInterface As cInterfaces.cLokeInterface)
        MyBase.New()

        InitializeComponent()

        WantAddNewButton = False

        m_objServericeResult = objServericeResult

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        If gblOptions.cThisECR IsNot Nothing Then
            ' The beep setting comes from the terminal record only when one is configured.
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableEmpBeeps)
        End If

        RoundedListview1.ItemPadding = 10

        Me.NoRecordsText = cUsrTxt.Txt("No Customers Checked In")

        Title = cUsrTxt.Txt("Select Loke Customer")
        ShowHeaders = True
        ' Column numbers 1 to 4 must match the SetItem column numbers used in DisplayCheckInsProc.
        AddCol(1, "XXXXXXXXXXXXXX", cUsrTxt.Txt("Photo"), StringAlignment.Center)
        AddCol(2, "XXXXXXXX", cUsrTxt.Txt("CheckIn No"), StringAlignment.Center)
        AddCol(3, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Name"), StringAlignment.Near)
        AddCol(4, "XXX:XX", cUsrTxt.Txt("CheckIn Time"))
        ' This padding of 50 replaces the 10 set earlier in the constructor.
        ItemPadding(50)
        DontSelectFirstItem = True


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

    ''' <summary>
    ''' Can be called from any thread. From the load thread it calls itself again on the form's
    ''' thread, where InvokeRequired is False and the property is set directly.
    ''' </summary>
    Private Sub SetNoRecordsText(ByVal szText As String)
        If Me.InvokeRequired Then
            InvokeOnForm(New Action(Of String)(AddressOf SetNoRecordsText), szText)
        Else
            NoRecordsText = szText
        End If
    End Sub

    ''' <summary>
    ''' Runs on the load thread. Entries that are Nothing or have an empty customer id are skipped.
    ''' A photo is downloaded only when no bytes are held and the URL is non-empty. The bytes are
    ''' stored back on the record, so showing the same result object again reuses them.
    ''' </summary>
    Private Sub DisplayCheckInsProc(ByVal objServericeResult As cLokeRequests.cGetCustomersResult)

        If objServericeResult IsNot Nothing Then
            If objServericeResult.m_arrCustomers IsNot Nothing Then
                Dim objNewItem As CustomControl.RoundedListview.RoundedListViewItem
                Dim objcloudResult As EposWebComms.cWebRequest.cWebRequestResult

                For Each objCheckIn As cLokeRequests.cCustomerRec In objServericeResult.m_arrCustomers
                    If objCheckIn IsNot Nothing Then
                        If objCheckIn.m_szCustomerId.Length > 0 Then

                            If objCheckIn.m_arrPhotoBytes Is Nothing AndAlso objCheckIn.m_szPhotoURL IsNot Nothing AndAlso objCheckIn.m_szPhotoURL.Length > 0 Then
                                objcloudResult = New EposWebComms.cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString).DoGETRequest(objCheckIn.m_szPhotoURL, Nothing, String.Empty, String.Empty)
                                ' Bytes are kept only when the status is not 404 and no error code
                                ' is set; otherwise the row shows no image.
                                If objcloudResult.m_iStatusCode <> Net.HttpStatusCode.NotFound AndAlso objcloudResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                    objCheckIn.m_arrPhotoBytes = objcloudResult.m_arrBytes
                                End If
                            End If

                            Dim objImage As Image = Nothing
                            If objCheckIn.m_arrPhotoBytes IsNot Nothing Then
                                objImage = cUtilities.ImageFromBytes(objCheckIn.m_arrPhotoBytes)
                            Else
                                objImage = Nothing
                            End If
                            objNewItem = New CustomControl.RoundedListview.RoundedListViewItem
                            objNewItem.ItemData = objCheckIn
                            ' SetItem takes the column, the row and the value.
                            objNewItem.SetItem(1, 1, objImage)
                            objNewItem.SetItem(2, 1, objCheckIn.m_szcheckInNumber)
                            objNewItem.SetItem(3, 1, objCheckIn.FullName)
                            objNewItem.SetItem(4, 1, cUtilities.FormatTimeString(objCheckIn.m_dtcheckInDate, False))
                            ' Each row is handed to the form's thread as soon as it is built, so
                            ' rows appear one by one while photos are still downloading.
                            InvokeOnForm(New Action(Of CustomControl.RoundedListview.RoundedListViewItem)(AddressOf AddItem), objNewItem)
                        End If
                    End If
                Next

                If DontSelectFirstItem Then
                    InvokeOnForm(New Windows.Forms.MethodInvoker(AddressOf RoundedListview1.unselectAll))
                End If

            Else
                ' A missing customer array and a missing result both end in the same "No Customers
                ' Checked In" text.
                SetNoRecordsText(cUsrTxt.Txt("No Customers Checked In"))
            End If
        Else
            SetNoRecordsText(cUsrTxt.Txt("No Customers Checked In"))
        End If

    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed

        CloseForm(Windows.Forms.DialogResult.Cancel)

    End Sub

    ''' <summary>
    ''' OK is returned only when the double-click hit a row; the caller then reads the choice
    ''' through SelectedItem.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked

        If e.Item IsNot Nothing Then
            CloseForm(Windows.Forms.DialogResult.OK)
        End If

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed

        CloseForm(Windows.Forms.DialogResult.OK)

    End Sub


    Private Sub frmListSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Start a background thread which will do the actual loading
        Dim objThread As New Threading.Thread(AddressOf Me.DoLoad)
        objThread.Start()

    End Sub

    Public Sub SizeToCols(ByVal iColNo As Integer)
        RoundedListview1.SizeToCols(iColNo)
    End Sub

    ''' <summary>
    ''' Returning Yes lets the caller tell an add-new press apart from OK and Cancel.
    ''' </summary>
    Private Sub frmListPepperCheckins_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed

        CloseForm(Windows.Forms.DialogResult.Yes)

    End Sub

    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed

        CloseForm(Windows.Forms.DialogResult.Cancel)

    End Sub

End Class
