' Asks whether a reserved table is being seated for its booking or for another party or walk-in.
' Both keys close the form with OK, so the caller must read KeyResult to tell the two apart.
Imports EposDatabase
Imports CustomControl


Public Class frmTableReservationConfirm

    Enum eKeyResult
        eNONE
        eConfirm
        eOtherWalkin
    End Enum

    Private m_objRec As cResTableInterface.cCheckStatusInfo
    Private m_eResult As eKeyResult

    Public Sub New(ByVal objBooking As cResTableInterface.cCheckStatusInfo)

        m_objRec = objBooking
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Title = cUsrTxt.Txt("Table") & " " & m_objRec.TableNo
        ' Hours and minutes are zero-padded, so a booking at 9:05 shows as "09:05".
        Me.Prompt = "You Are Seating Table " & m_objRec.TableNo & vbCrLf & "Booking Time " & m_objRec.m_dtBookingTime.Hour.ToString.PadLeft(2, "0"c) & ":" & m_objRec.m_dtBookingTime.Minute.ToString.PadLeft(2, "0"c)

        'CONFIRM
        Me.KeyPadControl1.InitKey(1, 1, cGlobalOptions.GetOption.m_ButtonColour, True, 29, "Confirm", Nothing, 3, False, 1, String.Empty, Nothing, 1)
        Me.KeyPadControl1.InitKey(2, 1, cGlobalOptions.GetOption.m_ButtonColour, True, 29, "Other/Walk In", Nothing, 3, False, 1, String.Empty, Nothing, 2)
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As System.Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton

        ' Column 1 is Confirm and column 2 is Other/Walk In; any other column leaves the result at
        ' eNONE but still closes the form.
        Select Case e.Col

            Case 1
                m_eResult = eKeyResult.eConfirm

            Case 2
                m_eResult = eKeyResult.eOtherWalkin

        End Select
        Me.CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    ReadOnly Property KeyResult() As eKeyResult
        Get
            Return m_eResult
        End Get
    End Property
End Class
