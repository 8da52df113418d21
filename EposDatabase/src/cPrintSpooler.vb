Public Class cPrintSpooler
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PrintSpooler")
    End Sub

End Class
