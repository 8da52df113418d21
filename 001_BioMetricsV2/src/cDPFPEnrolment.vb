' Thin subclass of the DPFP enrollment class with only a default constructor.
Imports DPFP.Processing

Public Class cDPFPEnrolment
    Inherits Enrollment

    Public Sub New()
        MyBase.New()
    End Sub
End Class
