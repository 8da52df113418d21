''' <summary>
''' A settings form for one external device record, whose data and logic live in a
''' cExternalDeviceScreen object that is handed this form's labels and input controls. LoadRecord
''' binds the labels and controls for the chosen offset and then calls InitScreen. Changing the
''' comms mode calls InitScreen again, and pressing OK saves through the same object. The Test
''' button builds a record from the values currently on screen, even if unsaved, and tries it on
''' real hardware for the rear display and two kinds of cash drawer.
''' </summary>
Public Class frmExternalDevices

    ''' <summary>
    ''' Shared by every method below; it is created with the form, so it exists before LoadRecord
    ''' runs.
    ''' </summary>
    Private m_objScreen As New EposDatabase.cExternalDeviceScreen

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bDoesNotBroadcast = True
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Overrides Function SaveRecord() As Boolean

        ' Delegates entirely to the screen object, so its Boolean is this override's result.
        Return m_objScreen.SaveRecord()

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' CInt throws OverflowException for an offset outside the Integer range, before any state
        ' is changed.
        Me.Title = "External Devices - " & m_objScreen.GetDeviceDesc(CInt(lOffset))

        ' Stored first because InitControls is given this stored value.
        m_lCurrentOffset = lOffset

        ' Labels are bound first, then controls, and InitScreen runs only after both are bound.
        m_objScreen.InitLabels(lblCommsMode, lblComPort, lblBaudRate, _
                               lblDataBits, lblParity, lblStopBits, _
                               lblIPAddress, _
                               lblIPPort, _
                               lblUSBPort, _
                               lblLongData1, _
                               lblComboData1, _
                               lblStringData1, _
                               lblCDPort, _
                               lblHandshake,
                               lblOPOSPort,
                               lblProx1,
                               lblProx2,
                               lblProx3,
                               lblProx4,
                               lblProx5,
                               lblProx6,
                               lblProx7)

        m_objScreen.InitControls(CInt(m_lCurrentOffset), comCommsMode, comSerialPort, comBaudRate, comDataBits, comParity, comStopBits, _
                                txtIPAddress, txtIPPort, comUSBPort, txtLongData1, comComboData1, txtStringData1, _
                                comCDPort, comHandShake, chkDtrEnable, chkRTSEnable, comOPOSPort, _
                                btnTest, chkCardTagAsHex, txtAuthenticationKey, comKeyType1, comKeyNumber1, txtReadBlockNumber1, txtReadStartPosition, txtReadLength, txtSector1)

        m_objScreen.InitScreen()

        ' Always True; failures in the calls above surface as exceptions, not as False.
        Return True

    End Function

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        ' The Boolean result of SaveRecord is ignored here.
        SaveRecord()

    End Sub

    Private Sub comCommsMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comCommsMode.SelectedIndexChanged

        ' Rerun so the screen can update for the newly selected comms mode.
        m_objScreen.InitScreen()

    End Sub

    Private Sub btnTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTest.Click

        Dim objRec As EposDatabase.cExternalDevicesRec
        ' The record comes from the controls as they are now, so the test uses values that have
        ' not been saved yet.
        objRec = m_objScreen.MakeDeviceRec

        Select Case m_objScreen.DeviceType

            Case EposDatabase.cExternalDevicesRec.eDeviceType.enmRearDisplay

                ' Closes the application's shared rear display port before a separate display
                ' object is opened with the test record.
                If gblOptions.objRearDisplay IsNot Nothing Then
                    gblOptions.objRearDisplay.ClosePort()
                End If

                'Try to create the new rear display
                Dim objThisRearDisplay As New EposDatabase.cRearDisplay(gblOptions.szAppPath, Me)
                Dim cOpen As EposDatabase.cRearDisplay.cOpenPortResult
                cOpen = objThisRearDisplay.Init(gblOptions.szAppPath, objRec, False)
                If cOpen.m_bError Then
                    ShowError(EposDatabase.cUsrTxt.Txt("Error"), cOpen.m_szError)
                Else
                    'Can connect to the display, 
                    objThisRearDisplay.Test()
                    ' ShowError is used here as a prompt, asking the user to check what the
                    ' display shows.
                    ShowError("Rear Display", "Check Rear Display")
                End If

                ' Runs whether or not Init reported an error.
                objThisRearDisplay.ClosePort()

            Case EposDatabase.cExternalDevicesRec.eDeviceType.enmCashDrawerUSB
                'Uses cCashDraw2 so that the test also opens the rear display
                Dim objCashDrawer As New cCashDraw2
                ' An empty Hashtable is passed to OpenDrawer.
                Dim colConfig As New System.Collections.Hashtable
                objCashDrawer.InitCashDrawer(gblOptions.szAppPath, gblOptions.cThisECR.EcrModel, Nothing)
                Dim cOpen2 As cCashDraw2.cOpenDrawerResult
                cOpen2 = objCashDrawer.OpenDrawer(objRec, colConfig, gblOptions.objRearDisplay)
                ' There are three outcomes: Nothing gives "No Result", an opened drawer gives
                ' "OK", and anything else shows the error description.
                If cOpen2 IsNot Nothing Then
                    If cOpen2.DrawerOpened Then
                        ShowError("Cash Drawer", "OK")
                    Else
                        ShowError("Error", cOpen2.ErrorDescription)
                    End If
                Else
                    ShowError("Error", "No Result")
                End If


            ' Same steps as the USB drawer case, using the serial device record.
            Case EposDatabase.cExternalDevicesRec.eDeviceType.enmCashDrawerSecondarySerial
                'Uses cCashDraw2 so that the test also opens the rear display
                Dim objCashDrawer As New cCashDraw2
                Dim colConfig As New System.Collections.Hashtable
                objCashDrawer.InitCashDrawer(gblOptions.szAppPath, gblOptions.cThisECR.EcrModel, Nothing)
                Dim cOpen2 As cCashDraw2.cOpenDrawerResult
                cOpen2 = objCashDrawer.OpenDrawer(objRec, colConfig, gblOptions.objRearDisplay)
                If cOpen2 IsNot Nothing Then
                    If cOpen2.DrawerOpened Then
                        ShowError("Cash Drawer", "OK")
                    Else
                        ShowError("Error", cOpen2.ErrorDescription)
                    End If
                Else
                    ShowError("Error", "No Result")
                End If

            ' Testing a serial cash drawer, or any device type not listed, does nothing.
            Case EposDatabase.cExternalDevicesRec.eDeviceType.enmCashDrawerSerial

        End Select

    End Sub
End Class
