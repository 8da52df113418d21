Public Class DesEncryption
End Class
