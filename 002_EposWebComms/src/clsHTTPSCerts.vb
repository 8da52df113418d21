''' <summary>
''' Adjusts process-wide .NET networking settings held by ServicePointManager. HandleTLS reads the
''' enabled security protocols once, reports which of TLS 1.2, TLS 1.1, TLS 1.0 and SSL3 are set,
''' and adds TLS 1.2 and 1.1 when TLS 1.2 is missing. DontHandleTLS writes back the value HandleTLS
''' saved. HandleCert installs a server certificate callback that accepts a certificate only when
''' SslPolicyErrors is None, and DontHandleCerts takes it off again. The ICertificatePolicy class
''' applies the same rule by accepting only a zero problem code. Shared Boolean flags make each
''' Handle call act once until its matching Dont call runs, so the pairs must be called in that
''' order, and these shared fields have no locking.
''' </summary>
Public Class TrustAllCertificatePolicy
        Implements System.Net.ICertificatePolicy
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Any non-zero problem code makes this return False and the request fail, so this policy
        ''' adds no exceptions to the framework's own checks.
        ''' </summary>
        Public Function CheckValidationResult(ByVal srvPoint As System.Net.ServicePoint, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal request As System.Net.WebRequest, ByVal certificateProblem As Integer) As Boolean Implements System.Net.ICertificatePolicy.CheckValidationResult
            ' Accept only certificates without problems
            Return certificateProblem = 0
        End Function
    End Class

