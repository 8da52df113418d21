Public Class cUSBPortMappings
    Inherits cRecordset

    Public Sub New()
        MyBase.New("USBPortMappings")
    End Sub

End Class
