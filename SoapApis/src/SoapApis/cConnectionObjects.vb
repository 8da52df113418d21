Namespace SoapApis

    ''' <summary>
    ''' Settings a terminal sends in its service key: eOpenOn, when the table reservation service
    ''' opens a booking's table.
    ''' </summary>
    Public Class cConnectionObjects

        Public Enum eOpenOn
            CheckInOut
        End Enum

    End Class

End Namespace
