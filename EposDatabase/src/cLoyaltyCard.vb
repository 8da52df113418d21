''' <summary>
''' The loyalty card table: a card's customer and scheme.
''' </summary>
Public Class cLoyaltyCard
    Inherits cRecordset
End Class
