Namespace FontCombo
    Public Class FontComboBox
        Inherits ComboBox
        Public Property FontSize As Integer
        Public Property SampleString As String
    End Class
End Namespace
