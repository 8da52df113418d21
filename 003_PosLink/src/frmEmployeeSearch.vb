' A popup form collects employee search criteria from three text boxes: code, first name and last
' name. Pressing OK, the on-screen keyboard's Enter key or Enter in any box runs onOK. onOK turns
' each non-empty box into an EmployeeSearchField in m_arrSearchFields and then closes the form
' with OK. The caller reads that array afterwards. Focus events keep the on-screen keyboard typing
' into whichever box is active.
Option Explicit On
Imports EposDatabase.cUsrTxt
Imports SoapApis.Loyalty

Public Class frmEmployeeSearch
    Inherits frmPopupBase

    ''' <summary>
    ''' Stays Nothing until a non-empty value is added, and entries keep the order in which they
    ''' were added.
    ''' </summary>
    Public m_arrSearchFields As EmployeeSearchField()

    Private Sub OnCancel()
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Null or zero-length values are ignored, and any other value grows the array by one.
    ''' </summary>
    Public Sub AddSearch(ByVal szField As String, ByVal szVal As String, ByVal bString As Boolean)
        If (Not szVal Is Nothing AndAlso szVal.Length > 0) Then
            Dim nIndex As Integer = 0
            If (m_arrSearchFields Is Nothing) Then
                nIndex = 0
            Else
                nIndex = m_arrSearchFields.Length
            End If

            ' ReDim takes an upper bound, so the new length is nIndex + 1. For example, two
            ' entries give nIndex 2 and a length of 3. Preserve keeps the earlier entries.
            ReDim Preserve Me.m_arrSearchFields(nIndex)
            Me.m_arrSearchFields(nIndex) = New EmployeeSearchField
            Me.m_arrSearchFields(nIndex).m_bString = bString
            Me.m_arrSearchFields(nIndex).m_szField = szField
            Me.m_arrSearchFields(nIndex).m_szVal = szVal
        End If
    End Sub

    Public Sub onOK()
        ' If all three boxes are blank, the OK result comes with m_arrSearchFields still Nothing.
        Me.AddSearch("EmployeeID", Me.txtCode.Text, True)
        Me.AddSearch("FirstName", Me.txtFirstName.Text, True)
        Me.AddSearch("LastName", Me.txtLastName.Text, True)

        CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmPLUSearch_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmPLUSearch_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        onOK()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs)
        OnCancel()
    End Sub

    Public Sub New(ByVal szTitle As String)
        Me.m_arrSearchFields = Nothing
        InitializeComponent()
        Me.Title = Txt(szTitle)
        ' Typing starts in the code box until another box takes focus.
        Me.InputKeyboard1.FocusControl = Me.txtCode
        If (Not gblOptions.cThisECR Is Nothing) Then
            ' The keyboard beep follows the terminal flag only when a terminal record is loaded.
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableButtonKeyBeep)
        End If
    End Sub

    Private Sub txtFirstName_OnFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtFirstName.OnFocus
        InputKeyboard1.FocusControl = txtFirstName
    End Sub

    Private Sub txtLastName_OnFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtLastName.OnFocus
        InputKeyboard1.FocusControl = txtLastName
    End Sub

    Private Sub txtCode_OnFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.OnFocus
        InputKeyboard1.FocusControl = txtCode
    End Sub


    ''' <summary>
    ''' Enter here behaves like OK.
    ''' </summary>
    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        onOK()
    End Sub

    Private Sub txtFirstName_OnEnterKeyPressed(ByVal sender As Object, ByVal e As EventArgs) Handles txtFirstName.OnEnterKeyPressed
        onOK()
    End Sub

    Private Sub txtLastName_OnEnterKeyPressed(ByVal sender As Object, ByVal e As EventArgs) Handles txtLastName.OnEnterKeyPressed
        onOK()
    End Sub

    Private Sub txtCode_OnEnterKeyPressed(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.OnEnterKeyPressed
        onOK()
    End Sub
End Class
