' Edits the description and disabled flag of one staff job reason code, keyed by the reason type
' StaffJob and the current offset. LoadRecord must run first: it sets m_lCurrentOffset, which
' SaveRecord and DeleteRecord both use as the record number. The OK and Delete events from the
' base form route to SaveRecord and DeleteRecord. All three methods share one reason-codes object.
Imports EposDatabase

Public Class frmTAJobCodes
    Inherits frmProgramBase

    ''' <summary>
    ''' Shared by load, save and delete; LoadRecord and SaveRecord close it after each use.
    ''' </summary>
    Private m_rstReasons As New EposDatabase.cReasonCodes

#Region "Overriding Functions"

    Public Sub New()
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.StaffJob & " AND ReasonNo=" & m_lCurrentOffset)
        ' Drops the cached copy under the key "type:number", so offset 5 gives the StaffJob value
        ' followed by ":5".
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.StaffJob & ":" & m_lCurrentOffset)
    End Function
    'DeleteRecord
    'execute sql to delete record.
    'no form unloading is done!!!

    Public Overrides Function SaveRecord() As Boolean
        ' An existing row is edited in place; only a new row needs its two key fields set.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.StaffJob, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.StaffJob)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)
        m_rstReasons.SetFields("Description", txtDescription.Text)
        ' SaveRecord returns True whatever happens here.
        m_rstReasons.Update()
        m_rstReasons.Close()
        Return True
    End Function
    'SaveRecord
    'save record that we being edited/added.
    'no form unloading!

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        If m_rstReasons.Find(cReasonCodes.eReasonCodes.StaffJob, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            txtDescription.Text = String.Empty
            chkDisabled.Checked = False
            ' With no stored record there is nothing to delete, so the Delete button is hidden.
            DELETEButtonVisible = False
        End If
        m_rstReasons.Close()
        Return True
    End Function
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        'if DELETE button was pressed, delete the record!
        Me.DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        ' Saves only; the form is not unloaded here.
        SaveRecord()
        Return
    End Sub
#End Region
End Class
