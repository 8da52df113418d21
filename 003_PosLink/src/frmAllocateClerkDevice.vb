' A popup dialog that captures a logon card or key code for one clerk and edits that clerk's
' terminal, payment and location restrictions. The constructor looks up the clerk in the cache,
' fills the three restriction combos and preselects the clerk's current values. It then opens a
' keyboard reader instance only if device comms exist. Key presses and window messages go to that
' instance, and decoded packets come back through OnPacketRecieved, which sets m_Method and shows
' the code in lblDisplay. OK returns the shown text in ReturnString and Cancel returns an empty
' string; both close the reader instance first.
Imports EposDatabase

Public Class frmAllocateClerkDevice
    Inherits frmPopupBase

    ''' <summary>
    ''' Starts as eNone and changes only when a packet is accepted, so after OK it names the reader
    ''' type that produced the returned text.
    ''' </summary>
    Private m_Method As cKeyboardWedge.ReaderTypes = cKeyboardWedge.ReaderTypes.eNone
    Private m_lSelectedClerk As Long

    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance

#Region "Thread Safe Updates"
    Private Delegate Sub DelegateUpdateLabel(ByVal szText As String)

    ''' <summary>
    ''' Packets can arrive off the UI thread, so the call is marshalled back to this same method
    ''' through Invoke. Any exception thrown by Invoke is discarded.
    ''' </summary>
    Private Sub UpdateLabel(ByVal szText As String)
        If (Me.lblDisplay.InvokeRequired) Then
            Dim d As New DelegateUpdateLabel(AddressOf UpdateLabel)
            Try
                Me.lblDisplay.Invoke(d, New Object() {szText})
            Catch ex As Exception

            End Try
        Else
            lblDisplay.Text = szText
        End If

    End Sub
#End Region

#Region "Property Accessors"
    Public ReadOnly Property SelectedClerk() As Long
        Get
            Return m_lSelectedClerk
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when no item data is selected; otherwise it returns the value that InitCombo
    ''' stored for the chosen entry.
    ''' </summary>
    Public ReadOnly Property OnlyAllowedOnEcr() As Long
        Get
            If Me.comOnlyAllowedOnEcr.SelectedItemData IsNot Nothing Then
                Return CType(Me.comOnlyAllowedOnEcr.SelectedItemData, Long)
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property PaymentOnlyOnECR() As Integer
        Get
            If Me.comPaymentRestriction.SelectedItemData IsNot Nothing Then
                Return CType(Me.comPaymentRestriction.SelectedItemData, Integer)
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property OnlyAllowedOnPosLocation() As Long
        Get
            If Me.comOnlyAllowedOnPosLocation.SelectedItemData IsNot Nothing Then
                Return CType(Me.comOnlyAllowedOnPosLocation.SelectedItemData, Long)
            End If
            Return 0
        End Get
    End Property

    Public Property DeviceMethod() As cKeyboardWedge.ReaderTypes
        Get
            Return m_Method
        End Get
        Set(value As cKeyboardWedge.ReaderTypes)
            m_Method = value
        End Set
    End Property
