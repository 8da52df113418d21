''' <summary>The adjustment record (cAdjustmentsItem) under another of the names the till's code gives it.</summary>
Public Class cAdjustmentRec
    Inherits cAdjustmentsRec
End Class
