' Identifies a clerk for an override by one of three routes: a sign-on code typed on the keypad, a
' card swipe read through the keyboard wedge, or a fingerprint from the biometric reader. Each
' route looks up a clerk record, and when one is found the form closes with OK so the caller can
' read ClerkEntered and SecurityEntered. The constructor opens the keyboard and biometric
' instances against this form, and CloseForm releases both. Keystrokes go from the form to the
' keyboard instance, which passes plain characters and unhandled data back to the keypad.
Option Explicit On

Imports EposDatabase
Imports EposDatabase.cKeyboardWedge
Imports CustomControl
Imports CustomControl.Keypad

Public Class frmClerkOverideEntry

    Private m_szMessage As String = String.Empty
    ''' <summary>
    ''' Holds the identified clerk. It is cleared on cancel and at the start of each swipe.
    ''' </summary>
    Private m_objClerk As cClerkRec = Nothing
    Private m_rstClerk As New cClerk
    Private m_rstClerkSecurity As New cClerkSecurity

    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance
    Private WithEvents m_BioMetricDevice As New cBioMetric.cBioMetricInstance

    Private Sub m_BioMetricDevice_OnFingerPrintRead(ByVal sender As Object, ByVal e As cBioMetric.cBioMetricInstance.BioMetricEventArgs) Handles m_BioMetricDevice.OnFingerPrintRead

        ResetActivity()

        'if we get here, we have got a user value back, so notify the calling function
        'of the user ID
        Dim rstTemp As New cClerk
        ' A ClerkID of zero or less, or an ID missing from the cache, leaves the form open and
        ' waiting.
        If e.ClerkID > 0 Then
            m_objClerk = rstTemp.FindCache(e.ClerkID)
            If m_objClerk IsNot Nothing Then
                Me.CloseForm(Windows.Forms.DialogResult.OK)
            End If
        End If
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)

        ' Errors closing the reader are swallowed so the keyboard instance is still released and
        ' the form still closes.
        Try
            cBioMetric.CloseInstance(m_BioMetricDevice)
        Catch ex As Exception

        End Try

        cKeyboardInput.CloseInstance(m_objKeyboardInstance)
        MyBase.CloseForm(objResult)
    End Sub

    Private Sub frmClerkEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Marks every key as handled so it does not reach the form's controls directly. The
        ' keyboard instance decides whether it is wedge data or a keypad character.
        e.Handled = True
        If m_objKeyboardInstance IsNot Nothing Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub

    Public ReadOnly Property ClerkEntered As cClerkRec
        Get
            ClerkEntered = m_objClerk
        End Get
    End Property

    Public ReadOnly Property SecurityEntered As cClerkSecurityRec
        Get

            SecurityEntered = Nothing
            ' Looks up the security record for this ECR on each read. It returns Nothing while no
            ' clerk is set.
            If m_objClerk IsNot Nothing Then
                SecurityEntered = m_rstClerkSecurity.FindCache(m_objClerk.SecurityLevel(gblOptions.cThisECR))
            End If
        End Get
    End Property

    Public Property MessageText As String

        Get
            MessageText = m_szMessage
        End Get
        Set(ByVal value As String)
            m_szMessage = value
            ' Updates the label as well, because the constructor only copies the field once, when
            ' it is still empty.
            lblMessage.Text = m_szMessage
        End Set
    End Property

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButton

        ResetActivity()
    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel

        m_objClerk = Nothing
        Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter

        ResetActivity()
        Dim lngNumber As Long = 0
        Try
            ' Val takes only the leading digits, so "123" gives 123 and "12a" gives 12. Text with
            ' no leading digits gives 0, which skips the lookup.
            lngNumber = Val(KeyPadControl1.Value)
        Catch ex As Exception
            lngNumber = 0
        End Try

        If lngNumber > 0 Then
            m_objClerk = m_rstClerk.FindClerkBySignOnCode(lngNumber)
            ' An unknown code leaves the form open with no message.
            If m_objClerk IsNot Nothing Then

                Dim objSec As cClerkSecurityRec = m_rstClerkSecurity.FindCache(m_objClerk.SecurityLevel(gblOptions.cThisECR))
                ' A clerk with no security record is accepted. A clerk whose record disables PIN
                ' logon gets a message that auto-closes after 20 seconds, and the form stays open.
                If objSec IsNot Nothing Then
                    If objSec.m_bPinEntryLogonDisabled Then
                        Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Pin Code Entry Disabled For Clerk"))

                        objMsgBox.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                        objMsgBox.initOK()
                        objMsgBox.ShowDialog()
                        objMsgBox.Dispose()
                        Exit Sub
                    End If
                End If


                Me.CloseForm(System.Windows.Forms.DialogResult.OK)
            End If
        End If
    End Sub
    Private Sub m_objKeyboardInstance_OnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs) Handles m_objKeyboardInstance.OnKeyPress
        KeyPadControl1.HandleChar(e.GetChar)
    End Sub

    Private Sub m_objKeyboardInstance_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved

        ResetActivity()
        ' Resolves the clerk from the swipe type and all three tracks, checked against this ECR.
        Dim objResult As cKeyboardInput.cGetClerkResult = m_objKeyboardInstance.GetClerk(e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR)

        ' ReturnString is set before the error check, so the caller sees it even when the swipe
        ' fails.
        Me.ReturnString = objResult.m_szReturnString

        ' Cleared first so a failed swipe cannot leave an earlier clerk in place.
        m_objClerk = Nothing

        If objResult.m_szError.Length > 0 Then
            Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Error"), objResult.m_szError)
            objMsgBox.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
            objMsgBox.initOK()
            objMsgBox.ShowDialog()
            objMsgBox.Dispose()
            Exit Sub
        End If

        If objResult.m_objClerk IsNot Nothing Then

            m_objClerk = objResult.m_objClerk
            Me.CloseForm(Windows.Forms.DialogResult.OK)
        End If

    End Sub

    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        If cKeyboardInput.HasAnyDeviceComms Then
            ' The keyboard instance is opened only when device comms exist. Otherwise keys still
            ' reach the keypad via KeyPress.
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, Me.m_objKeyboardInstance, False)
        End If

        ' A reader that fails to open is ignored, and the form works without fingerprints.
        Try
            cBioMetric.OpenInstance(gblOptions.cThisECR, Me, Me.m_BioMetricDevice)
        Catch ex As Exception

        End Try
        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Dim eTheme As fsButton.Themes
        Dim bUseShades As Boolean = False
        ' Uses this ECR's own theme only when its flag is set, and shades only when its flag is
        ' set. With no ECR, the default theme is used without shades.
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.fl2ButtonTheme) Then
                eTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                eTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            bUseShades = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.fl1ButtonShadesOnColour)

        Else
            eTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitStandardLayout(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bUseShades, eTheme, cGlobalOptions.GetOption.DefaultFontName, Me.GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)

        lblMessage.Text = m_szMessage

    End Sub

#Region "WndProc"

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Dim bCaught As Boolean = False

        ' Gives an opened keyboard instance first claim on each window message. Only unclaimed
        ' messages reach the base handler, whose exceptions are swallowed.
        If m_objKeyboardInstance IsNot Nothing Then
            If m_objKeyboardInstance.InstanceOpened Then

                bCaught = m_objKeyboardInstance.WndProc(m)

            End If
        End If

        If bCaught = False Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception

            End Try
        End If
    End Sub

#End Region

    Private Sub m_objKeyboardInstance_OnUnhandledData(ByVal sender As Object, ByVal e As UnHandledDataEventArgs) Handles m_objKeyboardInstance.OnUnhandledData

        ' Data the wedge could not treat as a packet is fed to the keypad as typed input.
        KeyPadControl1.HandleChar(e.UnhandledData)
    End Sub

End Class
