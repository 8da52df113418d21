' Edits one reason-code record of the discount/adjustment reason type, keyed by the number that
' LoadRecord stores in m_lCurrentOffset. The base form calls LoadRecord first, then its OK and
' Delete events run SaveRecord or DeleteRecord against that same number through the shared
' m_rstReasons recordset. The constructor fills the adjustment-group combo before any record
' loads, so LoadRecord can select the stored group.
Imports EposDatabase

Partial Public Class frmCompReasons
    Inherits frmProgramBase

    ''' <summary>
    ''' Shared by load, save and delete; LoadRecord and SaveRecord each call Close on it once they
    ''' are done.
    ''' </summary>
    Private m_rstReasons As New cReasonCodes

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Dim rstAdj As New cAdjustMentGroups
        rstAdj.InitCombo(comAdjustmentGroup, "All")

    End Sub


    Public Overrides Function DeleteRecord() As Boolean
        Dim bOK As Boolean
        ' Deletes every row with reason type 1 and the current number, then drops the matching
        ' cache entry, e.g. number 5 gives the key "1:5".
        bOK = m_rstReasons.DeleteALL("ReasonType=" & CStr(1) & " AND ReasonNo=" & m_lCurrentOffset)
        m_rstReasons.RemoveCacheRec(CStr(1) & ":" & CStr(m_lCurrentOffset))
        Return bOK
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' An existing record is edited in place; otherwise a new row gets its two key fields here
        ' before the common fields below are written.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eDiscountReasonsAdjustment, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.eDiscountReasonsAdjustment)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        m_rstReasons.SetFields("Description", txtDescription.Text)
        m_rstReasons.SetFields("ItemData", comAdjustmentGroup.SelectedItemData)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)
        m_rstReasons.Update()
        ' Returns True whatever Update did.
        m_rstReasons.Close()
        Return True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim objRec As cReasonCodesRec
        ' Stored so the later SaveRecord or DeleteRecord call works on this same record.
        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset
        ' Found: the record is copied from the database and Delete is offered. Not found: a blank
        ' record fills the controls and Delete is hidden.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eDiscountReasonsAdjustment, m_lCurrentOffset, False) Then
            objRec = New cReasonCodesRec
            objRec.InitFromDatabase(m_rstReasons)

            DELETEButtonVisible = True

        Else
            objRec = New cReasonCodesRec
            DELETEButtonVisible = False
        End If
        ' Closed before the controls are filled, which read only from objRec.
        m_rstReasons.Close()

        txtDescription.Text = objRec.Description
        comAdjustmentGroup.SelectedItemData = objRec.LongItemData
        chkDisabled.Checked = objRec.m_bDisabled

        Return True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed

        DeleteRecord()

    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles MyBase.OnOKPressed

        SaveRecord()

    End Sub

End Class
