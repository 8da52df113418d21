''' <summary>The dietary suitabilities a PLU can carry (offset, description, short name, icon, thumbnail, tooltip).</summary>
Public Class cDietarySuitability
    Inherits cRecordset

    Public Sub New()
        MyBase.New("DietarySuitability")
    End Sub

End Class
