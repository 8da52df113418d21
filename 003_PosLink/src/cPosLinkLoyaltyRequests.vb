''' <summary>
''' The till's loyalty-service client: card, customer and scheme look-ups and postings made through
''' the loyalty web service for this company, location and terminal.
''' </summary>
Public Class cPosLinkLoyaltyRequests
    Inherits cSoapServiceBase

    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_objLicenceInfo As EposDatabase.cLicenceInfo = Nothing

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objLicenceInfo As EposDatabase.cLicenceInfo, ByVal szVersionString As String)
        Me.New(objThisEcr, szAppPath, szCompanyCode, szLocation, szUserName, szPassword, objLicenceInfo, szVersionString, Nothing)
    End Sub

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objLicenceInfo As EposDatabase.cLicenceInfo, ByVal szVersionString As String, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        m_objThisEcr = objThisEcr
        m_objLicenceInfo = objLicenceInfo
        Me.AppPath = szAppPath
        Me.CompanyCode = szCompanyCode
        Me.LocationCode = szLocation
        Me.UserName = szUserName
        Me.Password = szPassword
        Me.VersionString = szVersionString
        Me.Proxy = objProxy
    End Sub

    Public Class CustomerRec
    End Class

    Public Class LoyaltyCardRec
        Public Property CustomerDetails As CustomerRec
    End Class

    Public Class GetCardDetailsResult
        Public Property LoyaltyCard As LoyaltyCardRec
        Public Property OffLineRecord As Boolean
        Public Property IsError As Boolean
        Public Property ErrorMessage As String = String.Empty
    End Class

    Public Class GetCardsResult
    End Class

    Public Class CounterRec
    End Class

    Public Class LoyaltySchemeRec

        Public Enum SchemeItemType
            Unknown
            Points
            SpendReachesXGetXPoints
            CashLess
            CashLessAdjusmentsAtZeroBalance
        End Enum

        Public Enum CashDailyAllowanceResetPeriodType
            Daily
            Weekly
            Monthly
            Yearly
        End Enum

    End Class

End Class
