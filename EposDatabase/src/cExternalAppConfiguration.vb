Public Class cExternalAppConfiguration
    Inherits cRecordset

    Public Class cExterNalAppConfigRec

        Public Enum eAppType
            Acrelec_KioskComms
            eAppKiosk
            eAppWeb
            eKPApp
            ePosLink
            PPNET
        End Enum

    End Class

End Class
