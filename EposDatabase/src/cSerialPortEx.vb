Public Class cSerialPortEx
End Class