Public Class cHttpsCerts

    ''' <summary>
    ''' True only when HandleCert installed ValidateCertificate itself, so DontHandleCerts does
    ''' nothing unless this class added a callback.
    ''' </summary>
    Private Shared m_bHandlerAdded As Boolean = False
    ''' <summary>
    ''' True from a HandleTLS check until the next DontHandleTLS. It is set even when HandleTLS
    ''' caught an exception, so a failed check is not retried before DontHandleTLS runs.
    ''' </summary>
    Private Shared m_bTLSHandlerAdded As Boolean = False
    ''' <summary>
    ''' The protocol value captured by HandleTLS, which DontHandleTLS restores. Zero means nothing
    ''' has been captured yet, so a setting of 0 is read again at the next check.
    ''' </summary>
    Private Shared m_lOriginalProtocols As Long = 0


    ''' <summary>
    ''' Carries the outcome of one HandleTLS call: the four protocol flags found in the saved value,
    ''' that value in m_lProtocols, the padded binary text the flags were read from, and any caught
    ''' exception message.
    ''' </summary>
    Public Class cTLSResult
        Public m_szBinString As String = String.Empty
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_bTLS12 As Boolean
        Public m_bTLS11 As Boolean
        Public m_bTLS10 As Boolean
        Public m_bSSL3 As Boolean
        Public m_bAlreadyHandled As Boolean
        Public m_lProtocols As Long
        ''' <summary>
        ''' Set whenever HandleTLS ran its check, even when TLS 1.2 was already on and nothing was
        ''' written. Later calls set m_bAlreadyHandled instead.
        ''' </summary>
        Public m_bChanged As Boolean

        Public ReadOnly Property IsError() As Boolean
            Get
                Return m_bError
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return m_szError
            End Get
        End Property

        ''' <summary>
        ''' The protocols in force once HandleTLS has run (m_lProtocols keeps the ones before).
        ''' </summary>
        Public ReadOnly Property NewProtocols() As Long
            Get
                ' Reads the live setting on each access, so it reflects changes made afterwards by
                ' any code, and it is -1 when the read throws.
                Return SecurityProtocol()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Writes back the saved protocols, or 0 when none were saved. m_lOriginalProtocols is cleared
    ''' only if that write succeeded, but the flag is cleared either way, so the next HandleTLS
    ''' checks again.
    ''' </summary>
    Public Shared Sub DontHandleTLS()

        If Not (m_bTLSHandlerAdded) Then Exit Sub

        Try
            If (m_lOriginalProtocols <> 0) Then
                System.Net.ServicePointManager.SecurityProtocol = m_lOriginalProtocols
            Else
                System.Net.ServicePointManager.SecurityProtocol = CType(0, System.Net.SecurityProtocolType)
            End If
            m_lOriginalProtocols = 0
        Catch ex As Exception
        End Try
        m_bTLSHandlerAdded = False
    End Sub

    ''' <summary>
    ''' Builds the base-2 digits, most significant first, by prepending x Mod 2 and then halving x.
    ''' The body runs at least once, so 0 gives "0". Example: 6 adds 0, 3 adds 1, 1 adds 1, giving
    ''' "110".
    ''' </summary>
    Private Shared Function ToBinary(ByVal x As Long) As String
        Dim y As String = String.Empty
        Do
            If (x Mod 2 <> 0) Then
                y = "1" & y
            Else
                y = "0" & y
            End If

            x \= 2

        Loop While x >= 1

        Return y
    End Function

    ''' <summary>
    ''' Returns -1 instead of throwing, which lets callers tell a failed read from a real setting of
    ''' 0.
    ''' </summary>
    Public Shared Function SecurityProtocol() As Long

        Dim lV As Long = 0

        'Protocol Security Is
        '000000000000 first 0 3072 for TLS12
        '000000000000 second 0 768 for TLS11
        '000000000000 third 0 192 for TLS
        '000000000000 fourth 0 48 for SSL3

        Try
            lV = System.Net.ServicePointManager.SecurityProtocol
        Catch ex As Exception
            lV = -1
        End Try

        Return lV
    End Function
    ''' <summary>
    ''' Same numbers as the matching SecurityProtocolType members. Each one sets two adjacent bits,
    ''' so in a 12-digit binary string Tls12 takes digits 1-2, Tls11 digits 3-4, Tls digits 5-6 and
    ''' Ssl3 digits 7-8.
    ''' </summary>
    Public Enum MySecurityProtocolType
        Tls12 = 3072
        Tls11 = 768
        Tls = 192
        Ssl3 = 48
    End Enum
    Public Shared Function HandleTLS() As cTLSResult

        Dim res As New cTLSResult

        res.m_szError = String.Empty
        res.m_szBinString = String.Empty
        If Not (m_bTLSHandlerAdded) Then

            res.m_bChanged = True

            Try
                If (m_lOriginalProtocols = 0) Then
                    m_lOriginalProtocols = System.Net.ServicePointManager.SecurityProtocol
                End If

                res.m_szBinString = ToBinary(m_lOriginalProtocols)

                ' Padding aligns the 2048 bit with digit 1. For example, 240 (SSL3 plus TLS) is
                ' "11110000" and becomes "000011110000".
                If res.m_szBinString.Length < 12 Then
                    res.m_szBinString = res.m_szBinString.PadLeft(12, "0"c)
                End If

                'Protocol Security Is
                'First 0 3072 for TLS12
                'Second 0 768 for TLS11
                'Third 0 192 for TLS
                'fourth 0 48 for SSL3

                Dim v As String
                Dim l As String
                Dim t As String
                Dim s As String

                ' Each two-digit slice is only compared with "00", so either bit of a pair counts
                ' as that protocol being on. For 240 the slices are t="00", l="00", v="11" and
                ' s="11", which sets m_bTLS10 and m_bSSL3.
                t = Mid(res.m_szBinString, 1, 2)
                l = Mid(res.m_szBinString, 3, 2)
                v = Mid(res.m_szBinString, 5, 2)
                s = Mid(res.m_szBinString, 7, 2)

                If l <> "00" Then
                    res.m_bTLS11 = True
                End If

                If v <> "00" Then
                    res.m_bTLS10 = True
                End If

                If s <> "00" Then
                    res.m_bSSL3 = True
                End If

                ' With no TLS 1.2 bits, the TLS 1.2 and 1.1 bits are ORed onto the saved value:
                ' for 240 the new setting is 240 Or 3072 Or 768 = 4080. m_bTLS12 stays False here
                ' because it describes the value before the change.
                If t = "00" Then
                    ' Cannot assume any others are enabled then, if 12 not enabled assume NO other modern encryption will be available
                    System.Net.ServicePointManager.SecurityProtocol = m_lOriginalProtocols Or MySecurityProtocolType.Tls12 Or MySecurityProtocolType.Tls11
                Else
                    res.m_bTLS12 = True
                End If

            Catch ex As Exception
                ' The write is the last step of the Try, so an exception leaves the protocol
                ' setting as it was, and flags already set stay set.
                res.m_bError = True
                res.m_szError = ex.Message
            End Try

            m_bTLSHandlerAdded = True
            ' This is the value before any change; NewProtocols gives the value afterwards.
            res.m_lProtocols = m_lOriginalProtocols

        Else
            res.m_bAlreadyHandled = True
        End If
        Return res

    End Function

    ''' <summary>
    ''' Setting the callback to Nothing removes whatever callback is installed at that moment,
    ''' including one that other code set after HandleCert ran.
    ''' </summary>
    Public Shared Sub DontHandleCerts()
        If Not (m_bHandlerAdded) Then Exit Sub

        System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing
        m_bHandlerAdded = False
    End Sub

    Public Shared Sub HandleCert()
        If m_bHandlerAdded = False Then
            ' If a callback is already installed, it is left in place and the flag stays False, so
            ' a later DontHandleCerts does nothing.
            If (System.Net.ServicePointManager.ServerCertificateValidationCallback Is Nothing) Then
                System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateCertificate
                m_bHandlerAdded = True
            End If
        End If
    End Sub

    Private Shared Function ValidateCertificate(
    ByVal sender As Object,
    ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
    ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
    ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) _
        As Boolean

        ' Accepts the certificate only when the framework reported no name mismatch, no chain
        ' error and no missing certificate.
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

    End Function

End Class
