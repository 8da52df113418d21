''' <summary>A modifier (size, portion ...): its number, description, the factor it multiplies quantity by, and text put before and after the item.</summary>
Public Class cModifiersRec

    Public Property ModifierNo As Integer
    Public Property Description As String = String.Empty
    Public Property Factor As Double
    Public Property ItemPrefix As String = String.Empty
    Public Property ItemSuffix As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        ModifierNo = objRs.IntValue("ModifierNo")
        Description = objRs.StringValue("Description")
        Factor = objRs.DoubleValue("Factor")
        ItemPrefix = objRs.StringValue("ItemPrefix")
        ItemSuffix = objRs.StringValue("ItemSuffix")
    End Sub

End Class
