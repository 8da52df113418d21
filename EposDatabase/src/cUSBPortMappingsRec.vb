Public Class cUSBPortMappingsRec
End Class
