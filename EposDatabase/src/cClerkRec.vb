Public Class cClerkRec

    Public Enum eLogonType
        AutoCashier
        eBiometric
        eBiometricLogon
        eClerkNumber
        eClockMode
        eClose
        eDallas
        eDallasKeyLogoff
        eDallasKeyLogon
        eDutchLogOff
        eInternalvirtualpay
        eInternet
        eKeyboard
        eKiosk
        eKioskAutoLogon
        eLogoff
        eLogoffWithNoDrawer
        eLogon
        eMagneticCard
        eMasterSwitchUser
        eNoLogon
        Enter
        eSecurityLogoff
        eSecurityLogon
        eSignoff
        eSignOn
        eSwipeCard
        eSwitchClerk
        eTraining
        Logoff
        LogOffClerk
        SecurityLogoff
        TableOut
    End Enum

End Class
