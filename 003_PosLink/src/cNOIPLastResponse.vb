' Decides whether to send a dynamic DNS update for the router's public IP and, if so, sends it and
' keeps the outcome for the next decision. MakeCall first validates the settings. It then compares
' them with the last values sent and with the state left by the previous reply, builds a GET
' request with Basic authentication for the chosen service, and passes the reply text to
' DecodeResp. DecodeResp sets the next allowed call time, the last IP, and the bad-auth and
' prohibited flags that MakeCall reads on its next run. The same object must therefore be kept
' between calls for this throttling to work.
Imports EposDatabase
Imports EposWebComms
Imports EposDatabase.cInterfaces.cNoIPInterface

Public Class cNOIPLastResponse

    Private m_szStatus As String
    Private m_szLastIP As String
    Private m_dtNextCallTime As Date
    Private m_bSendingProhibited As Boolean
    Private m_szLastUser As String
    Private m_szLastPass As String
    Private m_bBadAuth As Boolean
    Private m_szLastDomain As String
    Private m_szLastError As String
    ''' <summary>
    ''' Starts undefined, so the first call with any real interface counts as a change of interface.
    ''' </summary>
    Private m_eLastInterFace As cInterfaces.cNoIPInterface.eNoIPSystem = cInterfaces.cNoIPInterface.eNoIPSystem.eNot_Defined

    Public ReadOnly Property LastError As String
        Get
            Return If(m_szLastError Is Nothing, String.Empty, m_szLastError)
        End Get
    End Property

    Public Property LastInterFace As cInterfaces.cNoIPInterface.eNoIPSystem
        Get
            Return m_eLastInterFace
        End Get
        Set(value As cInterfaces.cNoIPInterface.eNoIPSystem)
            m_eLastInterFace = value
        End Set
    End Property

    Public Property BadAuth As Boolean
        Get
            Return m_bBadAuth
        End Get
        Set(value As Boolean)
            m_bBadAuth = value
        End Set
    End Property

    Public Property LastPass As String
        Get
            Return If(m_szLastPass Is Nothing, String.Empty, m_szLastPass)
        End Get
        Set(value As String)
            m_szLastPass = value
        End Set
    End Property

    Public Property LastUser As String
        Get
            Return If(m_szLastUser Is Nothing, String.Empty, m_szLastUser)
        End Get
        Set(value As String)
            m_szLastUser = value
        End Set
    End Property

    Public Property LastDomain As String
        Get
            Return If(m_szLastDomain Is Nothing, String.Empty, m_szLastDomain)
        End Get
        Set(value As String)
            m_szLastDomain = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when a request was judged due, whether or not the server accepted it; otherwise
    ''' it returns False with the reason in LastError. An undefined interface returns False without
    ''' setting any error text.
    ''' </summary>
    Public Function MakeCall(eInterFace As cInterfaces.cNoIPInterface.eNoIPSystem, szRouterIP As String, szUser As String, szPass As String, szDomain As String) As Boolean
        Dim bSend As Boolean = False

        If eInterFace <> eNoIPSystem.eNot_Defined Then
            If szRouterIP.Length > 0 Then
                If szUser.Length > 0 Then
                    If szPass.Length > 0 Then
                        If szDomain.Length > 0 Then
                            ' After the service has sent a prohibiting reply, nothing is sent
                            ' again from this object, even after a settings change, because only
                            ' DecodeResp sets this flag and it sets it only to True.
                            bSend = Not SendingProhibited
                            If bSend Then
                                If m_bBadAuth Then
                                    bSend = False
                                End If

                                If bSend Then
                                    ' An unchanged router IP suppresses the call, for example when
                                    ' LastIP already equals szRouterIP after a good or nochg
                                    ' reply.
                                    If LastIP <> szRouterIP Then
                                        bSend = True
                                    Else
                                        m_szLastError = "NO IP Change"
                                        bSend = False
                                    End If
                                End If

                                If bSend Then
                                    ' A year of 1900 or earlier means no reply has been decoded
                                    ' yet, since the default Date is year 1, so the first call is
                                    ' not held back.
                                    If NextCallTime.Year > 1900 Then
                                        If Date.Now >= NextCallTime Then
                                            bSend = True
                                        Else
                                            m_szLastError = "Next Call Not Until " & NextCallTime
                                            bSend = False
                                        End If
                                    End If
                                End If

                                ' Any change of user, password, interface or domain forces a send,
                                ' overriding a bad-auth stop, an unchanged IP or a pending wait,
                                ' so corrected settings are tried at once.
                                If szUser <> LastUser Then
                                    bSend = True
                                End If
                                If szPass <> LastPass Then
                                    bSend = True
                                End If
                                If eInterFace <> LastInterFace Then
                                    bSend = True
                                End If
                                If szDomain <> LastDomain Then
                                    bSend = True
                                End If

                                If bSend Then
                                    ' User and password are joined with a colon and Base64 encoded
                                    ' below to form the HTTP Basic Authorization header value.
                                    Dim szCredentials As String = szUser & ":" & szPass
                                    Dim szRequest As String = String.Empty

                                    Select Case eInterFace
                                        Case eNoIPSystem.eNO_IPSystem
                                            szRequest = "https://dynupdate.no-ip.com/nic/update?hostname=" & szDomain & "&myip=" & szRouterIP
                                        Case eNoIPSystem.eDynDNS
                                            szRequest = "https://members.dyndns.org/nic/update?hostname=" & szDomain & "&myip=" & szRouterIP
                                        Case eNoIPSystem.ehe_net_IPv4
                                            szRequest = "https://ipv4.tunnelbroker.net/nic/update?hostname=" & szDomain & "&myip=" & szRouterIP

                                        ' An interface with no URL here leaves szRequest empty, so
                                        ' nothing is sent even though MakeCall still returns True.
                                        Case Else

                                    End Select
                                    If szRequest.Length > 0 Then
                                        Dim objWebRequest As New cWebRequest(mainModule.gblOptions.szAppPath, mainModule.gblOptions.szVersionString)

                                        Dim tmpAuthBytes = Text.Encoding.UTF8.GetBytes(szCredentials)
                                        Dim strBase64 As String = Convert.ToBase64String(tmpAuthBytes)

                                        objWebRequest.TimeOutSeconds = 10
                                        objWebRequest.UserAgent = "PosLink Update Client/v3.0 updates@posvendor.example"

                                        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
                                        objHeaders.AddHeader("Authorization", "Basic " & strBase64)

                                        Dim objResult = objWebRequest.DoGETRequest(szRequest, objHeaders, String.Empty, String.Empty)

                                        ' The last-sent values are stored only after a transport
                                        ' success. After a failed request the settings still
                                        ' differ from the stored ones, so the next call with them
                                        ' is forced to send again.
                                        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                            LastUser = szUser
                                            LastPass = szPass
                                            LastDomain = szDomain
                                            LastInterFace = eInterFace

                                            DecodeResp(objResult.m_szData)
                                        Else
                                            m_szLastError = objResult.m_szError
                                        End If

                                    End If

                                End If
                            Else
                                m_szLastError = "Sending Prohibited"
                            End If

                        Else
                            m_szLastError = "No Domain Configured"
                        End If
                    Else
                        m_szLastError = "No Password Configured"
                    End If
                Else
                    m_szLastError = "No User Configured"
                End If
            Else
                m_szLastError = "No Router IP"
            End If
        End If

        Return bSend
    End Function

    ''' <summary>
    ''' Every call, even with an empty reply, pushes the next allowed call five minutes out. Any
    ''' non-empty reply also clears the bad-auth flag before its keyword is examined.
    ''' </summary>
    Public Sub DecodeResp(szResp As String)
        m_dtNextCallTime = Date.Now.AddMinutes(5)

        m_szLastError = String.Empty

        If szResp IsNot Nothing Then
            If szResp.Length > 0 Then
                ' Only the first word picks the case, compared in upper case, so good and GOOD
                ' behave alike. For good or nochg the second word is stored as the last IP.
                Dim arrStr() As String = szResp.Split(" "c)
                If arrStr IsNot Nothing Then
                    If arrStr.Length >= 1 Then
                        m_szStatus = szResp
                        m_bBadAuth = False
                        ' The whole reply text becomes both the status and the error text, so
                        ' LastError shows the server's answer even on success.
                        m_szLastError = szResp

                        Select Case arrStr(0).ToUpper
                            Case "GOOD"
                                Try
                                    ' A reply with no second word throws here and is ignored,
                                    ' leaving LastIP as it was.
                                    m_szLastIP = arrStr(1)
                                Catch ex As Exception

                                End Try

                            Case "NOCHG"
                                Try
                                    m_szLastIP = arrStr(1)
                                Catch ex As Exception

                                End Try
                            ' Both bad auth and an unknown host set BadAuth, which stops further
                            ' sends until a setting changes.
                            Case "BADAUTH"
                                m_bBadAuth = True
                            Case "BADAGENT"
                                ' These replies block every later send from this object.
                                m_bSendingProhibited = True
                            Case "!DONATOR"
                                m_bSendingProhibited = True
                            Case "ABUSE"
                                m_bSendingProhibited = True
                            Case "NOHOST"
                                m_bBadAuth = True
                            Case "911"
                                ' A 911 reply lengthens the wait to forty minutes instead of five.
                                m_dtNextCallTime = Date.Now.AddMinutes(40)
                        End Select

                    Else
                        m_szLastError = "Invalid Response Bits"
                    End If
                Else
                    m_szLastError = "No Response Bits"
                End If
            Else
                m_szLastError = "No Response Data"
            End If
        Else
            m_szLastError = "No Response"
        End If
    End Sub

    Public ReadOnly Property SendingProhibited As Boolean
        Get
            Return m_bSendingProhibited
        End Get
    End Property

    Public Property NextCallTime As Date
        Get
            Return m_dtNextCallTime
        End Get
        Set(value As Date)
            m_dtNextCallTime = value
        End Set
    End Property

    Public ReadOnly Property LastStatus As String
        Get
            Return If(m_szStatus Is Nothing, String.Empty, m_szStatus)
        End Get
    End Property

    Public ReadOnly Property LastIP As String
        Get
            Return If(m_szLastIP Is Nothing, String.Empty, m_szLastIP)
        End Get
    End Property

End Class
