Public Class cOpos

    Public Class cOposDevice

        Public Enum eOposDeviceType
            CASHDRAWER
            eCashDraw
            ePrinter
            MicroMSR
            Scanner
        End Enum

    End Class

    Public Class cOPOSDrawerResult
    End Class

    Public Class cOPOSMSRResult
    End Class

    Public Class cOPOSResult
    End Class

    Public Class cOPOSScannerResult
    End Class

End Class
