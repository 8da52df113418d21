''' <summary>
''' The loyalty card table: a card's customer and scheme.
''' </summary>
Public Class cLoyaltyCard
    Inherits cRecordset

    Public Sub New()
        MyBase.New("LoyaltyCard")
    End Sub

    ' The card's row (its Customer and SchemeNo), when the table holds it.
    Public Function FindCard(ByVal szCardNo As String) As Boolean
        Return Query("SELECT * FROM LoyaltyCard WHERE CardNo = @p0", True, szCardNo) AndAlso Not EOF
    End Function

End Class
