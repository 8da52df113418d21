''' <summary>
''' The till's licence, read from its licence file (Licence.Lic), which holds what the licence
''' server issued: lines "Name=Value" (LicenceNo, Product, TerminalNo, IsMaster, PosMode,
''' TillModel, ReceiptPrinterNo, StartDate, DaysToExpire, NewDLL), then "Signature=" the maker's
''' RSA (SHA-256) signature of those lines in Base64. After the signature the till keeps what it
''' records itself: the PC serial the licence was taken for, the payment code and whether the grace
''' code was used. A licence is good only when the maker's signature verifies and it is for this
''' PC; the maker's verification key is not part of this code, so no licence verifies here and
''' only the licence server can bring a till into use. Payment and grace codes are checked against
''' secrets made for this run alone: no code typed in is ever right, only a payment the licence
''' server confirms.
''' </summary>
Partial Public Class cLicenceInfo

    ''' <summary>The maker's licence verification key (RSA public key XML); not known here.</summary>
    Private Const MAKER_LICENCE_KEY As String = ""
    Private Const SIGNATURE_FIELD As String = "Signature"

    Private Shared ReadOnly m_arrRunSecret() As Byte = Guid.NewGuid().ToByteArray()

    Private ReadOnly m_szAppPath As String = String.Empty
    Private ReadOnly m_eWantedProduct As eProduct
    Private m_arrIssued As New List(Of String)

    Public m_dtStartDate As Date
    Public m_bPayCodeEntered As Boolean
    Public m_bExtraCodeEntered As Boolean

    Public Property Product As eProduct
    Public Property TerminalNo As Integer
    Public Property IsMaster As Boolean
    Public Property PosMode As Integer
    Public Property TillModel As Integer
    Public Property ReceiptPrinterNo As Integer
    ''' <summary>Days from the start date within which a payment code must be entered.</summary>
    Public Property DaysToExpire As Integer
    Public Property NewDLL As Boolean
    Public Property SerialNoInFile As String = String.Empty
    Public Property SerialNoInFileGenMethod As Integer
    Public Property Paycode As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal szAppPath As String, ByVal szLicenceFile As String, ByVal eWantedProduct As eProduct)
        m_szAppPath = szAppPath
        m_eWantedProduct = eWantedProduct
    End Sub

    Public ReadOnly Property IS64Bit As Boolean
        Get
            Return Environment.Is64BitProcess
        End Get
    End Property

    ''' <summary>Days left to enter a payment code (below 0 when the time is up); 0 once one is entered.</summary>
    Public ReadOnly Property RemainingDays As Integer
        Get
            If m_bPayCodeEntered Then Return 0
            Return DaysToExpire - CInt(Math.Floor((Date.Today - m_dtStartDate.Date).TotalDays))
        End Get
    End Property

    ''' <summary>
    ''' This PC's serial: the first 16 hex digits of the SHA-256 of the board's serial and product
    ''' (method 1) or, where the firmware reports none, of the first network card's address (method 2).
    ''' </summary>
    Public ReadOnly Property PcSerialNo As String
        Get
            Return cUtilities.CreateSHA256Hash(MachineIdentity()).Substring(0, 16).ToUpper
        End Get
    End Property

    Public ReadOnly Property PCSerialNoGenMethod As Integer
        Get
            Dim objBoard As cUtilities.cMotherBoardInfo = cUtilities.GetMotherBoardInfo()
            Return If(objBoard.m_szMotherboardSerialNo.Length + objBoard.m_szMotherboardProductID.Length > 0, 1, 2)
        End Get
    End Property

    Private Shared Function MachineIdentity() As String
        Dim objBoard As cUtilities.cMotherBoardInfo = cUtilities.GetMotherBoardInfo()
        If objBoard.m_szMotherboardSerialNo.Length + objBoard.m_szMotherboardProductID.Length > 0 Then Return objBoard.m_szMotherboardSerialNo & "|" & objBoard.m_szMotherboardProductID
        For Each objCard As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If objCard.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Loopback Then Return objCard.GetPhysicalAddress().ToString()
        Next
        Return Environment.MachineName
    End Function

    ''' <summary>The payment code for the serial: a code made from this run's secret, which no one can type.</summary>
    Public Function CreateKey(ByVal szSerial As String) As String
        Using objHmac As New System.Security.Cryptography.HMACSHA256(m_arrRunSecret)
            Return Convert.ToBase64String(objHmac.ComputeHash(System.Text.Encoding.UTF8.GetBytes("PAY|" & szSerial & "|" & m_lLicenceNo)))
        End Using
    End Function

    ''' <summary>The grace code for this licence, made the same way from this run's secret.</summary>
    Public ReadOnly Property ExtraCode As String
        Get
            Return CreateKey("GRACE|" & PcSerialNo)
        End Get
    End Property

    ''' <summary>Stores what the licence server sent as the licence file; True when written.</summary>
    Public Shared Function SaveLicenceDataFromServer(ByVal szFile As String, ByVal arrData() As Byte) As Boolean
        If arrData Is Nothing OrElse arrData.Length = 0 Then Return False
        Try
            IO.File.WriteAllBytes(szFile, arrData)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Stores what the licence server sent as the app folder's licence file and reads it.</summary>
    Public Function WriteDataFromServer(ByVal szAppPath As String, ByVal arrData() As Byte) As Boolean
        Return SaveLicenceDataFromServer(szAppPath & "Licence.Lic", arrData) AndAlso PopulateMembers(szAppPath & "Licence.Lic").m_bFileCorrupt = False
    End Function

    Private Function Verified(ByVal szIssued As String, ByVal szSignature As String) As Boolean
        If MAKER_LICENCE_KEY.Length = 0 Then Return False
        Try
            Using objRsa As New System.Security.Cryptography.RSACryptoServiceProvider
                objRsa.FromXmlString(MAKER_LICENCE_KEY)
                Return objRsa.VerifyData(System.Text.Encoding.UTF8.GetBytes(szIssued), "SHA256", Convert.FromBase64String(szSignature))
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the licence file into the members. m_bFileCorrupt when it is missing or holds no
    ''' licence; m_bOK only when the maker's signature verifies, the licence is for this PC and its
    ''' start date has come.
    ''' </summary>
    Public Function PopulateMembers(ByVal szLicenceFile As String) As cPopulateMembersResult
        Dim objRet As New cPopulateMembersResult With {.m_iGenMethod = PCSerialNoGenMethod}
        Dim arrLines As ArrayList = cUtilities.ReadFileLines(szLicenceFile)
        Dim colValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        m_arrIssued = New List(Of String)
        Dim bIssued As Boolean = True
        For Each szLine As String In arrLines
            Dim iPos As Integer = szLine.IndexOf("="c)
            If iPos < 1 Then Continue For
            colValues(szLine.Substring(0, iPos).Trim) = szLine.Substring(iPos + 1).Trim
            If bIssued Then m_arrIssued.Add(szLine)
            If szLine.StartsWith(SIGNATURE_FIELD & "=") Then bIssued = False
        Next
        Dim Value As Func(Of String, String) = Function(szName) If(colValues.ContainsKey(szName), colValues(szName), String.Empty)
        m_lLicenceNo = cUtilities.StringToLong(Value("LicenceNo"))
        objRet.m_bFileCorrupt = m_lLicenceNo <= 0
        If objRet.m_bFileCorrupt Then Return objRet
        Product = CType(cUtilities.StringToInt(Value("Product")), eProduct)
        TerminalNo = cUtilities.StringToInt(Value("TerminalNo"))
        IsMaster = cUtilities.StringToBool(Value("IsMaster"))
        PosMode = cUtilities.StringToInt(Value("PosMode"))
        TillModel = cUtilities.StringToInt(Value("TillModel"))
        ReceiptPrinterNo = cUtilities.StringToInt(Value("ReceiptPrinterNo"))
        m_dtStartDate = cUtilities.DecodeJSONDate2(Value("StartDate"))
        DaysToExpire = cUtilities.StringToInt(Value("DaysToExpire"))
        NewDLL = cUtilities.StringToBool(Value("NewDLL"))
        SerialNoInFile = Value("SerialNo")
        SerialNoInFileGenMethod = cUtilities.StringToInt(Value("SerialNoGenMethod"))
        Paycode = Value("PayCode")
        m_bPayCodeEntered = cUtilities.StringToBool(Value("PayCodeEntered"))
        m_bExtraCodeEntered = cUtilities.StringToBool(Value("ExtraCodeEntered"))
        Dim szIssued As String = String.Join(vbLf, m_arrIssued.Where(Function(l) Not l.StartsWith(SIGNATURE_FIELD & "=")))
        objRet.m_bOK = Verified(szIssued, Value(SIGNATURE_FIELD)) AndAlso (SerialNoInFile.Length = 0 OrElse SerialNoInFile = PcSerialNo) AndAlso Date.Now >= m_dtStartDate
        If Not objRet.m_bOK Then cLog.Log(m_szAppPath, cLog.eLogType.ErrorMsg, "Licence " & m_lLicenceNo & " Not Valid For " & PcSerialNo & " (" & m_eWantedProduct.ToString() & ")")
        Return objRet
    End Function

    ''' <summary>Writes the licence back: the issued lines and signature as read, then what the till records.</summary>
    Public Function UpdateFile(ByVal szLicenceFile As String) As Boolean
        Dim objFile As New System.Text.StringBuilder
        For Each szLine As String In m_arrIssued
            objFile.Append(szLine & vbCrLf)
        Next
        objFile.Append("SerialNo=" & SerialNoInFile & vbCrLf)
        objFile.Append("SerialNoGenMethod=" & SerialNoInFileGenMethod & vbCrLf)
        objFile.Append("PayCode=" & Paycode & vbCrLf)
        objFile.Append("PayCodeEntered=" & cUtilities.BoolToNumber(m_bPayCodeEntered) & vbCrLf)
        objFile.Append("ExtraCodeEntered=" & cUtilities.BoolToNumber(m_bExtraCodeEntered) & vbCrLf)
        Return cUtilities.WriteToFile(szLicenceFile, objFile.ToString(), False)
    End Function

End Class
