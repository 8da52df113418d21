''' <summary>
''' Asks for a new barcode and rejects it when the barcodes table already holds it, showing the PLU
''' number that owns it; the OK button and the Enter key both run OnOK, which leaves an accepted
''' code in m_szBarcode, while cancelling empties it.
''' </summary>
Public Class frmAddBarcode
    Public m_szBarcode As String

    '? Event Handlers

    '>>>
    Private Sub frmAddBarcode_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        m_szBarcode = String.Empty
    End Sub

    Private Sub frmForm_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        OnOK(e.Cancel)
    End Sub

    Public Sub OnOK(ByRef bCancel As Boolean)
        Dim oBarcodes As New EposDatabase.cBarcodes

        ' Single quotes are doubled so the text stays inside the quoted filter, e.g. O'Neil
        ' becomes 'O''Neil'.
        If oBarcodes.Find("Barcode = '" & Replace(txtBarcode.Text, "'", "''") & "'", False) Then
            Dim oMsg As New frmMsgBox("Cannot Add Barcode", "Barcode Exists On Plu " & oBarcodes.LongValue("PLUNo"))

            oMsg.initOK()

            oMsg.ShowDialog()

            oMsg.Dispose()

            ' Keeps the dialog open so the user can change the code.
            bCancel = True

        Else
            m_szBarcode = txtBarcode.Text
            bCancel = False
        End If

        oBarcodes.Close()
    End Sub
    '<<<

    '>>>
    Private Sub frmAddBarcode_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        txtBarcode.Focus()
    End Sub
    '<<<

    '? Constructor 
    Public Sub New()
        InitializeComponent()

        m_bDoesNotBroadcast = True

    End Sub

    ''' <summary>
    ''' Closes the form only when OnOK accepted the code.
    ''' </summary>
    Private Sub txtBarcode_OnEnterKeyPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBarcode.OnEnterKeyPressed
        Dim bCancel As Boolean = False

        OnOK(bCancel)

        If Not bCancel Then
            CloseForm(Windows.Forms.DialogResult.OK)
        End If

    End Sub
End Class
