' Edits one delivery location mapping row, keyed by Offset, through the form's code, delivery
' location, mapping type and mapping offset fields. LoadRecord stores the offset in
' m_lCurrentOffset, finds the row and fills the controls. SaveRecord and DeleteRecord then act on
' the row for that stored offset, so LoadRecord has to run first. The base form's OK and Delete
' events call SaveRecord and DeleteRecord.
Option Explicit On
Option Strict On

Imports EposDatabase

Public Class frmDeliveryLocationMappings

    Private m_rst As New cDeliveryLocationMappings

    Public Sub New()

        InitializeComponent()

        ' The combo is filled before any load, so LoadRecord's SelectedItemData assignment has
        ' items to match the stored MappingType against.
        cDeliveryLocationMappings.InitTypesCombo(comMappingType)

    End Sub


    Public Overrides Function DeleteRecord() As Boolean
        ' The result depends only on DeleteALL. The cache entry is dropped afterwards under the
        ' offset as text, so offset 12 removes key "12".
        Dim bRet As Boolean = m_rst.DeleteALL("Offset = " & m_lCurrentOffset)
        m_rst.RemoveCacheRec(CStr(m_lCurrentOffset))
        Return bRet
    End Function

    Public Overrides Function SaveRecord() As Boolean

        With m_rst


            'Write a new record
            If .Find("Offset = " & m_lCurrentOffset, False) Then
                .Edit()
            Else
                ' Only a new row needs its Offset key written; an edited row already has it.
                .AddNew()
                .SetFields("Offset", m_lCurrentOffset)
            End If

            .SetFields("MappingType", comMappingType.SelectedItemData)
            .SetFields("MappingOffset", txtMappingOffset.LongValue)
            .SetFields("Code", txtCode.Text)
            .SetFields("DeliveryLocation", txtDeliveryLocation.Text)


            .Update()
            .Close()
        End With

        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = CStr(m_lCurrentOffset)

        With m_rst

            ' When there is no row, the controls keep their current contents and Delete is hidden
            ' because there is nothing to remove.
            If .Find("Offset = " & m_lCurrentOffset, False) Then
                txtCode.Text = .StringValue("Code")
                txtDeliveryLocation.Text = .StringValue("DeliveryLocation")

                comMappingType.SelectedItemData = .IntValue("MappingType")
                txtMappingOffset.Text = CStr(.LongValue("MappingOffset"))

                DELETEButtonVisible = True
            Else
                'Here just set the value

                DELETEButtonVisible = False
            End If
            .Close()
        End With

        Return True
    End Function


    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class
