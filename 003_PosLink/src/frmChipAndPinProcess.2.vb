Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Attributes"


#End Region

#Region "Properties"

    ''' <summary>
    ''' When True, DoRequest2 uses the shorter reply wait of 10 instead of 120.
    ''' </summary>
    Public Property UnattendedMode() As Boolean
        Get
            Return m_bUnattendedMode
        End Get
        Set(ByVal value As Boolean)
            m_bUnattendedMode = value
        End Set
    End Property

    Public ReadOnly Property CustomerReceiptPrinted() As Boolean
        Get
            Return m_bCustomerReceiptPrinted
        End Get
    End Property

    Public ReadOnly Property MerchantReceiptPrinted() As Boolean
        Get
            Return m_bMerchantReceiptPrinted
        End Get
    End Property
    Public Property LogoffAfterSale() As Boolean
        Get
            Return m_bLogoffAfterSale
        End Get
        Set(ByVal value As Boolean)
            m_bLogoffAfterSale = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the chip and pin result
    ''' </summary>
    Public ReadOnly Property Result() As cChipPinResult
        Get
            Return m_objResult
        End Get
    End Property

    Public Property PaySenseReport() As ePaySenseReports
        Get
            Return m_ePaySenseReports
        End Get
        Set(ByVal value As ePaySenseReports)
            m_ePaySenseReports = value
        End Set
    End Property
#End Region

