' A prompt group with its number, description and prompt text, which collects one button per
' detail record through AddDetail.
Namespace Classes.OrderGenie
Public Class PluPromptGroupsRec

    Public Property promptGroupNo As Long
    Public Property promptGroupDescription As String
    Public Property prompt As String
    Public Property buttons As List(Of PluPromptButtonRec)

    Public Sub AddDetail(objRec As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec)
        ' The list is created on the first call; each detail appends a button in call order,
        ' copying its text, prompt type and offset, with no duplicate check.
        If Me.buttons Is Nothing Then Me.buttons = New List(Of PluPromptButtonRec)
        Dim objExtended As New PluPromptButtonRec
        objExtended.buttonText = objRec.m_szButtonText
        objExtended.buttonType = objRec.m_ePromptType
        objExtended.offset = objRec.m_lOffset
        Me.buttons.Add(objExtended)
    End Sub

End Class
End Namespace
