Partial Public Class cUtilities

    Public Class cMonitorBrightnessLevel
    End Class

    Public Enum StrengthType
        En_US_NONE
    End Enum

End Class
