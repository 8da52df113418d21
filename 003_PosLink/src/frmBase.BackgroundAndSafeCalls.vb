' Gives the main form its thread-marshalled helpers, its background image handling and its licence
' prompt. Most helpers share one pattern: when called off the UI thread they wrap themselves in a
' delegate and call Invoke, so the second pass runs on the UI thread and does the real work, and
' any Invoke failure is caught and dropped. Key presses and resizes go to the cEposEngine held in
' m_ProcessKeys when one exists, and closing the form hands control to ExitApp. SafeShowSelectFile
' runs the licence dialogs on the UI thread and reports back through a SafeShowSelectFileResult
' whose fields record a cancel, an entered code, a new licence and whether it came from a file.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports SingleInstancing.SingleInstancing
Imports EposDatabase
Imports CustomControl
Imports CustomControl.CashHelper
Imports EposComms.EPosComms
Imports EposCHComms
Imports PdfDeviceComsModule

Partial Public Class frmBase
    Inherits Form
    Implements ISingleInstanceEnforcer

#Region "PRIVATE MEMBERS"
    ''' <summary>
    ''' Receives keyboard and resize input forwarded by the form's event handlers; each handler
    ''' checks it for Nothing first, so input before it is assigned is dropped.
    ''' </summary>
    Private WithEvents m_ProcessKeys As cEposEngine
    Private WithEvents m_objSrv As cWindowsService

    ''' <summary>
    ''' A message from another instance of the application brings this form to the front by
    ''' activating it, marshalled onto the UI thread because the message may arrive on another
    ''' thread.
    ''' </summary>
    Private Sub OnMessageReceived(ByVal e As MessageEventArgs) Implements ISingleInstanceEnforcer.OnMessageReceived
        'Put sub in private area to take out of interface
        SafeSetActiveForm()
    End Sub

    Private Sub OnNewInstanceCreated(ByVal e As System.EventArgs) Implements ISingleInstanceEnforcer.OnNewInstanceCreated
        'Put sub in private area to take out of interface

    End Sub
#Region "BACKGROUND IMAGES"
    
    ''' <summary>
    ''' The getter hides the stored image whenever BackImageVisible is False. The setter ignores
    ''' assignments, so the base class and designer cannot replace the image; it is read from
    ''' m_objBackImage through StoredBackImage.
    ''' </summary>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            If Me.BackImageVisible Then
                Return StoredBackImage
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Drawing.Image)
            'Intentional dummy set
        End Set
    End Property
#End Region
#End Region
#Region "FUNCTIONS"
    Public ReadOnly Property StoredBackImage() As Image
        Get
            Return m_objBackImage
        End Get
    End Property
    Public ReadOnly Property CursorState() As eCursorState
        Get
            Return m_eCusrorState
        End Get
    End Property
    Private Delegate Sub DelegateCloseSplashScreen()
    ''' <summary>
    ''' On a worker thread this re-invokes itself on the splash form's thread. There the splash is
    ''' closed, disposed and set to Nothing, so later calls find Nothing and do nothing.
    ''' </summary>
    Private Sub CloseSplashScreen()
        If m_objSplash IsNot Nothing Then
            If m_objSplash.InvokeRequired Then
                Dim MyDelegate As New DelegateCloseSplashScreen(AddressOf CloseSplashScreen)
                Try
                    ' Invoke fails if the splash window has already gone, and that case is
                    ' ignored.
                    m_objSplash.Invoke(MyDelegate)
                Catch ex As Exception
                    'Presuming already closed so do nothing
                End Try
            Else
                m_objSplash.Close()
                m_objSplash.Dispose()
                m_objSplash = Nothing
            End If
        End If
    End Sub
#End Region
#Region "PROPERTIES"
    Private Delegate Sub DelegateInvalidate()
    ''' <summary>
    ''' Invoke blocks until the UI thread has run this method again; on that pass InvokeRequired is
    ''' False and Invalidate queues a repaint.
    ''' </summary>
    Private Sub SafeInvalidate()
        If Me.InvokeRequired Then
            Dim MyDelegate As New DelegateInvalidate(AddressOf SafeInvalidate)
            Try
                Me.Invoke(MyDelegate)
            Catch ex As Exception
                'Intentional inner catch
            End Try

        Else
            Me.Invalidate()
        End If
    End Sub
    Public Property BackImageVisible() As Boolean
        Get
            Return m_bBackImageVisible
        End Get
        Set(ByVal bValue As Boolean)
            ' The repaint is requested only when the value actually changes, so setting the same
            ' value again costs nothing.
            If bValue <> m_bBackImageVisible Then
                m_bBackImageVisible = bValue
                ' The setter may be called from any thread, so the repaint goes through
                ' SafeInvalidate rather than a direct Invalidate.
                SafeInvalidate()
            End If
        End Set
    End Property


    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Exceptions thrown while the base class paints the background are caught here and not
        ' passed on to the paint cycle.
        Try
            MyBase.OnPaintBackground(e)
        Catch ex As Exception
        End Try

    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub
