''' <summary>
''' Adds nothing to cRecordset; its whole behaviour is the base class's.
''' </summary>
Public Class cWebOrdersDetail
    Inherits cRecordset
End Class
