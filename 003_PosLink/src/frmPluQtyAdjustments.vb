' Maintains PLU quantity adjustment reason codes, one per offset, in the reason-code table under
' the PLU adjustment reason type. LoadRecord must run first because it sets the current offset,
' which SaveRecord and DeleteRecord use as the reason number. It fills the description and
' disabled controls from the stored row, or from blank defaults if there is none. The OK and
' Delete buttons call SaveRecord and DeleteRecord and ignore their results.
Imports EposDatabase

Public Class frmPluQtyAdjustments

    Private m_rstReasons As New cReasonCodes

    Public Sub New()
        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        ' Removes every row with this reason type and number, then drops the cached copy keyed as
        ' type, colon, offset so later lookups miss it.
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.PLUADJUSTMENTSREASONS & " AND " & _
                                                          "ReasonNo=" & m_lCurrentOffset)
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.PLUADJUSTMENTSREASONS & ":" & m_lCurrentOffset)

    End Function

    Public Overrides Function SaveRecord() As Boolean

        'Either open the current record
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.PLUADJUSTMENTSREASONS, m_lCurrentOffset, False) Then
            ' Key fields are written only for a new row; an existing row keeps its type and number
            ' and is edited in place.
            m_rstReasons.Edit()
        Else
            'OR create a new one
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.PLUADJUSTMENTSREASONS)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        'Set the record's items
        m_rstReasons.SetFields("Description", txtDescription.Text)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)

        m_rstReasons.Update()
        m_rstReasons.Close()

        SaveRecord = True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        Dim rstAdjustments As New cAdjustments
        Dim objRec As cReasonCodesRec

        If m_rstReasons.Find(cReasonCodes.eReasonCodes.PLUADJUSTMENTSREASONS, m_lCurrentOffset, True) Then
            objRec = New cReasonCodesRec
            Call objRec.InitFromDatabase(m_rstReasons)
            Me.DELETEButtonVisible = True
        Else
            objRec = New cReasonCodesRec
            Me.DELETEButtonVisible = False
        End If
        m_rstReasons.Close()

        txtDescription.Text = objRec.Description

        chkDisabled.Checked = objRec.m_bDisabled

        LoadRecord = True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub

End Class
