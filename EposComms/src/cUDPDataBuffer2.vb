''' <summary>
''' One packet between terminals (UDP, or TCP to the engine's listener): the job, the sending
''' terminal, its VLan, IP address and licence, and the job's data. On the wire the header fields
''' and the data are joined by ChrW(30) after the marker "IRC2", in UTF-8. DataArray is the data
''' split into its fields: at line feeds, or at the terminal packet separator of cECRRec.
''' </summary>
Public Class cUDPDataBuffer2

    Private Const PACKET_MARKER As String = "IRC2"
    Private Const FIELD_SEPARATOR As Char = ChrW(30)

    Public JobCode As cUDPSender.eIRCJobTypes
    Public FromEcr As Integer
    Public VLan As Integer
    Public IPAddress As String = String.Empty
    Public LicenceNo As Long
    Public DataString As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal eJobCode As cUDPSender.eIRCJobTypes, ByVal szData As String, ByVal objFromEcr As cECRRec)
        JobCode = eJobCode
        DataString = If(szData, String.Empty)
        If objFromEcr IsNot Nothing Then
            FromEcr = objFromEcr.EcrNo
            VLan = objFromEcr.VLan
            IPAddress = objFromEcr.IPAddress
            LicenceNo = objFromEcr.LicenceNo
        End If
    End Sub

    Public ReadOnly Property DataArray() As String()
        Get
            Return DataString.Split(New Char() {ControlChars.Lf, cECRRec.PACKET_SEPARATOR})
        End Get
    End Property

    ''' <summary>
    ''' Reads a received packet. False (and nothing changed) when the bytes are not a packet.
    ''' </summary>
    Public Function AddData(ByVal arrBytes As Byte()) As Boolean
        If arrBytes Is Nothing Then Return False
        Dim arrParts() As String = Text.Encoding.UTF8.GetString(arrBytes).Split(New Char() {FIELD_SEPARATOR}, 7)
        If arrParts.Length < 7 OrElse arrParts(0) <> PACKET_MARKER Then Return False
        JobCode = CType(cUtilities.StringToInt(arrParts(1)), cUDPSender.eIRCJobTypes)
        FromEcr = cUtilities.StringToInt(arrParts(2))
        VLan = cUtilities.StringToInt(arrParts(3))
        IPAddress = arrParts(4)
        LicenceNo = cUtilities.StringToLong(arrParts(5))
        DataString = arrParts(6)
        Return True
    End Function

    Public Function ToBytes() As Byte()
        Return Text.Encoding.UTF8.GetBytes(String.Join(FIELD_SEPARATOR, New String() {PACKET_MARKER, CStr(CInt(JobCode)), CStr(FromEcr), CStr(VLan), IPAddress, CStr(LicenceNo), DataString}))
    End Function

End Class
