Partial Public Class cUtilities

    Public Class cCompressByteArrayResult
    End Class

    Public Class cDecompressBytesResult
    End Class

    Public Class cMonitorBrightnessLevel
    End Class

    Public Class cMotherBoardInfo
    End Class

    Public Enum ePaymentGatewayResultCode
        RC_OK
    End Enum

    Public Class SerializeResult
    End Class

    Public Enum StrengthType
        En_US_NONE
    End Enum

End Class
