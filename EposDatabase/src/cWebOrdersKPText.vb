''' <summary>
''' An empty subclass of cRecordset: every working member is inherited.
''' </summary>
Public Class cWebOrdersKPText
    Inherits cRecordset
End Class
