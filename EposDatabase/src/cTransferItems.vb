Public Class cTransferItems
End Class
