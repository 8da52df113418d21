Public Class cEFTDevices
    Inherits cRecordset

    Public Enum eEftMode
        eEftModeCreditSale
        eManual
        ePreAuth
        eStandAlone
        eTest
        Netreveal_EFT
        PayAtTableMode
        PC
        ServerActive
    End Enum

    Public Enum eEFTSystem
        eNone
        Adyen_BFC
        eAdyen
        eAdyenCloud
        eCardSave
        eCASHE
        eChipDNA
        eCommidea
        eCyberShildTRX3
        eDeviceVerifonePayAtTable
        eDigitalRiverSS30
        eDojo
        eEFTConnect
        eElavon
        eeService
        eEServiceEFT
        EFT_PAYSENSE_HOSPITALITY
        EFTNone
        EFTv3
        eGeneric_Smart_Pay
        eGlobalPay
        eGuardian
        eGuestPay
        eHosted
        eIngenicoBlueMini
        eIntegratedPDQ
        eIsGate
        eManual
        eOcius
        eOciusHosted
        eOnlinePayments
        eOTTEmvSpectre
        ePAXEFT
        ePaymentSense
        ePaymentSenseConnect
        ePayScence
        ePaySenceConnect
        ePaySense
        ePayStation
        ePayWareCloud
        ePayWareCloudUk
        eSagem
        eSentinel
        eSentinelHosted
        eService5
        eServiceEFT
        eSquare
        eStandalone
        eStratus
        eSumUp
        eTeya
        eTeyaConnect
        eTower
        eTyro
        eVerifone
        eVerifoneEngage
        eVerifoneEngageHosted
        eVerifonePoint
        eWallMountMax
        eWorldPay
        eWorldPayAtTable
        eWorldPayFixedPed
        eZettle
        ieChipAndPin
        PayScense
        RMS
        Verifone_CP
        Verifone_Engage5_Taste_Hosp
        VeriFoneCtlsPsdk
        WorldPay
        WorldPayPosDriver
    End Enum

    Public Enum ePaySenseTerminalType
        ePayPoint
        Hospitality
        Terminal23
    End Enum

End Class
