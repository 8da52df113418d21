' Edits the settings of one interface record, whose offset is also its eInterfaceType, on a screen
' with a fixed set of labelled text boxes, combos, a flags control and a test button. LoadRecord
' gets an interface object from cInterfaces, hands it every label/control pair in a set order,
' then lets it fill them in. SaveRecord and the OK button give the same object back the form to
' store the values. Combo changes are forwarded to it with their slot number. Enquiries on text
' boxes go to HandleEnquiry, which for some interface types fetches a list from a remote service,
' lets the user pick one entry and writes its ID into a field. Every member that reads
' m_objLoadedInterface copes with Nothing, so before a successful LoadRecord the handlers do
' nothing.
Imports CustomControl
Imports EposDatabase.cInterfaces
Imports EposDatabase.cGlobalOptions
Imports EposDatabase

Public Class frmInterfaces
    Inherits frmProgramBase

    ''' <summary>
    ''' Source of interface objects. LoadRecord asks it for the object that matches each offset it
    ''' is given.
    ''' </summary>
    Private m_rstInterfaces As New cInterfaces
    ''' <summary>
    ''' Object for the record now on screen, replaced by each LoadRecord call. It is Nothing before
    ''' the first load and whenever GetInterFace returns Nothing, and every reader checks for that
    ''' first.
    ''' </summary>
    Private m_objLoadedInterface As cInterfaces.cBaseInterfaceRec = Nothing

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Saving is left entirely to the loaded interface, which receives this form. With nothing
    ''' loaded there is nothing to store, so the method reports success.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean

        If (Not m_objLoadedInterface Is Nothing) Then
            Return m_objLoadedInterface.SaveRecord(Me)
        End If

        Return True

    End Function

    ''' <summary>
    ''' lOffset serves both as the record position and, cast to eInterfaceType, as the kind of
    ''' interface to load. The result is False when no interface object comes back, otherwise
    ''' whatever the interface's own LoadRecord returns.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        Dim bLoaded As Boolean = False

        ' Stored before anything else because HandleEnquiry later casts this same value back to
        ' eInterfaceType to choose which branch runs.
        m_lCurrentOffset = lOffset

        ' The title is set from the type even when no interface object is found for it.
        Title = GetInterfaceDesc(CType(lOffset, eInterfaceType))

        ' Overwrites any previously loaded object, so later events and saves always act on the
        ' latest record.
        m_objLoadedInterface = m_rstInterfaces.GetInterFace(CType(m_lCurrentOffset, eInterfaceType), gblOptions.szAppPath)

        ' With no object, no controls are handed over and the screen is left unfilled.
        If (Not m_objLoadedInterface Is Nothing) Then
            ' Keep this order. The interface object receives the pairs in this sequence: combo 1,
            ' text boxes 1 to 10, the test button, combos 2 to 15, then Flags1. Moving a line
            ' changes which screen control sits at each position it is handed.
            m_objLoadedInterface.AddControl(lblCombo1, comCombo1)
            m_objLoadedInterface.AddControl(lblStringVal1, txtStringVal1)
            m_objLoadedInterface.AddControl(lblStringVal2, txtStringVal2)
            m_objLoadedInterface.AddControl(lblStringVal3, txtStringVal3)
            m_objLoadedInterface.AddControl(lblStringVal4, txtStringVal4)
            m_objLoadedInterface.AddControl(lblStringVal5, txtStringVal5)
            m_objLoadedInterface.AddControl(lblStringVal6, txtStringVal6)
            m_objLoadedInterface.AddControl(lblStringVal7, txtStringVal7)
            m_objLoadedInterface.AddControl(lblStringVal8, txtStringVal8)
            m_objLoadedInterface.AddControl(lblStringVal9, txtStringVal9)
            m_objLoadedInterface.AddControl(lblStringVal10, txtStringVal10)
            ' The test button and Flags1 (below) have no caption label, so Nothing is passed in
            ' the label slot.
            m_objLoadedInterface.AddControl(Nothing, btnTest)
            m_objLoadedInterface.AddControl(lblCombo2, comCombo2)
            m_objLoadedInterface.AddControl(lblCombo3, comCombo3)
            m_objLoadedInterface.AddControl(lblCombo4, comCombo4)
            m_objLoadedInterface.AddControl(lblCombo5, comCombo5)
            m_objLoadedInterface.AddControl(lblCombo6, comCombo6)
            m_objLoadedInterface.AddControl(lblCombo7, comCombo7)
            m_objLoadedInterface.AddControl(lblCombo8, comCombo8)
            m_objLoadedInterface.AddControl(lblCombo9, comCombo9)
            m_objLoadedInterface.AddControl(lblCombo10, comCombo10)
            m_objLoadedInterface.AddControl(lblCombo11, comCombo11)
            m_objLoadedInterface.AddControl(lblCombo12, comCombo12)
            m_objLoadedInterface.AddControl(lblCombo13, comCombo13)
            m_objLoadedInterface.AddControl(lblCombo14, comCombo14)
            m_objLoadedInterface.AddControl(lblCombo15, comCombo15)

            m_objLoadedInterface.AddControl(Nothing, Flags1)

            ' Only runs after all pairs are registered, so the interface can fill every control it
            ' was given.
            bLoaded = m_objLoadedInterface.LoadRecord(Me, CType(lOffset, eInterfaceType))

        End If

        Return bLoaded

    End Function

    ''' <summary>
    ''' Shows an OK-only message box that closes itself after a timeout of 10 by choosing its first
    ''' button. It is disposed straight after, because a form shown with ShowDialog is not disposed
    ''' when it closes.
    ''' </summary>
    Private Sub ShowMessage(szPrompt As String, szMsg As String)

        Dim frmM As New frmMsgBox(szPrompt, szMsg)

        frmM.initOK()
        frmM.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
        frmM.ShowDialog()
        frmM.Dispose()

    End Sub

    ''' <summary>
    ''' Tries one web socket connection for the chosen service and reports the outcome in a box
    ''' titled with the service label. Two URLs are built from the same path: one carries the token
    ''' and terminal query and is used to connect, and a bare one is used only in the failure text.
    ''' </summary>
    Private Sub TestSocket(objStockLinkInterface As cInterfaces.cStockLinkInterface, urlType As cInterfaces.cStockLinkInterface.UrlType)

        Dim szwebsocketURL As String = String.Empty
        ' The token is a SHA1 hash of "user:password" taken from the web service options, with a
        ' second argument passed to the hash helper. It is the first value placed in the query
        ' string below.
        Dim szToken As String = cUtilities.CreateSHA1Hash(GetOption.WebServiceUserName & ":" & GetOption.WebServicePassword, "HASH_SALT_PLACEHOLDER")
        Dim webbaseURL As String = String.Empty
        Dim szType As String = ""
        Dim szURLPath As String = ""

        ' Picks a display label and a relative path for each UrlType. EposManager and StockNetApi
        ' share the same path and differ only in the urlType that MakeUrl receives. For any other
        ' value, both strings stay empty.
        Select Case urlType

            Case cInterfaces.cStockLinkInterface.UrlType.EposManager

                szType = "Epos Manager"
                szURLPath = "PosHandler.ashx"

            Case cInterfaces.cStockLinkInterface.UrlType.OrdersApi

                szType = "Orders Api"
                szURLPath = "api/poshandler/ws"

            Case cInterfaces.cStockLinkInterface.UrlType.PosServicesApi

                szType = "PosService Api"
                szURLPath = "api/DrinksExchange/ws"

            Case cInterfaces.cStockLinkInterface.UrlType.StockNetApi

                szType = "StockNet Api"
                szURLPath = "PosHandler.ashx"

        End Select

        ' The query string built by CreateTokenParams holds the token, company and location codes,
        ' and this terminal's number, location, version, description, master flag and IP address,
        ' followed by two empty strings. MakeUrl builds the result with the "wss" scheme from
        ' FileImportServiceURL.
        szwebsocketURL = objStockLinkInterface.MakeUrl(urlType, "wss", szURLPath & "?" & cWebSocket.CreateTokenParams(szToken, GetOption.CompanyCode, GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.EcrLocation,
                                                       gblOptions.cThisECR.PosLinkVersion, gblOptions.cThisECR.Description, gblOptions.cThisECR.IsMaster, gblOptions.cThisECR.IPAddress, "", ""), GetOption.FileImportServiceURL)

        ' Same URL without the query. The failure message shows only the endpoint, without the
        ' token or terminal details.
        webbaseURL = objStockLinkInterface.MakeUrl(urlType, "wss", szURLPath, GetOption.FileImportServiceURL)

        ' If MakeUrl gives back an empty string, nothing is tried and no message appears for this
        ' service.
        If (szwebsocketURL.Length > 0) Then

            ' Every service is tried under the same "EposManager" name. Keep-alive is off and the
            ' timeout is 20, so each check is a single bounded attempt.
            Dim webSocket As New cWebSocket("EposManager")
            webSocket.ConnectionString = Trim(szwebsocketURL)
            webSocket.TimeOut = 20
            webSocket.KeepAlive = False

            ' Connect returns a result object, and only its m_bError flag decides which message is
            ' shown. Both outcomes go through ShowError with the service label as the title.
            If (webSocket.Connect(gblOptions.szAppPath, cLog.eLogType.WebSocket).m_bError = False) Then
                ShowError(szType, "Socket Connected")
            Else
                ShowError(szType, "Failed To Connect To: " & webbaseURL)
            End If

            ' The socket is closed on both paths, so each test leaves no connection open.
            webSocket.Close()

        End If

    End Sub

    ''' <summary>
    ''' Pressing OK saves through the same path as SaveRecord. Its Boolean result is not checked
    ''' here.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' The test button's check: a StockLink interface tries the web socket of each service
    ''' TestSocket knows and reports each outcome. Other interfaces have no test here.
    ''' </summary>
    Private Sub Test()
        ' TypeOf is also False when nothing is loaded, so the button then does nothing. The four
        ' checks run one after another, and each waits for its own connection attempt and message
        ' before the next begins.
        If TypeOf m_objLoadedInterface Is cInterfaces.cStockLinkInterface Then
            Dim objStockLinkInterface As cInterfaces.cStockLinkInterface = DirectCast(m_objLoadedInterface, cInterfaces.cStockLinkInterface)
            TestSocket(objStockLinkInterface, cInterfaces.cStockLinkInterface.UrlType.EposManager)
            TestSocket(objStockLinkInterface, cInterfaces.cStockLinkInterface.UrlType.OrdersApi)
            TestSocket(objStockLinkInterface, cInterfaces.cStockLinkInterface.UrlType.PosServicesApi)
            TestSocket(objStockLinkInterface, cInterfaces.cStockLinkInterface.UrlType.StockNetApi)
        End If
    End Sub

    ''' <summary>
    ''' The button is registered with the interface object in LoadRecord. Its click runs only the
    ''' form-side test.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click

        Test()

    End Sub

    ''' <summary>
    ''' Each of the fifteen combo handlers forwards the event with its own slot number, 1 to 15,
    ''' which matches the N in comComboN. The loaded interface decides what a change in that slot
    ''' means. Nothing happens when no interface is loaded.
    ''' </summary>
    Private Sub comCombo1_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo1.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 1)
        End If
    End Sub

    Private Sub comCombo2_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo2.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 2)
        End If
    End Sub

    Private Sub comCombo3_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo3.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 3)
        End If
    End Sub

    Private Sub comCombo4_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo4.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 4)
        End If
    End Sub

    Private Sub comCombo5_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo5.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 5)
        End If
    End Sub

    Private Sub comCombo6_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo6.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 6)
        End If
    End Sub

    Private Sub comCombo7_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo7.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 7)
        End If
    End Sub

    Private Sub comCombo8_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo8.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 8)
        End If
    End Sub

    Private Sub comCombo9_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo9.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 9)
        End If
    End Sub

    Private Sub comCombo10_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo10.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 10)
        End If
    End Sub

    Private Sub comCombo11_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo11.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 11)
        End If
    End Sub

    Private Sub comCombo12_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo12.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 12)
        End If
    End Sub

    Private Sub comCombo13_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo13.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 13)
        End If
    End Sub

    Private Sub comCombo14_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo14.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 14)
        End If
    End Sub

    Private Sub comCombo15_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comCombo15.SelectionChangeCommitted
        If (Not m_objLoadedInterface Is Nothing) Then
            m_objLoadedInterface.SelectionChangeCommitted(sender, e, 15)
        End If
    End Sub

    ''' <summary>
    ''' Text boxes 1 to 10 report their own position to HandleEnquiry. Only positions 5, 6, 7 and 10
    ''' lead to any action, and only for the interface types handled there.
    ''' </summary>
    Private Sub txtStringVal1_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal1.OnEnquiry
        HandleEnquiry(sender, 1)
    End Sub

    Private Sub txtStringVal2_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal2.OnEnquiry
        HandleEnquiry(sender, 2)
    End Sub

    Private Sub txtStringVal3_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal3.OnEnquiry
        HandleEnquiry(sender, 3)
    End Sub

    Private Sub txtStringVal4_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal4.OnEnquiry
        HandleEnquiry(sender, 4)
    End Sub

    Private Sub txtStringVal5_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal5.OnEnquiry
        HandleEnquiry(sender, 5)
    End Sub

    Private Sub txtStringVal6_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal6.OnEnquiry
        HandleEnquiry(sender, 6)
    End Sub

    Private Sub txtStringVal7_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal7.OnEnquiry
        HandleEnquiry(sender, 7)
    End Sub

    Private Sub txtStringVal8_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal8.OnEnquiry
        HandleEnquiry(sender, 8)
    End Sub

    Private Sub txtStringVal9_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal9.OnEnquiry
        HandleEnquiry(sender, 9)
    End Sub

    Private Sub txtStringVal10_OnEnquiry(sender As Object, e As EventArgs) Handles txtStringVal10.OnEnquiry
        HandleEnquiry(sender, 10)
    End Sub

    ''' <summary>
    ''' Enquiry lookup for the current interface type. The loaded object is cast to that type's
    ''' class, MapValues is called before any property such as .URL is read, and a request client is
    ''' built from those values. The client fetches a list, which is shown in a frmListSelection. If
    ''' the user confirms, the chosen ID is written into a field's control and a message says the
    ''' screen must still be saved, because nothing is stored until SaveRecord runs. An error result
    ''' is shown with its m_szError text. A missing or empty list shows a message in some branches
    ''' and nothing in others.
    ''' </summary>
    Private Sub HandleEnquiry(sender As Object, iPos As Integer)

        ' The type comes from the offset stored by LoadRecord, not from the class of the loaded
        ' object, so the cast in each branch assumes the two match.
        Dim IType As eInterfaceType = CType(m_lCurrentOffset, eInterfaceType)

        If (Not m_objLoadedInterface Is Nothing) Then

            Select Case IType

                ' Acts only when the rooms system is enumRoomsSystem.Mews and the enquiry came
                ' from text box 10. Other rooms systems and positions fall through without any
                ' action.
                Case eInterfaceType.MEWS

                    With CType(m_objLoadedInterface, cOLDRoomsInterface)

                        .MapValues()

                        Select Case .RoomsSystem
                            Case cInterfaces.cOLDRoomsInterface.enumRoomsSystem.Mews

                                Select Case iPos
                                    Case 10

                                        ' Besides the interface's own URL, timeout and
                                        ' credentials, the client takes the terminal, app path,
                                        ' two global logging flags, the location code and the
                                        ' version string.
                                        Dim mews As New cMewsRequests(gblOptions.cThisECR, gblOptions.szAppPath, .URL, .TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechLogUserNames), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechLogPasswords), .UserName, .Password, GetOption.LocationCode, gblOptions.szVersionString)
                                        Dim resultGetServices As cMewsRequests.cGetServicesResult = mews.GetServices()
                                        ' A successful call that returns no records, or Nothing,
                                        ' shows no dialog and no message.
                                        If (resultGetServices.m_bError = False) Then

                                            If (Not resultGetServices.m_arrRecords Is Nothing) AndAlso (resultGetServices.m_arrRecords.Length > 0) Then
                                                Dim frmL As New frmListSelection()
                                                Dim item As CustomControl.RoundedListview.RoundedListViewItem

                                                frmL.Title = cUsrTxt.Txt("Select Service ID")
                                                frmL.AddCol(1, "XXXXXXXXXXXXXXXXXXXXX", "ID")
                                                frmL.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")

                                                ' Each record is stored as ItemData. The cast after
                                                ' the dialog relies on SelectedItem returning that
                                                ' same record object.
                                                For Each record In resultGetServices.m_arrRecords
                                                    item = New CustomControl.RoundedListview.RoundedListViewItem
                                                    item.ItemData = record
                                                    item.SetItem(1, 1, record.m_szId)
                                                    item.SetItem(2, 1, record.m_szName)
                                                    frmL.AddItem(item)
                                                Next

                                                ' Opened modal, owned by this form. DialogResult is
                                                ' read only after it closes.
                                                frmL.ShowDialog(Me)

                                                If (frmL.DialogResult = Windows.Forms.DialogResult.OK) Then
                                                    Dim record As cMewsRequests.cServiceRecord = CType(frmL.SelectedItem, cMewsRequests.cServiceRecord)

                                                    ' The ID goes into field definition 25, a fixed
                                                    ' number unrelated to iPos 10. Only the screen
                                                    ' control changes here.
                                                    .GetFieldDef(25).m_objControl.TextValue = record.m_szId
                                                    ShowMessage("Mews", "Service ID Has Been Set Now Save The Screen To Commit")

                                                End If

                                                ' The list form is disposed whether or not a record
                                                ' was chosen.
                                                frmL.Dispose()
                                                frmL = Nothing

                                            End If

                                        Else
                                            ShowError("Huggg", "Failed To Get ClientID List " & resultGetServices.m_szError)
                                        End If


                                End Select

                        End Select

                    End With

                ' The client is created before iPos is checked, so it is built for every enquiry
                ' on this type but only used for position 5. It is disposed after the Select
                ' whatever the position.
                Case eInterfaceType.HUGGG

                    With CType(m_objLoadedInterface, cHugggInterface)

                        .MapValues()

                        ' Takes the interface's URL, timeout, client ID and secret, location ID
                        ' and user credentials, plus the terminal, app path, location and company
                        ' codes and the version string.
                        Dim huggg As New cHugggRequests(gblOptions.cThisECR, gblOptions.szAppPath, .URL, .TimeOut, GetOption.LocationCode, GetOption.CompanyCode, .ClientID, .ClientSecret, .LocationID, .UserName, .Password, gblOptions.szVersionString)

                        Select Case iPos

                            Case 5

                                Dim resultGetLocations As cHugggRequests.cGetLocationsResult = huggg.GetLocations()
                                If (resultGetLocations.m_bError = False) Then

                                    ' A successful result with a missing or empty location list
                                    ' shows nothing.
                                    If (Not resultGetLocations.m_arrLocations Is Nothing) AndAlso (resultGetLocations.m_arrLocations.Length > 0) Then
                                        Dim frmL As New frmListSelection()
                                        Dim item As CustomControl.RoundedListview.RoundedListViewItem

                                        frmL.Title = cUsrTxt.Txt("Select Location ID")
                                        frmL.AddCol(1, "XXXXXXXXXXXXXXXXXXXXX", "ID")
                                        frmL.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")

                                        For Each record In resultGetLocations.m_arrLocations
                                            item = New CustomControl.RoundedListview.RoundedListViewItem
                                            item.ItemData = record
                                            item.SetItem(1, 1, record.m_szID)
                                            item.SetItem(2, 1, record.m_szDescription)
                                            frmL.AddItem(item)
                                        Next

                                        frmL.ShowDialog(Me)

                                        If (frmL.DialogResult = Windows.Forms.DialogResult.OK) Then
                                            Dim record As cHugggRequests.cHuggLocation = CType(frmL.SelectedItem, cHugggRequests.cHuggLocation)

                                            ' Field 5 here is the same number as the enquiry
                                            ' position.
                                            .GetFieldDef(5).m_objControl.TextValue = record.m_szID
                                            ShowMessage("Huggg", "Location ID Has Been Set Now Save The Screen To Commit")

                                        End If

                                        frmL.Dispose()
                                        frmL = Nothing

                                    End If

                                Else
                                    ShowError("Huggg", "Failed To Get ClientID List " & resultGetLocations.m_szError)
                                End If

                        End Select

                        huggg.Dispose()
                        huggg = Nothing

                    End With

                ' The client exists only inside Case 5 and is disposed there, on success and error
                ' paths alike.
                Case eInterfaceType.PEPPER

                    With CType(m_objLoadedInterface, cInterfaces.cPepperInterface)

                        .MapValues()

                        Select Case iPos
                            Case 5

                                ' Unlike the other clients, this one takes the terminal's number,
                                ' description and PepperTerminalCode as separate values instead of
                                ' the whole terminal object.
                                Dim pepper As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, .URL, .ApplicationID, .APIToken, .LocationID, .TimeOut, GetOption.LocationCode, GetOption.CompanyCode, gblOptions.szVersionString)

                                ' Called with an empty string as its argument.
                                Dim resultGetLocations As cPepperRequests.cGetLocationsResult = pepper.GetLocations(String.Empty)
                                If (resultGetLocations.m_bError = False) Then

                                    ' A missing array shows "No Locations". An empty array shows
                                    ' nothing, since the inner check just skips the dialog.
                                    If (resultGetLocations.m_arrLocations IsNot Nothing) Then
                                        If (resultGetLocations.m_arrLocations.Length > 0) Then
                                            Dim frmL As New frmListSelection()
                                            Dim item As CustomControl.RoundedListview.RoundedListViewItem

                                            frmL.Title = cUsrTxt.Txt("Select Location ID")
                                            frmL.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", "ID")
                                            frmL.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")

                                            For Each record In resultGetLocations.m_arrLocations
                                                item = New CustomControl.RoundedListview.RoundedListViewItem
                                                item.ItemData = record
                                                item.SetItem(1, 1, record.m_szLocation)
                                                item.SetItem(2, 1, record.m_szDescription)
                                                frmL.AddItem(item)
                                            Next

                                            frmL.ShowDialog(Me)

                                            If (frmL.DialogResult = Windows.Forms.DialogResult.OK) Then
                                                Dim record As cPepperRequests.cPepperLocation = CType(frmL.SelectedItem, cPepperRequests.cPepperLocation)

                                                ' Written one field past the enquiry: an enquiry
                                                ' from text box 5 sets field definition 6.
                                                .GetFieldDef(iPos + 1).m_objControl.TextValue = record.m_szLocation
                                                ShowMessage("Pepper", "Location ID Has Been Set Now Save The Screen To Commit")

                                            End If

                                            frmL.Dispose()
                                            frmL = Nothing

                                        End If

                                    Else
                                        ShowError("Pepper", "No Locations")
                                    End If

                                Else
                                    ShowError("Pepper", resultGetLocations.m_szError)
                                End If

                                pepper.Dispose()
                                pepper = Nothing

                        End Select

                    End With

                ' Positions 5 and 7 each build their own client with identical arguments and
                ' dispose it at the end of their own case.
                Case eInterfaceType.ATREEMO

                    With CType(m_objLoadedInterface, cInterfaces.cAtreeMoInterface)

                        .MapValues()

                        Select Case iPos
                            Case 5

                                Dim atreemo As New cAtreemoRequests(gblOptions.cThisECR, gblOptions.szAppPath, .URL, .TimeOut, GetOption.LocationCode, GetOption.CompanyCode, .UserName, .Password, gblOptions.szVersionString, .LocationID)
                                Dim resultGetLocations As cAtreemoRequests.cGetLocationsResult = atreemo.GetLocations()
                                If (resultGetLocations.m_bError = False) Then

                                    If (Not resultGetLocations.m_arrLocations Is Nothing) Then
                                        ' Count is used here, while the other branches use Length.
                                        If (resultGetLocations.m_arrLocations.Count > 0) Then
                                            Dim frmL As New frmListSelection()
                                            Dim item As CustomControl.RoundedListview.RoundedListViewItem

                                            frmL.Title = cUsrTxt.Txt("Select Location")
                                            frmL.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", "ID")
                                            frmL.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")

                                            For Each record In resultGetLocations.m_arrLocations
                                                item = New CustomControl.RoundedListview.RoundedListViewItem
                                                item.ItemData = record
                                                item.SetItem(1, 1, record.m_szLocationID)
                                                item.SetItem(2, 1, record.m_szLocationName)
                                                frmL.AddItem(item)
                                            Next

                                            frmL.ShowDialog(Me)

                                            If (frmL.DialogResult = Windows.Forms.DialogResult.OK) Then
                                                Dim record As cAtreemoRequests.cLocationRec = CType(frmL.SelectedItem, cAtreemoRequests.cLocationRec)

                                                ' The location ID from the enquiry on text box 5
                                                ' goes into field 5.
                                                .GetFieldDef(5).m_objControl.TextValue = record.m_szLocationID
                                                ShowMessage("Atreemo", "Location ID Has Been Set Now Save The Screen To Commit")

                                            End If

                                            frmL.Dispose()

                                        End If

                                    Else
                                        ShowError("Atreemo", "No Locations")
                                    End If

                                Else
                                    ShowError("Atreemo", resultGetLocations.m_szError)
                                End If

                                atreemo.Dispose()

                            Case 7

                                Dim atreemo As New cAtreemoRequests(gblOptions.cThisECR, gblOptions.szAppPath, .URL, .TimeOut, GetOption.LocationCode, GetOption.CompanyCode, .UserName, .Password, gblOptions.szVersionString, .LocationID)
                                ' Same flow as the location lookup, but over brands.
                                Dim resultGetBrands As cAtreemoRequests.cGetBrandsResult = atreemo.GetBrands()
                                If (resultGetBrands.m_bError = False) Then

                                    If (Not resultGetBrands.m_arrBrands Is Nothing) Then
                                        If (resultGetBrands.m_arrBrands.Count > 0) Then
                                            Dim frmL As New frmListSelection()
                                            Dim item As CustomControl.RoundedListview.RoundedListViewItem

                                            frmL.Title = cUsrTxt.Txt("Select Brand")
                                            frmL.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", "ID")
                                            frmL.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")

                                            For Each record In resultGetBrands.m_arrBrands
                                                item = New CustomControl.RoundedListview.RoundedListViewItem
                                                item.ItemData = record
                                                item.SetItem(1, 1, record.BrandID)
                                                item.SetItem(2, 1, record.BrandName)
                                                frmL.AddItem(item)
                                            Next

                                            frmL.ShowDialog(Me)

                                            If (frmL.DialogResult = Windows.Forms.DialogResult.OK) Then
                                                Dim record As cAtreemoRequests.cBrandRec = CType(frmL.SelectedItem, cAtreemoRequests.cBrandRec)

                                                ' BrandID is converted with CStr before being placed
                                                ' in the text control. An enquiry from text box 7
                                                ' fills field definition 8.
                                                .GetFieldDef(8).m_objControl.TextValue = CStr(record.BrandID)
                                                ShowMessage("Atreemo", "Brand ID Has Been Set Now Save The Screen To Commit")

                                            End If

                                            frmL.Dispose()

                                        End If

                                    Else
                                        ShowError("Atreemo", "No Brands")
                                    End If

                                Else
                                    ShowError("Atreemo", resultGetBrands.m_szError)
                                End If

                                atreemo.Dispose()

                        End Select

                    End With

                ' Success here is read from m_bSuccess being True, whereas the other services'
                ' results signal failure through m_bError.
                Case eInterfaceType.PLAYTECH_NEON

                    With CType(m_objLoadedInterface, cPlaytechNeonInterface)

                        .MapValues()

                        Select Case iPos

                            Case 5 'ITEM POSTING CODE FIELD SELECT

                                Dim playtech As New PosLink.cPlaytechNeonRequests(gblOptions.cThisECR, gblOptions.szAppPath, .URL, .TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechLogUserNames), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechLogPasswords), .UserName, .Password, GetOption.LocationCode, .CasinoID)
                                Dim res As cPlaytechNeonRequests.cGetHospitalityItemsResult = playtech.GetHospitalityItems()
                                If (res.m_bSuccess = True) Then
                                    If res.Items IsNot Nothing Then
                                        If (res.Items.Length > 0) Then
                                            Dim frmL As New frmListSelection

                                            frmL.Title = cUsrTxt.Txt("Select Item Posting Code")
                                            frmL.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", "ID")
                                            frmL.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                                            Dim item As CustomControl.RoundedListview.RoundedListViewItem
                                            For Each cas In res.Items
                                                ' Only items whose bFixedPrice is False are listed.
                                                ' If every item is fixed price, the dialog opens
                                                ' with an empty list.
                                                If (cas.bFixedPrice = False) Then
                                                    item = New CustomControl.RoundedListview.RoundedListViewItem
                                                    item.ItemData = cas
                                                    item.SetItem(1, 1, cas.lId)
                                                    item.SetItem(2, 1, cas.szName)
                                                    frmL.AddItem(item)
                                                End If
                                            Next

                                            frmL.ShowDialog(Me)

                                            If frmL.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                                ' The selected object is assigned straight to the
                                                ' item type, and its numeric lId is written as text
                                                ' into the field at iPos (field 5).
                                                Dim item2 As cPlaytechNeonRequests.cHospitalityItemData = frmL.SelectedItem
                                                .GetFieldDef(iPos).m_objControl.TextValue = CStr(item2.lId)
                                                ShowMessage("Playtech Neon", "Item Posting Code Has Been Set Now Save The Screen To Commit")

                                            End If

                                            frmL.Dispose()
                                        End If
                                    Else
                                        ShowError("Playtech Neon", "No Hospitality Items")
                                    End If
                                Else
                                    ShowError("Playtech Neon", res.m_szError)
                                End If

                                playtech.Dispose()

                            ' Casino lookup. All casinos are listed without filtering, and the
                            ' chosen ID is written into field 6, the enquiry's own position.
                            Case 6

                                Dim neon As New PosLink.cPlaytechNeonRequests(gblOptions.cThisECR, gblOptions.szAppPath, .URL, .TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechLogUserNames), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechLogPasswords), .UserName, .Password, GetOption.LocationCode, .CasinoID)
                                Dim res2 As cPlaytechNeonRequests.cGetCasinoResult = neon.GetCasinos()
                                If (res2.m_bSuccess = True) Then
                                    If res2.Items IsNot Nothing Then
                                        If (res2.Items.Length > 0) Then
                                            Dim frmL As New frmListSelection

                                            frmL.Title = cUsrTxt.Txt("Select Casino")
                                            frmL.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", "ID")
                                            frmL.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                                            Dim item As CustomControl.RoundedListview.RoundedListViewItem
                                            For Each cas In res2.Items
                                                item = New CustomControl.RoundedListview.RoundedListViewItem
                                                item.ItemData = cas
                                                item.SetItem(1, 1, cas.lId)
                                                item.SetItem(2, 1, cas.szName)
                                                frmL.AddItem(item)
                                            Next

                                            frmL.ShowDialog(Me)

                                            If frmL.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                                Dim item2 As cPlaytechNeonRequests.cCasinoData = frmL.SelectedItem
                                                .GetFieldDef(iPos).m_objControl.TextValue = CStr(item2.lId)
                                                ShowMessage("Playtech Neon", "Casino ID Has Been Set Now Save The Screen To Commit")

                                            End If

                                            frmL.Dispose()
                                        End If
                                    Else
                                        ShowError("Playtech Neon", "No Casinos")
                                    End If
                                Else
                                    ShowError("Playtech Neon", res2.m_szError)
                                End If

                                ' Disposed on every path through this case, including errors and
                                ' empty lists.
                                neon.Dispose()

                        End Select

                    End With

            End Select

        End If

    End Sub

End Class
