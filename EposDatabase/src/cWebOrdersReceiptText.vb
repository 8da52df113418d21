''' <summary>
''' Declares nothing beyond cRecordset, whose members supply all its behaviour.
''' </summary>
Public Class cWebOrdersReceiptText
    Inherits cRecordset
End Class
