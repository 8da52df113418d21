''' <summary>
''' Thin subclass of the DPFP feature extractor with only a default constructor.
''' </summary>
Public Class cDPFPFeatureExtraction
    Inherits DPFP.Processing.FeatureExtraction

    Public Sub New()
        MyBase.New()
    End Sub
End Class
