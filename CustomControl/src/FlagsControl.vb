Public Class FlagsControl
    Inherits UserControl
    Public Event OnFlagChange(ByVal sender As Object, ByVal e As EventArgs)

    Public Property Flag As Long
    Public Property SingleColMode As Boolean
    Private m_objDescriptions As New Dictionary(Of Integer, String)

    ''' <summary>Flag bit iBit (1 = the lowest bit of Flag).</summary>
    Public Function FlagValue(ByVal iBit As Integer) As Boolean
        Return (Flag And (1L << (iBit - 1))) <> 0
    End Function

    Public Sub SetFlagValue(ByVal iBit As Integer, ByVal bValue As Boolean)
        Dim lOld As Long = Flag
        If bValue Then
            Flag = Flag Or (1L << (iBit - 1))
        Else
            Flag = Flag And Not (1L << (iBit - 1))
        End If
        If Flag <> lOld Then
            Me.Invalidate()
            RaiseEvent OnFlagChange(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>The text shown beside flag bit iBit.</summary>
    Public Sub SetFlagText(ByVal iBit As Integer, ByVal szText As String)
        m_objDescriptions(iBit) = szText
        Me.Invalidate()
    End Sub

    Public Sub ClearFlagDescriptions()
        m_objDescriptions.Clear()
        Me.Invalidate()
    End Sub
End Class