#End Region
#Region "DELEGATES"
    Private Delegate Sub DelegateSetActiveForm()
    Public Sub SafeSetActiveForm()
        If Me.InvokeRequired Then
            Dim MyDelegate As New DelegateSetActiveForm(AddressOf SafeSetActiveForm)
            Try
                Me.Invoke(MyDelegate)
            Catch ex As Exception

            End Try

        Else
            Try
                ' Activate is wrapped as well, so a failure to activate never leaves this method.
                Me.Activate()
            Catch ex As Exception
            End Try
        End If
    End Sub
    Private Delegate Sub DelegateSafeBringToFront()
    Public Sub SafeBringToFront()
        If Me.InvokeRequired Then
            Dim MyDelegate As New DelegateSafeBringToFront(AddressOf SafeBringToFront)
            Try
                Me.Invoke(MyDelegate)
            Catch ex As Exception

            End Try

        Else
            Try
                Me.BringToFront()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Delegate Sub DelegateCloseForm()
    ''' <summary>
    ''' Closing on the UI thread raises FormClosed, which in turn calls ExitApp.
    ''' </summary>
    Private Sub SafeCloseForm()
        If Me.InvokeRequired Then
            Dim MyDelegate As New DelegateCloseForm(AddressOf SafeCloseForm)
            Try
                Me.Invoke(MyDelegate)
            Catch ex As Exception

            End Try
        Else
            Me.Close()
        End If
    End Sub
    Private Delegate Sub DelegateDisposeCustomJournal()
    Private Sub SafeDisposeCustomJournal()
        ' Nothing is done once the journal control is Nothing. The thread test uses the journal,
        ' but the marshalled call goes through the form's Invoke.
        If CustomJournal1 IsNot Nothing Then
            If CustomJournal1.InvokeRequired Then
                Dim MyDelegate As New DelegateDisposeCustomJournal(AddressOf SafeDisposeCustomJournal)
                Try
                    Me.Invoke(MyDelegate)
                Catch ex As Exception

                End Try
            Else
                Try
                    CustomJournal1.Dispose()
                Catch ex As Exception
                End Try

            End If
        End If
    End Sub
    Private Delegate Sub DelegateDisposeStatusBars()
    Private Sub SafeDisposeStatusBars()
        ' Only StatusBar1 is tested for Nothing and for InvokeRequired, but StatusBar2 is disposed
        ' on the same pass.
        If StatusBar1 IsNot Nothing Then
            If StatusBar1.InvokeRequired Then
                Dim MyDelegate As New DelegateDisposeStatusBars(AddressOf SafeDisposeStatusBars)
                Try
                    Me.Invoke(MyDelegate)
                Catch ex As Exception

                End Try
            Else
                Try
                    StatusBar1.Dispose()
                Catch ex As Exception
                End Try
                ' Each Dispose has its own Try, so a failure disposing StatusBar1 does not stop
                ' StatusBar2 from being disposed.
                Try
                    StatusBar2.Dispose()
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Private Delegate Sub DelegateUpdatePrinterStatus(ByVal eState As enumPrinterStatus)
    ''' <summary>
    ''' Both states drive the same ePrinterError pane. OK stops it flashing and shows the OK bitmap,
    ''' Error makes it flash and shows the error bitmap, and any other value leaves the pane as it
    ''' is.
    ''' </summary>
    Private Sub UpdatePrinterStatus(ByVal eStatus As enumPrinterStatus)
        If StatusBar2.InvokeRequired Then
            Dim MyDelegate As New DelegateUpdatePrinterStatus(AddressOf UpdatePrinterStatus)
            Try
                ' The status value is passed through Invoke as the delegate's argument, so the
                ' second pass on the UI thread receives the same value.
                StatusBar2.Invoke(MyDelegate, eStatus)
            Catch ex As Exception

            End Try
        Else
            Select Case eStatus
                Case enumPrinterStatus.ePrinterOK
                    StatusBar2.SetFlashImage(StatusBarControl.eStatusTypes.ePrinterError, False)
                    Try
                        ' A failure to load or set the bitmap is ignored, and the flash state set
                        ' on the line above stays in place.
                        StatusBar2.SetPaneBitMap(StatusBarControl.eStatusTypes.ePrinterError, cImageCache.LoadResource(My.Resources.PrinterStatusOK))
                    Catch ex As Exception
                    End Try
                Case enumPrinterStatus.ePrinterError
                    StatusBar2.SetFlashImage(StatusBarControl.eStatusTypes.ePrinterError, True)
                    Try
                        StatusBar2.SetPaneBitMap(StatusBarControl.eStatusTypes.ePrinterError, cImageCache.LoadResource(My.Resources.PrinterStatusError))
                    Catch ex As Exception
                    End Try
            End Select
        End If
    End Sub

