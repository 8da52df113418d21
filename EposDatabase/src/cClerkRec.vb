Public Class cClerkRec

    Public m_bClerkDoesNotOpenDrawer As Boolean
    Public m_bClockOnDisabled As Boolean
    Public m_bJournalOnRight As Boolean
    Public m_bNoClerkOnDisplay As Boolean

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
