''' <summary>
''' Shows a reservation dialog that edits the reservation record passed in by the caller and returns
''' it through ReservationRecord. The constructor fills the name and covers boxes from the record,
''' and the GotFocus handlers point the on-screen keyboard at whichever box is active. Pressing OK
''' or the keyboard's Enter key copies both boxes back into the record and closes with OK, while
''' Cancel closes without writing anything back.
''' </summary>
Public Class frmReserveTable
    Public Sub New(ByVal objReservationRec As EposDatabase.cReservationRec)
        ' This call is required by the Windows Form Designer.
        m_objRec = objReservationRec
        InitializeComponent()

        Title = EposDatabase.cUsrTxt.Txt("Reserve Table") & " " & m_objRec.m_TableNo

        InputKeyboard1.FocusControl = txtCustomerName

        txtCustomerName.Text = m_objRec.m_szCustomerName
        ' Zero or negative covers show an empty box rather than 0, so the user starts from a blank
        ' field.
        If m_objRec.m_lCovers > 0 Then
            txtCovers.Text = m_objRec.m_lCovers
        Else
            txtCovers.Text = String.Empty
        End If

        If gblOptions.cThisECR IsNot Nothing Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.SCR_BEEP_DISABLED)

        End If
    End Sub

    Private Sub frmReserveTable_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
        txtCustomerName.Focus()
    End Sub

    Private Sub frmReserveTable_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        txtCustomerName.Focus()

    End Sub

    Private Sub frmReserveTable_OnCancelPressed(sender As Object, e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private m_lTableNo As Long = 0
    Private m_objRec As EposDatabase.cReservationRec

    Public ReadOnly Property ReservationRecord() As EposDatabase.cReservationRec
        Get
            Return m_objRec
        End Get
    End Property

    Private Sub frmReserveTable_OnOKPressed(sender As Object, e As System.EventArgs) Handles Me.OnOKPressed
        Try
            ' The covers text is converted to a number on assignment. Text that cannot convert,
            ' such as an empty box or letters, throws, and covers then falls back to 0. For
            ' example, "4" stores 4 and "" stores 0.
            m_objRec.m_lCovers = txtCovers.Text
        Catch ex As Exception
            m_objRec.m_lCovers = 0
        End Try

        m_objRec.m_szCustomerName = txtCustomerName.Text

        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Enter on the on-screen keyboard saves the same way as OK, with the same fallback to 0
    ''' covers.
    ''' </summary>
    Private Sub InputKeyboard1_OnButtonEnter(sender As Object, e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        Try
            m_objRec.m_lCovers = txtCovers.Text
        Catch ex As Exception
            m_objRec.m_lCovers = 0
        End Try

        m_objRec.m_szCustomerName = txtCustomerName.Text
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub txtCovers_GotFocus(sender As Object, e As EventArgs) Handles txtCovers.GotFocus

        InputKeyboard1.FocusControl = txtCovers

    End Sub

    Private Sub txtCustomerName_GotFocus(sender As Object, e As EventArgs) Handles txtCustomerName.GotFocus
        InputKeyboard1.FocusControl = txtCustomerName
    End Sub
End Class
