''' <summary>
''' Edits a single no-sale reason record, keyed by the no-sale reason type and a reason number.
''' LoadRecord stores that number in m_lCurrentOffset and fills the description and disabled
''' controls. Pressing OK saves through SaveRecord and pressing delete removes through DeleteRecord,
''' both reusing that stored number, so LoadRecord must run first.
''' </summary>
Public Class frmNoSaleReasons

    Private m_rstReasons As New EposDatabase.cReasonCodes

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Dim fReturn As Boolean = False

        fReturn = m_rstReasons.DeleteALL("ReasonType=" & EposDatabase.cReasonCodes.eReasonCodes.NoSaleReasonCodes & " AND ReasonNo=" & m_lCurrentOffset)
        ' Drops the cached copy, keyed as reason type, a colon, then reason number, for the same
        ' record the delete targeted.
        m_rstReasons.RemoveCacheRec(EposDatabase.cReasonCodes.eReasonCodes.NoSaleReasonCodes & ":" & m_lCurrentOffset)

        Return fReturn
    End Function
    Public Overrides Function SaveRecord() As Boolean
        ' Acts as an upsert: an existing record is edited, otherwise a new one is added.
        If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.NoSaleReasonCodes, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            ' Key fields are written only for a new record, so an edit never changes them.
            m_rstReasons.SetFields("ReasonType", EposDatabase.cReasonCodes.eReasonCodes.NoSaleReasonCodes)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If
        m_rstReasons.SetFields("Description", txtDescription.Text)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)
        m_rstReasons.Update()
        m_rstReasons.Close()

        Return True

    End Function
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.NoSaleReasonCodes, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            txtDescription.Text = String.Empty
            chkDisabled.Checked = False
            ' Nothing is stored for this number yet, so delete is hidden.
            DELETEButtonVisible = False
        End If
        m_rstReasons.Close()

        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub frmNoSaleReasons_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
