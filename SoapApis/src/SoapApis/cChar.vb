Namespace SoapApis

    ''' <summary>
    ''' The control characters the services' keys are joined with.
    ''' </summary>
    Public Class [cChar]

        ''' <summary>End of text (ASCII 3).</summary>
        Public Const cETX As Char = ChrW(3)

    End Class

End Namespace
