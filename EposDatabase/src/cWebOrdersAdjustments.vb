''' <summary>
''' Declares no members of its own; all it does comes from cRecordset.
''' </summary>
Public Class cWebOrdersAdjustments
    Inherits cRecordset
End Class
