''' <summary>
''' A recordset type that adds nothing to cRecordset's own members.
''' </summary>
Public Class cOptionsDet
    Inherits cRecordset
End Class
