Public Class cClerkRec

    Public m_bClerkDoesNotOpenDrawer As Boolean
    Public m_bClockOnDisabled As Boolean
    Public m_bJournalOnRight As Boolean
    Public m_bNoClerkOnDisplay As Boolean

    ''' <summary>The clerk numbers kept for the engineer and for kiosk and external-app sales.</summary>
    Public Const ENGINEER_CLERK As Long = 999999999
    Public Const EXTERNAL_APP_CLERK As Long = 999999997

    Public Property ClerkID As Long
    Public Property Description As String = String.Empty
    Public Property SignOnCode As Long
    Public Property SwipeCardCode As String = String.Empty
    Public Property DallasCode As String = String.Empty
    Public Property TrainingClerk As Boolean
    Public Property ClerkDisabled As Boolean
    Public Property CashDrawer As FunctionFlags.cBaseFunctionFlags.ClerkDrawerFlags
    Public Property OnlyAllowedOnEcr As Long
    Public Property OnlyAllowedOnPosLocation As Long
    Public Property PaymentOnlyOnECR As Long
    ''' <summary>How the clerk signed on this time (not kept in the table).</summary>
    Public Property SignedOnUsing As eLogonType
    Public m_lSecurityLevel As Long
    Public m_lSecurityLevelHandHeld As Long
    ''' <summary>The seven time-and-attendance job codes (0 = none) and the hourly rate of each.</summary>
    Public m_arrJobCodes(6) As Long
    Public m_arrJobRates(6) As Double

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        ClerkID = objRs.LongValue("ClerkID")
        Description = objRs.StringValue("Description")
        SignOnCode = objRs.LongValue("SignOnCode")
        SwipeCardCode = objRs.StringValue("SwipeCardCode")
        DallasCode = objRs.StringValue("DallasCode")
        TrainingClerk = objRs.BoolValue("TrainingClerk")
        ClerkDisabled = objRs.BoolValue("ClerkDisabled")
        CashDrawer = CType(objRs.IntValue("CashDrawer"), FunctionFlags.cBaseFunctionFlags.ClerkDrawerFlags)
        OnlyAllowedOnEcr = objRs.LongValue("OnlyAllowedOnEcr")
        OnlyAllowedOnPosLocation = objRs.LongValue("OnlyAllowedOnPosLocation")
        PaymentOnlyOnECR = objRs.LongValue("PaymentOnlyOnECR")
        m_lSecurityLevel = objRs.LongValue("SecurityLevel")
        m_lSecurityLevelHandHeld = objRs.LongValue("SecurityLevelHandHeld")
        m_bJournalOnRight = objRs.BoolValue("JournalOnRight")
        m_bClerkDoesNotOpenDrawer = objRs.BoolValue("ClerkDoesNotOpenDrawer")
        m_bClockOnDisabled = objRs.BoolValue("ClockOnDisabled")
        m_bNoClerkOnDisplay = objRs.BoolValue("NoClerkOnDisplay")
        ' TAJobCodes holds the job codes as two digits each: "0312..." is codes 3 and 12.
        Dim szJobCodes As String = objRs.StringValue("TAJobCodes")
        For iLoop As Integer = 0 To m_arrJobCodes.Length - 1
            m_arrJobCodes(iLoop) = If(szJobCodes.Length >= iLoop * 2 + 2, CLng(Val(szJobCodes.Substring(iLoop * 2, 2))), 0)
            m_arrJobRates(iLoop) = objRs.DoubleValue("JobRate" & (iLoop + 1).ToString("00"))
        Next
    End Sub

    ''' <summary>The clerk that sales from an external app are made under.</summary>
    Public Sub InitExternalAppClerk()
        ClerkID = EXTERNAL_APP_CLERK
        Description = "App"
    End Sub

    Public ReadOnly Property EngineerClerk() As Boolean
        Get
            Return ClerkID = ENGINEER_CLERK
        End Get
    End Property

    Public ReadOnly Property ClerkNumberAndName() As String
        Get
            Return ClerkID & " " & Description
        End Get
    End Property

    ''' <summary>The security level the clerk has on a hand-held terminal (its own, else the normal one) or on another.</summary>
    Public Function GetSecurityLevel(ByVal bHandHeld As Boolean) As Long
        If bHandHeld AndAlso m_lSecurityLevelHandHeld > 0 Then Return m_lSecurityLevelHandHeld
        Return m_lSecurityLevel
    End Function

    ''' <summary>The clerk's security level on the terminal (hand-held or not).</summary>
    Public Function SecurityLevel(ByVal objEcr As cECRRec) As Long
        Return GetSecurityLevel(objEcr IsNot Nothing AndAlso objEcr.IsHandHeld)
    End Function

    ''' <summary>
    ''' Whether a sale by the clerk opens cash drawer iDrawer: the drawer's bit of CashDrawer (drawer 1 the
    ''' value 2, drawer 2 the value 4, as DrawerFlags numbers them), never for a clerk that opens no drawer.
    ''' </summary>
    Public Function FiresDrawer(ByVal iDrawer As Integer) As Boolean
        Return Not m_bClerkDoesNotOpenDrawer AndAlso (CLng(CashDrawer) And (1L << iDrawer)) <> 0
    End Function

    ''' <summary>True when one of the clerk's job codes has an hourly rate.</summary>
    Public Function HasJobCodeWithRate() As Boolean
        For iLoop As Integer = 0 To m_arrJobCodes.Length - 1
            If m_arrJobCodes(iLoop) > 0 AndAlso m_arrJobRates(iLoop) > 0 Then Return True
        Next
        Return False
    End Function

    Public Function Clone() As cClerkRec
        Dim objRec As cClerkRec = CType(MemberwiseClone(), cClerkRec)
        objRec.m_arrJobCodes = CType(m_arrJobCodes.Clone(), Long())
        objRec.m_arrJobRates = CType(m_arrJobRates.Clone(), Double())
        Return objRec
    End Function

    Public Enum eLogonType
        AutoCashier = 24
        eBiometric = 24
        eBiometricLogon = 11
        eClerkNumber = 3
        eClockMode
        eClose = 24
        eDallas = 6
        eDallasKeyLogoff = 24
        eDallasKeyLogon = eDallas
        eDutchLogOff = 24
        eInternalvirtualpay = 10
        eInternet
        eKeyboard = eClerkNumber
        eKiosk = eInternet
        eKioskAutoLogon = eInternet
        eLogoff = 24
        eLogoffWithNoDrawer = 24
        eLogon = 17
        eMagneticCard = 26
        eMasterSwitchUser = 19
        eNoLogon = 24
        Enter = 24
        eSecurityLogoff = 24
        eSecurityLogon = eMasterSwitchUser
        eSignoff = 24
        eSignOn = eClerkNumber
        eSwipeCard = 26
        eSwitchClerk = eMasterSwitchUser
        eTraining = eSignoff
        Logoff = eSignoff
        LogOffClerk = eSignoff
        SecurityLogoff = eSignoff
        TableOut = eSignoff
    End Enum

End Class
