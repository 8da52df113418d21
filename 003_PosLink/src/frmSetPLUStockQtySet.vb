Imports EposDatabase

Public Class frmSetPLUStockQtySet

    Private m_bMinusVal As Boolean
    Private m_iTotal1 As Integer = 0
    Private m_iInitialBalance As Integer = 0
    Private m_iNewVal As Integer = 0
    Private m_szTypeText As String = ""

    Private Sub frmSelectEcr_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ' User pressed the CANCEL button.
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmSelectEcr_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' User pressed the OK button.
        CloseForm(DialogResult.OK)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

    End Sub

    ''' <summary>
    ''' The first UpdateTypeText call runs while m_iTotal1 is still 0, so the first label shows
    ''' iTotal1 once. Saving m_iTotal1 before that call would show it doubled.
    ''' </summary>
    Public Sub New(ByVal szTitle As String, ByVal szTypeText As String, ByVal iTotal1 As Integer, ByVal iTotalInStock As Integer, ByVal bMinusVal As Boolean, ByVal iMinRange As Integer, ByVal iMaxVal As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        ' Set the title of this form.
        Title = szTitle
        m_bMinusVal = bMinusVal

        m_iInitialBalance = iTotalInStock

        m_szTypeText = szTypeText

        ' Update the various text strings
        UpdateTypeText(iTotal1, True)

        ' Set up the valid range of values for the input dial.
        UpDownEx1.InitRange(iMinRange, iMaxVal, 0)

        ' Save the initally passed through value.
        m_iTotal1 = iTotal1

    End Sub

    Private Sub UpdateTypeText(ByVal iVal As Integer, ByVal bLoad As Boolean)
        Dim iLocalDisplayVal As Integer
        Dim iLocalTotal As Integer

        ' For example, 10 in stock with a dial value of 3 shows 7 when subtracting and 13 when
        ' adding.
        If m_bMinusVal = True Then
            ' Subtract
            iLocalDisplayVal = m_iInitialBalance - iVal
        Else
            ' Add
            iLocalDisplayVal = m_iInitialBalance + iVal
        End If

        ' On load the stock line always shows the starting balance.
        If bLoad = True Then
            iLocalDisplayVal = m_iInitialBalance
        End If

        ' For example, a passed total of 5 with a dial value of 3 shows 8.
        iLocalTotal = iVal + m_iTotal1

        ' Update the text in the two labels.
        SafeSetControlText(lblControl1, cUsrTxt.Txt(m_szTypeText) & ": " & iLocalTotal.ToString)
        SafeSetControlText(lblControl2, cUsrTxt.Txt("Total In Stock") & ": " & iLocalDisplayVal.ToString)

    End Sub

    Private Sub UpDownEx1_onValueChanged(sender As Object, e As CustomControl.UpDownEx.UpDownExArgs) Handles UpDownEx1.onValueChanged
        Dim iNewVal As Integer

        ' Get the current value of the input dial.
        iNewVal = cUtilities.StringToInt(e.Text)

        ' Did we get a new value ?
        If Not m_iNewVal = iNewVal Then

            ' Yes ! Save its new value.
            m_iNewVal = iNewVal

            ' Update the text on the form.
            UpdateTypeText(m_iNewVal, False)

        End If

    End Sub

    ''' <summary>
    ''' Returns 0 until the dial reports a different value.
    ''' </summary>
    Public ReadOnly Property SelectedValue() As Integer
        Get
            Return m_iNewVal
        End Get
    End Property

End Class
