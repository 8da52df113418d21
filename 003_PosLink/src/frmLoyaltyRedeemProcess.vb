' Runs a loyalty redemption against a BelriLor device inside a modal prompt form. ShowForm opens
' the device port, takes a media sequence number, then runs DoProcess either on the calling thread
' (unattended) or on a worker thread while the dialog is shown. DoProcess sends the transaction,
' polls for its result up to three times, then closes the form or shows an error with an OK
' button. The worker and the UI thread share m_objLoyaltyResult, m_bCancelPressed and
' m_objBelriLor, and every screen change goes through the Safe* methods, which marshal with
' Invoke. ShowForm's return value holds only the port-open outcome; callers read the transaction
' outcome from GetResult after ShowForm returns.
Imports System.Threading
Imports EposDatabase
Imports CustomControl

Public Class frmLoyaltyRedeemProcess
    Public Enum eNumLoyaltyRedeemSystem
        eUnknown = 0
        eBelrilor
        eStockNet
    End Enum
    Private m_eLoyaltyRedeemSystem As eNumLoyaltyRedeemSystem
    ''' <summary>
    ''' Amount sent to the device by SendTransaction.
    ''' </summary>
    Private m_dValue As Double = 0.0
    Private m_eRefundType As cTransItem.eRefundType
    Private m_objThread As Thread = Nothing
    ''' <summary>
    ''' Stays 0 until ShowForm has opened the port successfully, and is passed to SendTransaction.
    ''' </summary>
    Private m_lMediaSeqNo As Long = 0L
    Private m_objMediaRec As cMediaRec
    Private m_objCurrencySettings As cGlobalSettings.cCurrencySettings

    ''' <summary>
    ''' iEcrNo is stored twice: m_iThisEcr feeds the sequence number and m_iEcrNo goes to the
    ''' device.
    ''' </summary>
    Public Sub New(eLoyaltyRedeemSystem As eNumLoyaltyRedeemSystem, dValue As Double, eRefundType As cTransItem.eRefundType, iCurrencyCode As Integer, iEcrNo As Integer, objExternalDeviceRec As cExternalDevicesRec, objMediaRec As cMediaRec, objTrans As cTransaction)
        m_objTrans = objTrans
        m_iThisEcr = iEcrNo
        m_objMediaRec = objMediaRec
        Dim objGlobalSettings As New cGlobalSettings
        m_objCurrencySettings = objGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings)
        InitializeComponent()
        ' The media description becomes the dialog title; without a media record the title is
        ' "Loyalty".
        If (Not objMediaRec Is Nothing) Then
            m_szMediaDesc = objMediaRec.Description
        Else
            m_szMediaDesc = "Loyalty"
        End If

        ' The keypad starts as one hidden slot; ButtonText fills it only when a button is needed.
        KeyPadControl1.Rows = 1
        KeyPadControl1.Cols = 1
        KeyPadControl1.Visible = False

        ' The ECR's own theme is used only when its button-theme flag is set; otherwise the
        ' default theme applies.
        If (Not gblOptions.cThisECR Is Nothing) Then
            If (gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eButtonTheme)) Then
                KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
        Else
            KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyPadControl1.FontSize = GetDefaultFontSize()
        KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour

        If (Not gblOptions.cThisECR Is Nothing) Then
            KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eNoKeypadBeep)
        End If

        m_eLoyaltyRedeemSystem = eLoyaltyRedeemSystem
        m_dValue = dValue
        m_eRefundType = eRefundType
        m_iCurrencyCode = iCurrencyCode
        m_iEcrNo = iEcrNo
        m_objExternalDeviceRec = objExternalDeviceRec
    End Sub
    ''' <summary>
    ''' When true, DoProcess runs synchronously inside ShowForm and no dialog is ever shown.
    ''' </summary>
    Private m_bUnattended As Boolean
    Private m_iCurrencyCode As Integer
    Private m_iEcrNo As Integer
    ''' <summary>
    ''' WithEvents routes the device's OnMessage events to m_objBelriLor_OnMessage.
    ''' </summary>
    Private WithEvents m_objBelriLor As cBelriLor = Nothing
    Private m_objExternalDeviceRec As cExternalDevicesRec = Nothing
    ''' <summary>
    ''' Written by DoProcess, and also by ShowForm when the port fails to open, then read through
    ''' GetResult.
    ''' </summary>
    Private m_objLoyaltyResult As New cLoyaltyRedeemProcessResult
    ''' <summary>
    ''' m_dValue is filled only when a poll returns neither a timeout nor an error, so otherwise it
    ''' stays 0.
    ''' </summary>
    Public Class cLoyaltyRedeemProcessResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_dValue As Double
        Public m_szCardNo As String = String.Empty
        Public m_szAuthCode As String = String.Empty
    End Class

    ''' <summary>
    ''' Set on the UI thread by the Cancel button and read by the worker thread. Once it is set, a
    ''' timed-out poll ends the retry loop, and an error result closes the form without showing a
    ''' message.
    ''' </summary>
    Private m_bCancelPressed As Boolean = False
    Private m_szMediaDesc As String = String.Empty
    ''' <summary>
    ''' Returns only the port-open result. ShowForm blocks until the dialog closes, or in unattended
    ''' mode until DoProcess finishes, and then closes the port.
    ''' </summary>
    Public Function ShowForm(objBase As Form, bUnattended As Boolean) As cLoyaltyRedeemProcessResult
        Dim objPortResult As New cLoyaltyRedeemProcessResult
        m_bUnattended = bUnattended

        ' Only eBelrilor opens a device. eStockNet and eUnknown fall through to a "Not Supported"
        ' error, which reaches the user as an error prompt with an OK button.
        Select Case m_eLoyaltyRedeemSystem
            Case eNumLoyaltyRedeemSystem.eBelrilor
                m_objBelriLor = New cBelriLor
                If (Not m_objBelriLor Is Nothing) Then
                    Dim objPortOpenResult As cBelriLor.cOpenPortResult
                    objPortOpenResult = m_objBelriLor.OpenPort(m_objExternalDeviceRec, 2000, gblOptions.szAppPath)
                    objPortResult.m_bError = objPortOpenResult.m_bError
                    objPortResult.m_szError = objPortOpenResult.m_szError
                Else
                    objPortResult.m_bError = True
                    objPortResult.m_szError = "Invalid Comms Type"
                End If
            Case Else
                objPortResult.m_bError = True
                objPortResult.m_szError = "Not Supported"
        End Select

        ' After a successful open, the redemption runs. Any open failure goes instead to an error
        ' prompt.
        If (objPortResult.m_bError = False) Then
            ' The sequence number is generated only after the port opens, so a failed open
            ' consumes none.
            m_lMediaSeqNo = m_objTrans.GenerateLongMediaSeqNo(m_iThisEcr)

            SafeUpdateLabel(m_szMediaDesc, "Processing Redemption")
            If (m_bUnattended) Then
                DoProcess()
            Else
                ' The window handle is created before the worker starts, so its Safe* calls always
                ' marshal to this thread and run once ShowDialog pumps messages.
                Dim hDialog As IntPtr = Me.Handle
                m_objThread = New Thread(AddressOf DoProcess)
                m_objThread.Name = "frmLoyaltyRedeemProcess.DoProcess"
                m_objThread.Start()

                ShowDialog(objBase)
            End If

        Else
            ' The open error is also copied into the shared result, so GetResult reports the same
            ' failure.
            m_objLoyaltyResult.m_bError = objPortResult.m_bError
            m_objLoyaltyResult.m_szError = objPortResult.m_szError
            SafeUpdateLabel("Loyalty Error", objPortResult.m_szError)
            ' The button is labelled Cancel but carries the OK action, so pressing it closes the
            ' form rather than setting the cancel flag.
            SafeShowButton("Cancel", eEnumButtonAction.eOKButton)
            If (m_bUnattended = False) Then
                ShowDialog(objBase)
            End If
        End If

        ' This runs only after the dialog has closed or DoProcess has returned, so the port stays
        ' open for the whole transaction.
        If (Not m_objBelriLor Is Nothing) Then
            m_objBelriLor.ClosePort()
            m_objBelriLor = Nothing
        End If

        Return objPortResult
    End Function

    ''' <summary>
    ''' Meaningful only after ShowForm returns; until then the worker thread may still be writing
    ''' it.
    ''' </summary>
    Public ReadOnly Property GetResult As cLoyaltyRedeemProcessResult
        Get
            Return m_objLoyaltyResult
        End Get
    End Property
    ''' <summary>
    ''' Runs the send-and-poll sequence and decides how the dialog ends. Every UI change goes
    ''' through a Safe* call because this can run on the worker thread.
    ''' </summary>
    Private Sub DoProcess()
        ' The window handle already exists when this thread starts. The pause gives ShowDialog
        ' time to show the dialog before this thread updates the prompt.
        Thread.Sleep(300)
        Select Case m_eLoyaltyRedeemSystem
            Case eNumLoyaltyRedeemSystem.eBelrilor
                If (Not m_objBelriLor Is Nothing) Then
                    ' eNormal maps to a sale, and every other refund type maps to a refund.
                    If (m_eRefundType = cTransItem.eRefundType.eNormal) Then
                        m_objBelriLor.TransType = cBelriLor.eNumTransType.eSale
                    Else
                        m_objBelriLor.TransType = cBelriLor.eNumTransType.eRefund
                    End If
                    Dim objSendTransaction As cBelriLor.cSendTransactionResult
                    objSendTransaction = m_objBelriLor.SendTransaction(m_dValue, m_iCurrencyCode, m_iEcrNo, m_lMediaSeqNo, m_objMediaRec, m_objCurrencySettings.CurrencySymbol)
                    m_objLoyaltyResult.m_bError = objSendTransaction.m_bError
                    m_objLoyaltyResult.m_szError = objSendTransaction.m_szError
                    ' Polling happens only when the send succeeded. A send error skips straight to
                    ' the error display below.
                    If (m_objLoyaltyResult.m_bError = False) Then
                        Dim objGetTransaction As cBelriLor.cGetTransactionResult
                        ' Allows up to three polls. For example, if poll 1 times out and Cancel
                        ' was not pressed, the Cancel button appears and poll 2 runs with the
                        ' prompt "Waiting For Result Retry 2". If poll 3 also times out, the loop
                        ' ends with whatever poll 3 reported.
                        For iLoop As Integer = 1 To 3
                            If (iLoop = 1) Then
                                SafeUpdateLabel(m_szMediaDesc, "Waiting For Result - Present Card")
                            Else
                                SafeUpdateLabel(m_szMediaDesc, "Waiting For Result Retry " & iLoop)
                            End If

                            If (Not m_objBelriLor Is Nothing) Then
                                ' Each poll overwrites the error, card number and auth code, so
                                ' the final result reflects only the last poll.
                                objGetTransaction = m_objBelriLor.GetTransactionResult(60)
                                m_objLoyaltyResult.m_bError = objGetTransaction.m_bError
                                m_objLoyaltyResult.m_szError = objGetTransaction.m_szError
                                m_objLoyaltyResult.m_szCardNo = objGetTransaction.m_szCardNo
                                m_objLoyaltyResult.m_szAuthCode = objGetTransaction.m_szAuthCode

                                ' On a timeout, a pending cancel ends polling. Otherwise the
                                ' Cancel button is offered and the next poll starts.
                                If (objGetTransaction.m_bTimeOut = True) Then
                                    If (m_bCancelPressed = True) Then
                                        Exit For
                                    Else
                                        SafeShowButton("Cancel", eEnumButtonAction.eCancel)
                                    End If
                                ElseIf (objGetTransaction.m_bError = True) Then
                                    Exit For
                                Else
                                    m_objLoyaltyResult.m_dValue = objGetTransaction.m_dAuthorizedTransactionAmount
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        Next
                    End If

                End If
        End Select


        ' An error after Cancel closes the form silently; any other error stays on screen until OK
        ' is pressed; success closes the form at once.
        If (m_objLoyaltyResult.m_bError = True) Then
            If (m_bCancelPressed = True) Then
                SafeCloseForm()
            Else
                SafeUpdateLabel("Error", m_objLoyaltyResult.m_szError)
                SafeShowButton("OK", eEnumButtonAction.eOKButton)
            End If
        Else
            SafeCloseForm()
        End If
    End Sub

    Private Enum eEnumButtonAction
        eOKButton = 0
        eCancel = 1
    End Enum
    ''' <summary>
    ''' Off the UI thread this re-invokes itself through Invoke, and any exception from Invoke is
    ''' caught and ignored.
    ''' </summary>
    Private Sub SafeShowButton(szText As String, eButtonAction As eEnumButtonAction)
        If (KeyPadControl1.InvokeRequired) Then
            Dim objSetVisible As New DelegateShowCancelButton(AddressOf SafeShowButton)
            Try
                KeyPadControl1.Invoke(objSetVisible, New Object() {szText, eButtonAction})
            Catch ex As Exception

            End Try
        Else
            ' The button is always slot 1, so each call replaces whichever button was shown
            ' before.
            ButtonText(1, szText, eButtonAction)

            KeyPadControl1.Visible = True
        End If
    End Sub
    Private Sub SafeHideButton()
        If (KeyPadControl1.InvokeRequired) Then
            Dim objSetVisible As New DelegateHideCancelButton(AddressOf SafeHideButton)
            Try
                KeyPadControl1.Invoke(objSetVisible)
            Catch ex As Exception

            End Try
        Else
            KeyPadControl1.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Slot 1 resets the keypad to a single column, and a higher slot widens Cols to fit. The
    ''' button action is handed to InitKey, and KeyPadControl1_OnButton reads an eEnumButtonAction
    ''' back from e.ItemData.
    ''' </summary>
    Private Sub ButtonText(iButton As Long, szCaption As String, eButtonAction As eEnumButtonAction)

        If iButton = 1 Then
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If
        If KeyPadControl1.Cols < iButton Then
            KeyPadControl1.Cols = iButton
        End If
        KeyPadControl1.InitKey(iButton,
                                1,
                                cGlobalOptions.GetOption.m_ButtonColour,
                               True,
                               Keypad.Keypadkey.enumButtonType.eComboButton,
                               szCaption,
                               Nothing,
                               Theme.ImagePosition.NoImage,
                               False,
                               1,
                               String.Empty,
                               eButtonAction,
                               0)

    End Sub

    ''' <summary>
    ''' Sets the form's Title and Prompt, re-invoking itself on the UI thread when needed. A Nothing
    ''' text becomes empty on both paths; szTitle gets no such check.
    ''' </summary>
    Public Sub SafeUpdateLabel(szTitle As String, ByVal szText As String)
        ' If its on a different thread, jump back to the main thread
        If (Me.InvokeRequired) Then
            If (szText Is Nothing) Then szText = String.Empty
            If ((szTitle.Length = 0) And (szText.Length = 0)) Then
            End If

            ' If we're here then Invoke is definitely required,
            '  so create an instance to the 'invokable' method
            Dim objSet As New DelegateUpdateLabel(AddressOf SafeUpdateLabel)
            Try
                Dim objArguments(1) As Object
                objArguments(0) = szTitle
                objArguments(1) = szText
                Me.Invoke(objSet, objArguments)
            Catch ex As Exception

            End Try
        Else
            If (szText Is Nothing) Then szText = String.Empty
            If ((szTitle.Length = 0) And (szText.Length = 0)) Then
            End If
            Me.Title = szTitle
            Me.Prompt = szText
        End If
    End Sub
    Private Delegate Sub DelegateUpdateLabel(ByVal szTitle As String, ByVal szText As String)
    ''' <summary>
    ''' Closing the form ends ShowDialog in ShowForm, which then closes the device port.
    ''' </summary>
    Private Sub SafeCloseForm()
        ' If its on a different thread, jump back to the main thread
        If (Me.InvokeRequired) Then
            ' If we're here then Invoke is definitely required,
            '  so create an instance to the 'invokable' method
            Dim objSet As New DelegateCloseForm(AddressOf SafeCloseForm)
            Try
                Me.Invoke(objSet)
            Catch ex As Exception

            End Try
        Else
            Me.Close()
        End If
    End Sub
    Private Delegate Sub DelegateCloseForm()
    Private Delegate Sub DelegateShowCancelButton(ByVal szText As String, eButtonAction As eEnumButtonAction)
    Private Delegate Sub DelegateHideCancelButton()
    ''' <summary>
    ''' If ItemData is Nothing, eEvent keeps its default of 0 (eOKButton) and the form closes. If
    ''' the cast fails, the press is treated as Cancel.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(sender As Object, e As Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        Dim eEvent As eEnumButtonAction
        If (Not e.ItemData Is Nothing) Then
            Try
                eEvent = CType(e.ItemData, eEnumButtonAction)
            Catch ex As Exception
                eEvent = eEnumButtonAction.eCancel
            End Try
        End If
        Select Case eEvent
            Case eEnumButtonAction.eCancel
                ' Cancel is only recorded while a cBelriLor instance exists.
                If (Not m_objBelriLor Is Nothing) Then
                    ' The cancel is passed to the device and recorded locally. The dialog stays
                    ' open until DoProcess decides how it ends.
                    m_objBelriLor.CancelPressed = True
                    m_bCancelPressed = True
                End If
            Case Else
                SafeCloseForm()
        End Select
    End Sub

    ''' <summary>
    ''' Each device message replaces the prompt under a "Processing" title and hides any button. The
    ''' Safe* calls handle whichever thread raises the event.
    ''' </summary>
    Private Sub m_objBelriLor_OnMessage(sender As Object, e As cBelriLor.BelriLorEventArgs) Handles m_objBelriLor.OnMessage
        SafeUpdateLabel("Processing", e.Message)
        SafeHideButton()
    End Sub

    ''' <summary>
    ''' Used only to generate the media sequence number in ShowForm.
    ''' </summary>
    Private m_objTrans As cTransaction
    Private m_iThisEcr As Integer = 0
End Class
