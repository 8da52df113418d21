' Popup dialog that gathers the details of a new ledger or deposit for a chosen customer and
' returns them as a ledger/deposit list record. The constructor stores the mode, customer and
' location, adjusts the title and visible fields to the mode, and seeds the date range. Pressing
' OK builds the record from the form controls and the customer, then closes with OK. Cancel closes
' without building one.
Partial Public Class frmAddNewStockNetSelectLedgerDeposit
    Inherits PosLink.frmPopupBase
    Public Enum enumMode
        eLedger
        eDeposit
    End Enum
    Dim m_eMode As enumMode
    Dim m_dValueToUse As Double = 0.0
    Dim m_objCustomerRec As EposDatabase.cCustomerInfo = Nothing
    ''' <summary>
    ''' Remains Nothing until OK is pressed, so a caller reading LedgerDepositListRec after Cancel
    ''' gets Nothing.
    ''' </summary>
    Dim m_objRet As SoapApis.LedgerReference.cLedgerDepositListRec
    Dim m_szLocation As String = String.Empty
    Public ReadOnly Property LedgerDepositListRec() As SoapApis.LedgerReference.cLedgerDepositListRec
        Get
            Return m_objRet
        End Get
    End Property

    Public Sub New(ByVal szLocation As String, ByVal dValueToUse As Double, ByVal eMode As enumMode, ByVal objSelectedRec As EposDatabase.cCustomerInfo)

        m_eMode = eMode
        m_objCustomerRec = objSelectedRec
        m_szLocation = szLocation
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_dValueToUse = dValueToUse

        ' Ledger mode hides the party size and end date controls. Deposit mode shows party size
        ' but leaves the end date controls as the designer set them.
        Select Case m_eMode
            Case enumMode.eLedger
                Me.Title = EposDatabase.cUsrTxt.Txt("Enter New Ledger Details")
                txtNoInParty.Visible = False
                lblNoInParty.Visible = False
                txtDateTo.Visible = False
                lblActiveUntil.Visible = False
            Case enumMode.eDeposit
                Me.Title = EposDatabase.cUsrTxt.Txt("Enter New Deposit Details")
                txtNoInParty.Visible = True
                lblNoInParty.Visible = True
        End Select
        ' Start is the current hour with minutes dropped (14:37 becomes 14:00 today), and end is
        ' 23:59 today.
        Me.txtDateFrom.DateTimeValue = New DateTime(Date.Now.Year, Date.Now.Month, Date.Now.Day, Date.Now.Hour, 0, 0)
        Me.txtDateTo.DateTimeValue = New DateTime(Date.Now.Year, Date.Now.Month, Date.Now.Day, 23, 59, 0)
    End Sub

    Private Sub frmAddNewStockNetSelectLedgerDeposit_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmAddNewStockNetSelectLedgerDeposit_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Me.m_objRet = New SoapApis.LedgerReference.cLedgerDepositListRec
        Me.m_objRet.m_szDescription = txtDescription.Text
        Me.m_objRet.m_dtDateFrom = txtDateFrom.DateTimeValue
        Me.m_objRet.m_dtDateTo = txtDateTo.DateTimeValue
        ' The customer passed to the constructor must not be Nothing, because its fields are
        ' copied here.
        Me.m_objRet.m_lCustomerNo = m_objCustomerRec.m_lCustomerNo
        Me.m_objRet.m_szAddress1 = m_objCustomerRec.m_szAddress1
        Me.m_objRet.m_szAddress2 = m_objCustomerRec.m_szAddress2
        Me.m_objRet.m_szAddress3 = m_objCustomerRec.m_szAddress3
        Me.m_objRet.m_szAddress4 = m_objCustomerRec.m_szAddress4
        Me.m_objRet.m_szCompanyName = m_objCustomerRec.m_szCompanyName
        Me.m_objRet.m_szEmail = m_objCustomerRec.m_szEmail
        Me.m_objRet.m_szForename = m_objCustomerRec.m_szFirstName
        Me.m_objRet.m_szSurname = m_objCustomerRec.m_szLastName
        Me.m_objRet.m_szTelephoneNo = m_objCustomerRec.m_szPhone
        Me.m_objRet.m_szTitle = m_objCustomerRec.m_szTitle
        Me.m_objRet.m_szLocation = Me.m_szLocation
        Me.m_objRet.m_bEnabledOnPOS = True
        ' Party size is copied only in deposit mode. Ledger records leave it unset.
        If Me.m_eMode = enumMode.eDeposit Then
            Me.m_objRet.m_iNoInParty = CInt(txtNoInParty.LongValue)
        End If
        Me.m_objRet.m_szInternalRef = txtInternalRef.Text
        Me.CloseForm(DialogResult.OK)
    End Sub

    Private Sub txtDateFrom_OnPopUpOK(ByVal sender As Object, ByVal e As CustomControl.InputBox.cInputEventArgs) Handles txtDateFrom.OnPopUpOK
        ' Moves the end to 23:59 on the newly chosen start day and ignores the start's time. For
        ' example, a start of 10:00 on any day gives an end of 23:59 that same day.
        Me.txtDateTo.DateTimeValue = New DateTime(txtDateFrom.DateTimeValue.Year, txtDateFrom.DateTimeValue.Month, txtDateFrom.DateTimeValue.Day, 23, 59, 0)
    End Sub
End Class
