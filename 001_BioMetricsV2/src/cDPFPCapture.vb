' Thin subclass of the DPFP capture class that passes its two constructors through to the base.
Imports DPFP.Capture

Public Class cDPFPCapture
    Inherits Capture

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal CapturePriority As Priority)
        MyBase.New(CapturePriority)
    End Sub

End Class