#Region "Support Delegates and functions"
    Private Sub SafeUpdateLabel(ByVal szTitle As String, ByVal szText As String)
        If Me.InvokeRequired Then
            ' Only szText is changed from Nothing to empty. szTitle is used as passed, so callers
            ' must supply a string.
            If szText Is Nothing Then
                szText = String.Empty
            End If
            If szTitle.Length = 0 And szText.Length = 0 Then
            End If
            Dim objUpdateLabel As DelegateUpdateLabel = AddressOf SafeUpdateLabel
            Try
                ' Invoke is synchronous, so the calling thread waits until the UI thread has
                ' applied the title and prompt. The array must match the delegate's parameter
                ' order: title, then text.
                Me.Invoke(objUpdateLabel, New Object() {szTitle, szText})
            Catch ex As Exception
                ' If the form's handle is gone, Invoke throws. The error is logged and the update
                ' is dropped, so a late device callback cannot crash the till.
                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In SafeUpdateLabel EX: " & ex.Message, EposDatabase.cLog.SeverityLevel.seError)
                ' blow any errors with this
            End Try

        Else
            ' The popup returns to its starting size and position before new text is shown,
            ' undoing any resize by an earlier screen.
            Size = m_objInitSize
            Location = m_objInitLocation
            If szText Is Nothing Then
                szText = String.Empty
            End If
            If szTitle.Length = 0 And szText.Length = 0 Then
            End If
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In SafeUpdateLabel Title: " & szTitle & " Text: " & szText & " Size: " & m_objInitSize.Width & " x " & m_objInitSize.Height & " Loc: " & m_objInitLocation.X & " x " & m_objInitLocation.Y)
            Title = szTitle
            Prompt = szText
        End If
    End Sub
    Private Sub SafeSetOrigLocation()
        If Me.InvokeRequired Then
            Dim objSetOrigLocation As DelegateSetOrigLocation = AddressOf SafeSetOrigLocation
            Try
                Me.Invoke(objSetOrigLocation)
            Catch ex As Exception
                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In SafeSetOrigLocation EX: " & ex.Message, EposDatabase.cLog.SeverityLevel.seError)
                ' blow any errors with this
            End Try

        Else

            Title = ""
            Prompt = ""
            Size = m_objInitSize
            Location = m_objInitLocation
        End If
    End Sub

    ''' <summary>
    ''' The devices are closed before the base form closes, so the cleanup runs while the form and
    ''' its handle still exist.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As DialogResult)
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "CloseForm Start")
        CloseDevices()
        MyBase.CloseForm(objResult)
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "CloseForm End")
    End Sub

    Private Sub CloseDevices()
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In CloseDevices")

        If Me.InvokeRequired Then
            Dim objSetOrigLocation As DelegateCloseDevices = AddressOf CloseDevices
            ' Unlike the other helpers, a failed marshal here is swallowed without a log entry.
            Try
                Me.Invoke(objSetOrigLocation)
            Catch ex As Exception

                ' blow any errors with this
            End Try

        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In CloseDevices Proc")

            ' Clearing the stored button reply status means a later button press cannot answer a
            ' terminal request that has already finished.
            m_objButtonReplyStatus = Nothing

            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "Out CloseDevices Proc")

        End If

    End Sub

    Private Sub SafeShowCancelButton()
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShowCancelButton = AddressOf SafeShowCancelButton
            Try

                Me.Invoke(objSafeShowButton)
            Catch ex As Exception

            End Try

        Else
            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            ' The button grid is Rows x Cols cells, numbered from 1. A single cell leaves room for
            ' Cancel only.
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1
            ' The old reply status is dropped whenever the buttons are replaced, so a press
            ' answers only the buttons now shown.
            m_objButtonReplyStatus = Nothing

            ButtonText(1, EposDatabase.cUsrTxt.Txt("Cancel"), eEnumButtonAction.eCancel)
            SafeSetKeyPadVisible(True)

        End If
    End Sub

    Private Sub SafeShowButton(ByVal szText As String, ByVal eActionType As eEnumButtonAction)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateSafeShowButton = AddressOf SafeShowButton
            Try
                Me.Invoke(objSafeShowButton, New Object() {szText, eActionType})
            Catch ex As Exception

            End Try

        Else
            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1
            m_objButtonReplyStatus = Nothing

            ButtonText(1, szText, eActionType)
            SafeSetKeyPadVisible(True)

        End If
    End Sub

    Private Sub SafeShowRetryAbortButtons(ByVal iTimeOut As Integer)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShowRetryAbortButtons = AddressOf SafeShowRetryAbortButtons
            Try
                Me.Invoke(objSafeShowButton, New Object() {iTimeOut})
            Catch ex As Exception

            End Try

        Else
            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            ' Retry is cell 1 and Abort is cell 2 of a 1 x 2 grid. Both send a service event, not
            ' a fixed keypad action.
            KeyPadControl1.Cols = 2
            m_objButtonReplyStatus = Nothing

            ButtonText(1, EposDatabase.cUsrTxt.Txt("Retry"), eEnumButtonAction.eeServiceButton, cServiceEventType.eRetry)
            ButtonText(2, EposDatabase.cUsrTxt.Txt("Abort"), eEnumButtonAction.eeServiceButton, cServiceEventType.eAbort)
            SafeSetKeyPadVisible(True)

        End If

    End Sub
    Private Sub SafeShoweServiceAskPrintErrorButtons(ByVal e As ceServiceEFT.EftPrintArgs)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShoweServiceAskPrintErrorButtons = AddressOf SafeShoweServiceAskPrintErrorButtons
            Try
                Me.Invoke(objSafeShowButton, New Object() {e})
            Catch ex As Exception

            End Try

        Else
            ' The label is hidden and cleared so that the receipt question appears only through
            ' Title and Prompt.
            lblDisplay.Visible = False
            lblDisplay.Text = String.Empty
            Size = m_objInitSize
            Location = m_objInitLocation
            Title = "Print EFT Receipt"

            ' Any receipt type other than customer or merchant gets the generic prompt.
            Select Case e.ReceiptType
                Case ceServiceEFT.EndTransactionArgs.eReceiptType.eCustomer
                    Prompt = "Print Customer Receipt"
                Case ceServiceEFT.EndTransactionArgs.eReceiptType.eMerchant
                    Prompt = "Print Merchant Receipt"
                Case Else
                    Prompt = "Print EFT Receipt"
            End Select

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            ' The keypad text is cleared as well as the buttons, so no earlier entry stays beside
            ' the Yes and No choice.
            KeyPadControl1.ResetText()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 2

            ButtonText(1, EposDatabase.cUsrTxt.Txt("Yes"), eEnumButtonAction.eeServiceButton, cServiceEventType.eeServicePrintReceiptYes)
            ButtonText(2, EposDatabase.cUsrTxt.Txt("No"), eEnumButtonAction.eeServiceButton, cServiceEventType.eeServicePrintReceiptNo)

            SafeSetKeyPadVisible(True)
        End If
    End Sub

    Private Sub SafeShoweServicePrintErrorButtons(ByVal objDoc As cPrintDocument, ByVal e As ceServiceEFT.EftPrintArgs, ByVal szError As String)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShoweServicePrintErrorButtons = AddressOf SafeShoweServicePrintErrorButtons
            Try
                Me.Invoke(objSafeShowButton, New Object() {objDoc, e, szError})
            Catch ex As Exception

            End Try

        Else
            ' The failed document is stored on the UI thread, in the same step that shows the
            ' Retry and Preview buttons for it.
            m_objPrintDoc = objDoc
            lblDisplay.Visible = False
            lblDisplay.Text = String.Empty
            Size = m_objInitSize
            Location = m_objInitLocation
            Title = "Print Error"
            Prompt = szError

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.ResetText()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 2
            ' Preview is cell 3. The grid has a third column only when gblOptions.bBeta is set;
            ' otherwise it is 1 x 2, holding Retry and Cancel.
            If gblOptions.bBeta Then
                KeyPadControl1.Cols = 3
            End If
            ButtonText(1, EposDatabase.cUsrTxt.Txt("Retry"), eEnumButtonAction.eeServiceButton, cServiceEventType.eRetryPrint)
            ' Cancel sends the end-print event, which closes the receipt step instead of retrying.
            ButtonText(2, EposDatabase.cUsrTxt.Txt("Cancel"), eEnumButtonAction.eeServiceButton, cServiceEventType.eServiceEndPrintReceipt)
            ButtonText(3, EposDatabase.cUsrTxt.Txt("Preview"), eEnumButtonAction.eeServiceButton, cServiceEventType.ePreviewPrint)
            SafeSetKeyPadVisible(True)
        End If
    End Sub
#End Region

End Class