#End Region

    Private Sub frmClerkEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Marking every keystroke handled keeps typed reader input out of the form's controls; the
        ' characters only feed the reader buffer.
        e.Handled = True

        If (m_objKeyboardInstance IsNot Nothing) Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub

    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.ReturnString = String.Empty
        Me.CloseForm(DialogResult.Cancel)
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)

        ' The instance is closed before the base close, so both the OK path and the Cancel path
        ' release the reader.
        CloseInstance(Me.m_objKeyboardInstance)

        MyBase.CloseForm(objResult)
    End Sub

    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' This holds the last code written by an accepted packet, or the label's current text if
        ' no card was presented.
        Me.ReturnString = Me.lblDisplay.Text
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Debug, "AllocateClerkDevice OnOKPressed Method: " & m_Method)
        Me.CloseForm(DialogResult.OK)
    End Sub

    Private Sub m_objKeyboardInstance_OnPacketRecieved(sender As Object, e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved

        Dim objMagConfig As New EposDatabase.cMagCardConfig
        Dim szDallasCode As String = String.Empty

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Debug, "m_objKeyboardInstance_OnPacketRecieved Method: " & m_Method & " SwipeType: " & e.SwipeType)

        ' eClear shows track 1 unchanged and eNone blanks the label. Both record the swipe type.
        ' eBluetooth packets are ignored, so m_Method and the label keep their previous values.
        Select Case e.SwipeType
            Case cKeyboardWedge.ReaderTypes.eClear
                m_Method = e.SwipeType
                UpdateLabel(e.TrackData(1))
            Case cKeyboardWedge.ReaderTypes.eNone
                m_Method = e.SwipeType
                UpdateLabel("")
            Case cKeyboardWedge.ReaderTypes.eBluetooth
            Case Else
                ' For both iButton types, the code is read from OffsetString on the same
                ' objMagConfig after this GetCardType call. Every other card type uses track 1.
                Select Case (objMagConfig.GetCardType(gblOptions.szAppPath, e.SwipeType, e.TrackData(1), e.TrackData(2), _
                    e.TrackData(3), gblOptions.cThisECR, EposDatabase.cMagCardConfig.eNumCardTypes.eMagneticCard).m_eCardType)

                    Case EposDatabase.cMagCardConfig.eNumCardTypes.eIbuttonCard
                        szDallasCode = objMagConfig.OffsetString
                    Case EposDatabase.cMagCardConfig.eNumCardTypes.eIBUTTON_NO_CHECKSUM
                        szDallasCode = objMagConfig.OffsetString

                    Case Else
                        szDallasCode = e.TrackData(1)
                End Select

                ' An empty code leaves m_Method and the label untouched, so a bad read does not
                ' erase a code captured earlier.
                If (szDallasCode <> String.Empty) Then
                    m_Method = e.SwipeType
                    UpdateLabel(szDallasCode)
                End If

        End Select

    End Sub

    Public Sub New(ByVal lSelectedClerk As Long)


        ' This call is required by the Windows Form Designer.
        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()

        Me.Label2.Text = cUsrTxt.Txt("Swipe Card Or Dallas Key")
        Me.Label16.Text = cUsrTxt.Txt("Terminal Restriction") + ":"
        Me.Label1.Text = cUsrTxt.Txt("Clerk") + ":"
        Me.Title = cUsrTxt.Txt("Allocate Clerk Logon Device")

        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        ' If the clerk is not found, the three restriction values stay 0 and the description label
        ' keeps its designer text.
        Dim objClerk As EposDatabase.cClerkRec = (New EposDatabase.cClerk).FindCache(lSelectedClerk)
        Dim lOnlyAllowedOnEcr As Integer
        Dim lOnlyAllowedOnPosLocation As Integer
        Dim nPaymentOnlyOnECR As Integer

        If objClerk IsNot Nothing Then
            lOnlyAllowedOnEcr = objClerk.OnlyAllowedOnEcr
            lOnlyAllowedOnPosLocation = objClerk.OnlyAllowedOnPosLocation
            nPaymentOnlyOnECR = objClerk.PaymentOnlyOnECR
            Me.lblClerkDescription.Text = objClerk.Description
        End If

        Dim objIRCFile As New EposDatabase.cIRCFile
        ' The combos must be filled before SelectedItemData is set below; otherwise there would be
        ' no item to select.
        objIRCFile.InitCombo(Me.comOnlyAllowedOnEcr, "<NO RESTRICTION>", -1, gblOptions.cThisECR)
        objIRCFile.InitCombo(Me.comPaymentRestriction, "<NO RESTRICTION>", -1, gblOptions.cThisECR)
        Dim objLocations As New EposDatabase.cLocations
        objLocations.InitCombo(Me.comOnlyAllowedOnPosLocation, "<NO RESTRICTION>")

        m_lSelectedClerk = lSelectedClerk
        Me.comOnlyAllowedOnEcr.SelectedItemData = lOnlyAllowedOnEcr
        Me.comPaymentRestriction.SelectedItemData = nPaymentOnlyOnECR
        Me.comOnlyAllowedOnPosLocation.SelectedItemData = lOnlyAllowedOnPosLocation

        Me.ResumeLayout(False)

        ' Without device comms no instance is opened, and WndProc then forwards every message
        ' straight to the base form.
        If HasAnyDeviceComms() Then
            OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, False)
        End If

    End Sub

    ''' <summary>
    ''' The opened reader instance sees each message first. If it returns True, the message is
    ''' consumed and the base form never receives it. Exceptions from the base handler are
    ''' discarded.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim bKeyboardOK As Boolean = False

        If (m_objKeyboardInstance IsNot Nothing) Then

            If (m_objKeyboardInstance.InstanceOpened) Then

                bKeyboardOK = m_objKeyboardInstance.WndProc(m)

            End If

        End If

        If bKeyboardOK = False Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