#End Region
#Region "Windows Events"
    Private Sub frmBase_ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ClientSizeChanged
        If m_ProcessKeys IsNot Nothing Then
            m_ProcessKeys.ClientSizeChanged(sender, e)
        End If
    End Sub


    Private Sub frmBase_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Closing the main form shuts the application down, with the exit type marking the main
        ' form close as the cause.
        Call ExitApp(False, eExitType.eMainFormClose, False)
    End Sub

    Private Sub frmBase_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If m_ProcessKeys IsNot Nothing Then
            ' The raw key press event is handed to the engine, which does the processing.
            m_ProcessKeys.AddKeyboardData(e)
        End If
    End Sub

#End Region
#Region "SELECT FUNCTIONS"
    Private Delegate Sub DelegateShowWaitCursor(ByVal bShowCursor As Boolean)
    ''' <summary>
    ''' Passes the flag through Invoke so ShowWaitCursor always runs on the UI thread with the
    ''' caller's value.
    ''' </summary>
    Public Sub SafeShowWaitCursor(ByVal bShowCursor As Boolean)
        If Me.InvokeRequired Then
            Dim MyDelegate As New DelegateShowWaitCursor(AddressOf SafeShowWaitCursor)
            Try
                Me.Invoke(MyDelegate, bShowCursor)
            Catch ex As Exception

            End Try
        Else
            Call ShowWaitCursor(bShowCursor)
        End If
    End Sub

    Private Delegate Function DelegateShowSelectFile(ByVal szLicenceFile As String) As SafeShowSelectFileResult
    ''' <summary>
    ''' Returns a fresh result with every field at its default when nothing is chosen. On a worker
    ''' thread the UI-thread result is returned, or the default one if Invoke fails. Button 2 sets
    ''' m_bCancel, button 3 fetches a licence by code from the web service, and button 1 copies in a
    ''' licence file.
    ''' </summary>
    Private Function SafeShowSelectFile(ByVal szLicenceFile As String) As SafeShowSelectFileResult
        Dim objResult As New SafeShowSelectFileResult
        If Me.InvokeRequired Then
            Dim MyDelegate As New DelegateShowSelectFile(AddressOf SafeShowSelectFile)
            Try
                objResult = Me.Invoke(MyDelegate, szLicenceFile)
            Catch ex As Exception

            End Try
            ' Return here so the dialogs are not shown a second time on the calling thread.
            Return objResult
        End If

        Dim MyMessage As String
        MyMessage = cUsrTxt.Txt("No Licence File Found") & vbCrLf
        MyMessage &= cUsrTxt.Txt("Call Dealer For Licence File")
        If gblOptions.objLicenceInfo IsNot Nothing Then
            ' The PC serial number is shown only when licence info has been loaded, so the user
            ' can quote it to the dealer.
            MyMessage &= vbCrLf & "PCID = " & gblOptions.objLicenceInfo.PcSerialNo
        End If
        Dim strEnv As String = cUtilities.GetLicenceURL(gblOptions.szAppPath)
        ' The environment line is added to the message only when the licence URL differs from the
        ' expected fixed value.
        If strEnv <> "licence.example" Then
            'Display alternate URL that we shouldnt be using
            MyMessage &= vbCrLf & "Env = " & strEnv
        End If
        Dim myDialog As New frmMsgBox(cUsrTxt.Txt("License"), MyMessage)
        myDialog.ButtonText(1, cUsrTxt.Txt("Load File"))
        myDialog.ButtonText(2, cUsrTxt.Txt("Quit"))
        myDialog.ButtonText(3, cUsrTxt.Txt("From Web"))
        ' A timeout of zero keeps the dialog open until a button is pressed.
        myDialog.AutoCloseTimeOut = 0
        myDialog.ShowDialog(Me)
        ' Quit sets m_bCancel and returns straight away, disposing the dialog first because the
        ' shared Dispose at the end is skipped.
        If myDialog.ButtonSelected = frmPopupBase.eButtonSelected.eButton2 Then
            myDialog.Dispose() : myDialog = Nothing
            objResult.m_bCancel = True
            Return objResult
        End If

        If myDialog.ButtonSelected = frmPopupBase.eButtonSelected.eButton3 Then
            Dim dlgEntNum As New frmEntry(cUsrTxt.Txt("Enter Number"), cMagCardConfig.eNumCardTypes.NotNumeric, 7, False, False, String.Empty)
            dlgEntNum.ShowDialog(Me)
            If dlgEntNum.DialogResult = DialogResult.OK AndAlso dlgEntNum.ReturnString.Length > 0 Then
                Try
                    ' The entered string is converted on assignment; if the conversion throws, the
                    ' code is set to zero and the web request is skipped.
                    objResult.m_lCodeEntered = dlgEntNum.ReturnString
                Catch ex As Exception
                    'bad number entered
                    objResult.m_lCodeEntered = 0
                End Try
            End If
            dlgEntNum.Dispose() : dlgEntNum = Nothing

            ' Only a positive code reaches the server, so zero from an empty entry, a cancel or a
            ' bad number ends the web path here.
            If objResult.m_lCodeEntered > 0 Then
                'Get the licence from the server
                Dim objRequest As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, _
                                                              cGlobalOptions.GetOption.LocationCode, _
                                                              cGlobalOptions.GetOption.WebServiceUserName, _
                                                              cGlobalOptions.GetOption.WebServicePassword, _
                                                              gblOptions.cThisECR, gblOptions.szAppPath, _
                                                              gblOptions.szVersionString, gblOptions.objProxyDetails)

                Dim objLicenceInfo As cEPOSFileImportRequests.GetLicenceFileResult = _
                objRequest.GetLicenceFile( _
                objResult.m_lCodeEntered, _
                gblOptions.objLicenceInfo.PcSerialNo, _
                gblOptions.cThisECR.EcrNo, _
                gblOptions.cThisECR.Description, _
                gblOptions.cThisECR.IPAddress, _
                gblOptions.szVersionString)

                ' A Nothing result means the request itself failed, and the message shows the
                ' request's LastException. An IsError result shows the server's message instead.
                ' Both errors reset the code to zero, so callers read a positive code as usable.
                If objLicenceInfo Is Nothing Then
                    'Failed
                    Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Failed to Connect"), objRequest.LastException)
                    objMsgBox.AutoCloseTimeOut = 30
                    objMsgBox.initOK()
                    objMsgBox.ShowDialog(Me)
                    objMsgBox.Dispose()
                    objResult.m_lCodeEntered = 0
                ElseIf objLicenceInfo.IsError Then
                    Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Licence Error"), objLicenceInfo.ErrorMessage)
                    objMsgBox.AutoCloseTimeOut = 30
                    objMsgBox.initOK()
                    objMsgBox.ShowDialog(Me)
                    objMsgBox.Dispose()
                    objResult.m_lCodeEntered = 0
                Else
                    'needs to save the data returned from the server to the licence file.
                    If EposDatabase.cLicenceInfo.SaveLicenceDataFromServer(szLicenceFile, objLicenceInfo.Data) Then
                        ' On success the code stays as entered and the flag is set, so the caller
                        ' gets both the licence number and notice of a new licence.
                        objResult.m_bNewLicenceEntered = True
                    Else
                        objResult.m_lCodeEntered = 0
                    End If
                End If
                objRequest.Dispose()
                objRequest = Nothing


            End If
        End If


        ' The three buttons are tested in turn, but the dialog reports one button, so only one
        ' branch runs.
        If myDialog.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
            Dim myDialogOpen As New OpenFileDialog
            myDialogOpen.Filter = "Licence Files (*.lic)|*.lic|Old Licence Files (*.inf)|*.inf"
            myDialogOpen.FilterIndex = 1
            myDialogOpen.InitialDirectory = gblOptions.szAppPath
            myDialogOpen.RestoreDirectory = True
            If myDialogOpen.ShowDialog(Me) = DialogResult.OK Then
                Dim strFilePath As String = myDialogOpen.FileName
                If strFilePath.Length > 0 Then
                    ' The flag is set, and the chosen file moved onto szLicenceFile, before the
                    ' licence is checked, so it stays set even if PopulateMembers fails.
                    objResult.m_bNewLicenceEntered = True
                    cUtilities.MoveFileEx(strFilePath, szLicenceFile)
                    Dim objLicence As New cLicenceInfo(gblOptions.szAppPath, szLicenceFile, cLicenceInfo.eProduct.ePosLinkComms)
                    ' Only a licence that loads sets the code and m_bFromFile; an invalid one
                    ' shows an error that closes itself after 30 seconds and leaves the code at
                    ' zero.
                    If objLicence.PopulateMembers(szLicenceFile).m_bOK Then
                        objResult.m_lCodeEntered = objLicence.m_lLicenceNo
                        objResult.m_bFromFile = True
                    Else
                        Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Licence Error"), "Invalid Licence File")
                        objMsgBox.AutoCloseTimeOut = 30
                        objMsgBox.initOK()
                        objMsgBox.ShowDialog(Me)
                        objMsgBox.Dispose()
                    End If  'invalid licence file
                End If  ' valid string
            End If ' file open ok
            myDialogOpen.Dispose() : myDialogOpen = Nothing
        End If ' button = 1

        myDialog.Dispose() : myDialog = Nothing

        Return objResult

    End Function


#End Region

End Class
