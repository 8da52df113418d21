' Result types the utility methods fill and hand back as plain public fields, plus two
' single-member enums.
Partial Public Class cUtilities

    Public Class cCompressByteArrayResult

        Public m_arrRet() As Byte
        ''' <summary>
        ''' CompressByteArray sets this to 1, marking GZip data.
        ''' </summary>
        Public m_iCompressType As Integer

    End Class

    Public Class cDecompressBytesResult

        ''' <summary>
        ''' DecompressBytes leaves this Nothing for null or non-GZip input.
        ''' </summary>
        Public m_arrRet() As Byte

    End Class

    Public Class cMonitorBrightnessLevel

        ''' <summary>
        ''' Percent of the backlight's maximum; stays 0 where no backlight can be read.
        ''' </summary>
        Public m_iCurrentBrightNess As Integer

    End Class

    Public Class cMotherBoardInfo

        Public m_szBiosManufacturer As String
        Public m_szBiosSerial As String
        Public m_szBiosVersion As String
        Public m_szMotherboardManufacturer As String
        Public m_szMotherboardProductID As String
        Public m_szMotherboardSerialNo As String

    End Class

    Public Enum ePaymentGatewayResultCode
        RC_OK
    End Enum

    Public Class SerializeResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Enum StrengthType
        En_US_NONE
    End Enum

End Class
