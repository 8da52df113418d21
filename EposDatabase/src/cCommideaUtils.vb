''' <summary>
''' The card terminal software's settings the till needs (integration version, manager PIN,
''' folder the merchant receipts are left in), read from a "key=value" settings file:
''' IntegrationVersion, ManagerPIN, MerchantReceiptPath.
''' </summary>
Public Class cCommideaUtils

    Public Const SETTINGS_FILE As String = "VerifoneSettings.ini"
    ''' <summary>Start of text: ends each field of a reply gathered from several terminal requests.</summary>
    Public Const vbStx As Char = ChrW(2)

    Public Class cGetIntegrationVersionResult

        Public m_bOK As Boolean
        Public m_dIntegrationVersion As Double
        Public m_szError As String = String.Empty
        Public m_szFileUsed As String = String.Empty
        Public m_szManagerPIN As String = String.Empty
        Public m_szMerchantReceiptPath As String = String.Empty

        ''' <summary>The integration version's whole number (the version the device screen offers).</summary>
        Public ReadOnly Property LongIntegrationVer As Long
            Get
                Return CLng(Math.Truncate(m_dIntegrationVersion))
            End Get
        End Property

    End Class

    ''' <summary>Reads szFile (SETTINGS_FILE beside the program when empty); m_bOK once an integration version is read.</summary>
    Public Function GetVerifoneSettings(ByVal szFile As String) As cGetIntegrationVersionResult
        Dim objRet As New cGetIntegrationVersionResult
        objRet.m_szFileUsed = If(String.IsNullOrEmpty(szFile), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, SETTINGS_FILE), szFile)
        If Not IO.File.Exists(objRet.m_szFileUsed) Then
            objRet.m_szError = "Settings File Not Found: " & objRet.m_szFileUsed
            Return objRet
        End If
        For Each szLine As String In IO.File.ReadAllLines(objRet.m_szFileUsed)
            Dim iEquals As Integer = szLine.IndexOf("="c)
            If iEquals <= 0 Then Continue For
            Dim szValue As String = szLine.Substring(iEquals + 1).Trim
            Select Case szLine.Substring(0, iEquals).Trim.ToUpperInvariant
                Case "INTEGRATIONVERSION"
                    objRet.m_bOK = Double.TryParse(szValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, objRet.m_dIntegrationVersion)
                Case "MANAGERPIN" : objRet.m_szManagerPIN = szValue
                Case "MERCHANTRECEIPTPATH" : objRet.m_szMerchantReceiptPath = szValue
            End Select
        Next
        If Not objRet.m_bOK Then objRet.m_szError = "No Integration Version In " & objRet.m_szFileUsed
        Return objRet
    End Function

End Class
