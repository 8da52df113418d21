Public Class cUSBPortMappings
End Class
