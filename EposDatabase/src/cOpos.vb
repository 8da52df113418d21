''' <summary>
''' Declares the OPOS device kinds and the result classes the OPOS members return. Each result
''' carries m_bOK, and only the open and drawer results also carry m_szError.
''' </summary>
Public Class cOpos

    Public Class cOposDevice

        ''' <summary>
        ''' CASHDRAWER and eCashDraw both open the "CashDrawer" control.
        ''' </summary>
        Public Enum eOposDeviceType
            CASHDRAWER
            eCashDraw
            ePrinter
            MicroMSR
            Scanner
        End Enum

    End Class

    Public Class cOPOSDrawerResult

        Public m_bDrawerOpened As Boolean
        Public m_bOK As Boolean
        Public m_szError As String

    End Class

    Public Class cOPOSMSRResult

        Public m_bOK As Boolean
        Public m_szTrack1 As String
        Public m_szTrack2 As String
        Public m_szTrack3 As String

    End Class

    Public Class cOPOSResult

        Public m_bOK As Boolean
        Public m_szError As String

    End Class

    Public Class cOPOSScannerResult

        Public m_bOK As Boolean
        Public m_szData As String

    End Class

End Class
