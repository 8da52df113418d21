' Collects credit card details in a popup, either typed into the text boxes or filled from a
' keyboard-wedge card reader. Key presses and window messages are passed to a keyboard instance,
' which raises a packet event. A card swipe packet fills the card number, name and expiry from
' track 1, and track 2 supplies the number only when track 1 gave none. Init copies a record into
' the boxes, and OK copies the boxes back into that same record before closing. Both OK and Cancel
' go through CloseForm, which closes the keyboard instance.
Imports EposDatabase
Imports System.ComponentModel
Imports EposComms

Public Class frmCaptureCreditCardDetails
    Inherits PosLink.frmPopupBase

#Region "WinForm Designer stuff"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The instance is opened only when device comms exist; otherwise the field keeps its
        ' unopened New instance, and WndProc checks InstanceOpened before routing messages to it.
        If cKeyboardInput.HasAnyDeviceComms() Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, False)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Set from each packet's SwipeType, so DeviceMethod reports the last reader type seen, or None
    ''' if no packet arrived.
    ''' </summary>
    Private m_Method As cKeyboardWedge.ReaderTypes = cKeyboardWedge.ReaderTypes.None
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance
    Private m_objCardrec As New cCreditCardDetails
    Public Property DeviceMethod As cKeyboardWedge.ReaderTypes
        Get
            Return m_Method
        End Get
        Set(value As cKeyboardWedge.ReaderTypes)
            m_Method = value
        End Set
    End Property
    Public ReadOnly Property CardDetails As cCreditCardDetails
        Get
            Return m_objCardrec
        End Get
    End Property

#Region "Event handlers"

    Private Sub frmClerkEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Every key press on the form is marked handled and passed to the keyboard instance as
        ' data.
        e.Handled = True
        If m_objKeyboardInstance IsNot Nothing Then m_objKeyboardInstance.AddData(e)
    End Sub

    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        ReturnString = String.Empty
        CloseForm(DialogResult.Cancel)
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)

        ' Closing the instance here means both OK and Cancel release the reader before the base
        ' form closes.
        cKeyboardInput.CloseInstance(m_objKeyboardInstance)
        MyBase.CloseForm(objResult)

    End Sub

    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        m_objCardrec.CardHolderName = txtCustomerName.Text
        m_objCardrec.CardNumber = txtCardNo.Text
        m_objCardrec.CV2 = txtCV2.Text
        m_objCardrec.CardExpiryDate = txtEndDate.Text
        m_objCardrec.StartDate = txtStartDate.Text
        ' LongValue goes through CInt, so a value outside the Integer range throws
        ' OverflowException.
        m_objCardrec.IssueNo = CInt(txtIssueNo.LongValue)
        m_objCardrec.Token = txtToken.Text
        CloseForm(DialogResult.OK)
    End Sub

    Public Sub Init(ByVal objCardDetails As cCreditCardDetails)
        ' The caller's object is kept, not copied, so the OK handler writes the edited values back
        ' into it.
        m_objCardrec = objCardDetails
        txtCustomerName.Text = m_objCardrec.CardHolderName
        txtCardNo.Text = m_objCardrec.CardNumber
        txtCV2.Text = m_objCardrec.CV2
        txtEndDate.Text = m_objCardrec.CardExpiryDate
        txtStartDate.Text = m_objCardrec.StartDate
        txtIssueNo.Text = CStr(m_objCardrec.IssueNo)
        txtToken.Text = m_objCardrec.Token

    End Sub

    Private Sub m_objKeyboardInstance_OnPacketRecieved(sender As Object, e As EposDatabase.cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved

        m_Method = e.SwipeType
        Select Case m_Method
            Case cKeyboardWedge.ReaderTypes.CardSwipe
                Dim strField As String
                Dim iListFldNo As Integer
                Dim strExpDate As String
                Dim strSwapExpDate As String
                Dim blnReadHole2 As Boolean = False

                ' Track 1 is split on '^'. Field 0 is the card number, field 1 the holder name,
                ' and field 2 starts with the expiry. Empty fields are skipped but still advance
                ' the field counter.
                Dim aryData As String() = e.TrackData(1).Split("^"c)
                'Use data from hole 1
                iListFldNo = 0

                For Each strField In aryData

                    If strField.Length > 0 Then

                        Select Case iListFldNo

                            Case 0
                                ' Card No.
                                If strField.Length > 4 Then
                                    ' The number is taken only when it is longer than four
                                    ' characters and starts with "B". The B is dropped, and the
                                    ' flag stops track 2 from overwriting it.
                                    If Mid(strField, 1, 1) = "B" Then
                                        txtCardNo.SafeUpdateText(Mid(strField, 2))
                                        blnReadHole2 = True
                                    End If
                                End If

                            Case 1
                                ' Cardholder Name
                                txtCustomerName.SafeUpdateText(strField)

                            Case 2
                                ' Expiry
                                strExpDate = Mid(strField, 1, 4)

                                ' The two halves are swapped, so "2512" becomes "1225". Strings
                                ' shorter than four characters are shown unchanged.
                                If strExpDate.Length = 4 Then
                                    strSwapExpDate = Mid(strExpDate, 1, 2) 'strSwapExpDate store month 
                                    strExpDate = Mid(strExpDate, 3, 2) & strSwapExpDate
                                    'filp year month becauese at front end year month display in reverse format 

                                End If

                                txtEndDate.SafeUpdateText(strExpDate)
                                'Attempt reading from hole 2

                        End Select
                    End If

                    'Next entry
                    iListFldNo += 1
                Next

                ' Track 2 is split on '='. Only its first non-empty field is used, as the card
                ' number, when track 1 supplied none.
                Dim strHole2 As String() = e.TrackData(2).Split("="c)
                iListFldNo = 0

                For Each strField In strHole2

                    If strField.Length > 0 Then
                        If iListFldNo = 0 AndAlso Not blnReadHole2 Then
                            txtCardNo.SafeUpdateText(strField)

                        End If
                    End If
                    iListFldNo = iListFldNo + 1
                Next
        End Select

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim handled As Boolean = False
        ' Messages go to the open keyboard instance first, and the base form sees only those it
        ' did not handle.
        If (m_objKeyboardInstance IsNot Nothing AndAlso m_objKeyboardInstance.InstanceOpened) Then
            handled = m_objKeyboardInstance.WndProc(m)
        End If
        If (Not handled) Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception

            End Try
        End If
    End Sub

#End Region

End Class
