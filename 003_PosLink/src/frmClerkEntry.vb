' A popup dialog that identifies a clerk from a sign-on code typed on the keypad, a swipe read
' through the keyboard instance, or a fingerprint read. A successful path stores the clerk record,
' ID, return string and reader type used, then calls CloseForm with OK. The cancel paths reset
' them to "0", 0, Nothing and None and close with Cancel. The constructor opens the keyboard and
' biometric instances, and CloseForm closes both before the base form closes. Callers read
' ClerkEntered and ClerkID once the dialog has closed.
Imports EposDatabase

Public Class frmClerkEntry : Inherits frmPopupBase

    Private Sub frmClerkEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Default handling of every keystroke is suppressed, and the key is passed to the keyboard
        ' instance when one exists.
        e.Handled = True
        If (Not m_objKeyboardInstance Is Nothing) Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub

    ''' <summary>
    ''' Nothing after a cancel. After OK from the keypad it holds whatever the sign-on code lookup
    ''' returned, which is not checked here.
    ''' </summary>
    Public ReadOnly Property ClerkEntered() As EposDatabase.cClerkRec
        Get
            Return m_objClerkRec
        End Get
    End Property

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ResetActivity()
    End Sub
    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ' Same reset as OnCancelPressed, so either cancel route leaves identical state.
        ReturnString = "0"
        m_lClerkID = 0
        m_objClerkRec = Nothing

        m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.None
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        Dim blnError As Boolean = False
        Try
            ' Val reads leading digits, so "123abc" gives 123 and an empty value gives 0. The
            ' Double it returns throws on conversion when too large for a Long, for example a
            ' 20-digit code, which lands in the "Over Limitation" branch.
            m_lClerkID = Val(KeyPadControl1.Value)
        Catch ex As Exception
            blnError = True
        End Try

        If blnError = True Then
            m_lClerkID = 0
            KeyPadControl1.Value = String.Empty
            With New frmMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Over Limitation"))
                .initOK()
                .ShowDialog()
                .Dispose()
            End With
        Else
            ' There is no positive-ID check here, so an empty entry (ID 0) still closes with OK.
            m_objClerkRec = m_rstClerk.FindClerkBySignOnCode(m_lClerkID)
            ReturnString = KeyPadControl1.Value

            m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.ClerkButton
            CloseForm(DialogResult.OK)
        End If
    End Sub

    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ReturnString = "0"
        m_lClerkID = 0
        m_objClerkRec = Nothing

        m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.None
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' Set before validation, so the typed text stays in ReturnString even when the dialog
        ' remains open.
        ReturnString = KeyPadControl1.Value

        Try
            m_lClerkID = Val(KeyPadControl1.Value)
        Catch ex As Exception
            ' -1 marks an overflowing entry; together with 0 it fails the test below.
            m_lClerkID = -1
        End Try

        ' Only a positive code closes the dialog; otherwise it stays open without a message.
        If m_lClerkID > 0 Then
            m_objClerkRec = m_rstClerk.FindClerkBySignOnCode(m_lClerkID)
            m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.ClerkButton
            CloseForm(DialogResult.OK)
        End If
    End Sub

    Private m_lClerkID As Long = 0
    Private m_objClerkRec As cClerkRec = Nothing
    Private m_rstClerk As New cClerk

    Public ReadOnly Property ClerkID() As Long
        Get
            Return m_lClerkID
        End Get
    End Property

#Region "Swipe Functionality"
    Private WithEvents m_objBioMetricInstance As New cBioMetric.cBioMetricInstance
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance

    Private Sub m_Keyhandler_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        ResetActivity()

        Dim objResult As cKeyboardInput.cGetClerkResult
        ' All three track buffers and the current ECR go to GetClerk, which decides the clerk,
        ' error text and return string.
        objResult = m_objKeyboardInstance.GetClerk(e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR)

        ReturnString = objResult.m_szReturnString
        ' Cleared first so that a failed swipe leaves the ID at 0.
        m_lClerkID = 0

        If objResult.m_szError.Length > 0 Then
            With New frmMsgBox(cUsrTxt.Txt("Error"), objResult.m_szError)
                ' The error box closes itself after 20 seconds as if button 1 were pressed, and
                ' the dialog stays open for another attempt.
                .SetAutoCloseTimeOut(20, eButtonSelected.eButton1)
                .initOK()
                .ShowDialog()
                .Dispose()
            End With
        Else
            ' With no error and no clerk, nothing changes and the dialog waits for further input.
            If Not objResult.m_objClerk Is Nothing Then
                m_objClerkRec = objResult.m_objClerk
                m_lClerkID = objResult.m_objClerk.ClerkID
                m_eSwipeTypeUsed = e.SwipeType
                CloseForm(DialogResult.OK)
            End If
        End If
    End Sub
#End Region

    Public Sub New()
        InitializeComponent()

        ' The keyboard instance is opened only when device comms exist. The biometric open is
        ' always attempted, and failures are ignored so keypad entry still works.
        If cKeyboardInput.HasAnyDeviceComms = True AndAlso cKeyboardInput.HasAnyDeviceComms() = True Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, False)
        End If
        Try
            cBioMetric.OpenInstance(gblOptions.cThisECR, Me, m_objBioMetricInstance)
        Catch ex As Exception

        End Try

        Me.Title = cUsrTxt.Txt("Enter Clerk Code")

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Dim blnHasAccessibility As Boolean = False
        Dim objTheme As CustomControl.fsButton.Themes
        ' With no current ECR, the default theme is used and accessibility stays off.
        If (Not (gblOptions.cThisECR Is Nothing)) Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.OutputThemeForEachECR_UsePrimaryECRTheme) = True Then
                objTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                objTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            blnHasAccessibility = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.EnableAccessibility)
        Else
            objTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        Me.KeyPadControl1.InitStandardLayout(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, blnHasAccessibility, objTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim bKeySwipeContainsInvalidKey As Boolean = False
        ' The keyboard instance sees each message first. When it reports True, the message never
        ' reaches the base form.
        If (Not m_objKeyboardInstance Is Nothing) AndAlso m_objKeyboardInstance.InstanceOpened Then
            bKeySwipeContainsInvalidKey = m_objKeyboardInstance.WndProc(m)
        End If

        If Not bKeySwipeContainsInvalidKey Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)

        ' Every closing path in this form comes through here, so both readers are released before
        ' the form closes.
        cKeyboardInput.CloseInstance(m_objKeyboardInstance)

        Try
            cBioMetric.CloseInstance(m_objBioMetricInstance)
        Catch ex As Exception

        End Try

        MyBase.CloseForm(objResult)
    End Sub

    Private Sub m_objBioMetricInstance_OnFingerPrintRead(ByVal sender As Object, ByVal e As cBioMetric.cBioMetricInstance.BioMetricEventArgs) Handles m_objBioMetricInstance.OnFingerPrintRead
        ResetActivity()

        ' The lookup uses a new cClerk's FindCache rather than the sign-on code search. Only a
        ' positive ID with a cached record closes the form.
        Dim rstClerk As New cClerk
        Dim objClerk As cClerkRec = Nothing
        If e.ClerkID > 0 Then
            objClerk = rstClerk.FindCache(e.ClerkID)

            If Not objClerk Is Nothing Then
                ReturnString = objClerk.ClerkID
                m_lClerkID = objClerk.ClerkID
                m_objClerkRec = objClerk
                m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.FingerPrint
                CloseForm(DialogResult.OK)
            End If
        End If
    End Sub
End Class
