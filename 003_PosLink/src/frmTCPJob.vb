' Runs one network job on a background thread behind a popup that shows progress. The TCP
' constructor sends a job through a multi-client to a list of IP addresses, and the UDP
' constructor sends a job to terminals through a UDP sender. Form load picks which thread to start
' from the chosen method. TCP master-search replies are decoded into terminal records that the
' caller reads from Replays. The form closes with OK when the job completes, but stays open
' showing the error text if the TCP run reports an error.
#Region "Imports"

Imports EposComms
Imports EposDatabase
#End Region
Public Class frmTCPJob
    Inherits PosLink.frmPopupBase
#Region "Properties"

    ''' <summary>
    ''' Created only by the TCP constructor. It stays Nothing for the UDP constructor, which the
    ''' Closed handler allows for.
    ''' </summary>
    Private WithEvents m_objScanner As cMultiClient
    Private m_arrIPs As ArrayList
    Private m_iTimeOut As Integer
    Private m_szTillIP As String = String.Empty
    ''' <summary>
    ''' Both threads are created with the form, but only the one matching the method is started,
    ''' once, when the form loads.
    ''' </summary>
    Private m_objTCPStartScan As New Threading.Thread(AddressOf StartScanTCP)
    Private m_objUDPStartScan As New Threading.Thread(AddressOf StartScanUDP)
    ''' <summary>
    ''' Decoded terminal records, one for each master-search reply that carried data.
    ''' </summary>
    Private m_arrReplays As New ArrayList

    Public Enum eMethod
        eTCP
        eUDP
    End Enum

    Private m_eMethod As eMethod
    Private m_eIRCJob As cUDPSender.eIRCJobTypes
    Private m_szAppPath As String = String.Empty
    Private m_szData As String = String.Empty
    Private m_objThisEcr As cECRRec
    Private WithEvents m_objUDPClient As cUDPSender
#End Region

#Region "Scan Methods"

    ''' <summary>
    ''' TCP setup: the multi-client is built here with the job, data and per-request timeout, and
    ''' the IP list is kept for the run.
    ''' </summary>
    Public Sub New(ByVal arrIPAddresses As ArrayList, ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal eJobCode As cTCPServer2.IRCJobTypes, ByVal szData As String, ByVal iTimeOut As Integer, ByVal iAllRequestTimeout As Integer, ByVal eMethod As eMethod, ByVal szTillIP As String)
        Me.m_eMethod = eMethod
        Me.m_szAppPath = szAppPath
        Me.m_szData = szData
        Me.m_objThisEcr = objThisEcr

        Me.InitializeComponent()

        m_objScanner = New cMultiClient(szAppPath, objThisEcr, eJobCode, szData, iTimeOut)
        m_arrIPs = arrIPAddresses
        m_iTimeOut = iTimeOut
        Me.m_szTillIP = szTillIP
    End Sub

    ''' <summary>
    ''' UDP setup: only the job details are stored, and the sender is created later on the worker
    ''' thread.
    ''' </summary>
    Public Sub New(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal eIRCJob As cUDPSender.eIRCJobTypes, ByVal szData As String, ByVal iTimeOut As Integer, ByVal iAllRequestTimeout As Integer, ByVal eMethod As eMethod, ByVal szTillIP As String)
        Me.m_eMethod = eMethod
        Me.m_szAppPath = szAppPath
        Me.m_szData = szData
        Me.m_szTillIP = szTillIP
        Me.m_objThisEcr = objThisEcr
        Me.m_eIRCJob = eIRCJob

        Me.InitializeComponent()


        m_iTimeOut = iTimeOut
    End Sub

    Public Sub StartScanUDP()
        ' Runs on the UDP worker thread. The sender is created with fixed port arguments 11000 and
        ' 12000, and the job is then run for all terminals.
        m_objUDPClient = New cUDPSender(m_szAppPath, Me.m_eIRCJob, m_szData, m_objThisEcr, True, 11000, 12000)
        m_objUDPClient.RunJobForTerminals(False, cLog.eLogType.eNone, False)
    End Sub

    Public Sub StartScanTCP()
        ' Runs on the TCP worker thread, sending the job to every stored address with the timeout
        ' and this till's IP.
        m_objScanner.Run(m_arrIPs, m_iTimeOut, Me.m_szTillIP)
    End Sub

    Private Sub frmTCPJob_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Prompt = "Scanning Network"

        ' Call the start scan thread
        Select Case m_eMethod
            Case eMethod.eTCP
                m_objTCPStartScan.Start()
            Case eMethod.eUDP
                ' Set the text to say we are updating the terminals
                Me.Prompt = "Notifying Terminals Of Master Change"
                m_objUDPStartScan.Start()
        End Select
    End Sub

    ''' <summary>
    ''' A failed run leaves the form open with the error as the prompt and an exit button, so the
    ''' user closes it. A clean run closes the form with OK.
    ''' </summary>
    Private Sub m_objScanner_AllComplete(ByVal sender As Object, ByVal bError As Boolean, ByVal szError As String) Handles m_objScanner.AllComplete
        'If there was an error with a request in the list then the queue will complete but will have an error dfescription overide
        If bError Then
            Me.Prompt = szError
            Me.WantExitButton = True
            Exit Sub
        End If
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmTCPJob_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Stops any TCP run still in progress once the form has closed.
    ''' </summary>
    Private Sub frmTCPJob_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        If Not m_objScanner Is Nothing Then
            m_objScanner.Abort()
        End If
    End Sub

    Private Sub m_objScanner_OnScanStart(ByVal sender As Object, ByVal e As cMultiClient.ScanEventArgs) Handles m_objScanner.OnScanStart

    End Sub

    Public ReadOnly Property Replays() As ArrayList
        Get
            Return Me.m_arrReplays
        End Get
    End Property

    ''' <summary>
    ''' Reacts only to completed, error-free master-search replies that have data. The first line of
    ''' the reply is a flag, and "0" means there is nothing to decode. The remaining lines are
    ''' rejoined and decoded into a terminal record. For example, the reply "1", "A", "B" decodes
    ''' lines A and B. A reply with only one line is ignored.
    ''' </summary>
    Private Sub m_objScanner_OnScanComplete(ByVal sender As Object, ByVal e As cMultiClient.ScanEventArgs) Handles m_objScanner.OnScanComplete
        Select Case e.m_objClient.JobCode
            Case cTCPServer2.IRCJobTypes.MasterSearch
                If e.m_objClient.IsComplete AndAlso Not e.m_objClient.HasError AndAlso e.m_objClient.Result IsNot Nothing Then
                    'The TCp is from a master so decode into lines and get the IP address to ECR list
                    Dim szLines() As String = e.m_objClient.Result.DataString.Split(CChar(vbLf))
                    Dim szResult As String = String.Empty
                    Dim j As Integer

                    ' A reply with no lines after the flag gives an empty result and adds no
                    ' record.
                    If szLines.Length > 1 Then
                        For j = 0 To szLines.Length - 1
                            'Flag, IPs
                            If j = 0 Then
                                If szLines(j) = "0" Then
                                    Exit For
                                End If
                            Else
                                If szResult.Length > 0 Then
                                    szResult &= vbLf
                                End If

                                szResult &= szLines(j)
                            End If
                        Next
                    End If

                    If szResult.Length > 0 Then
                        Dim objETCR As New cECRRec

                        szLines = szResult.Split(CChar(vbLf))
                        objETCR.DecodePacket(szLines)

                        '   Got a response
                        m_arrReplays.Add(objETCR)
                        Prompt = "Got Response From " & e.m_objClient.IPAddress
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only updates the prompt to show which terminal answered. UDP replies are not added to
    ''' Replays.
    ''' </summary>
    Private Sub m_objUDPClient_DataRecieved(ByVal sender As Object, ByVal e As EposComms.cUDPSender.UDPSenderEventArgs) Handles m_objUDPClient.DataRecieved
        With e.Packet
            If e.Packet IsNot Nothing Then
                Prompt = "Got Response From " & e.Packet.IPAddress
            End If
        End With
    End Sub

    ''' <summary>
    ''' Closes with OK as soon as the UDP job finishes, without checking its result.
    ''' </summary>
    Private Sub m_objUDPClient_RunJobComplete(ByVal sender As Object, ByVal e As EposComms.cUDPSender.RunJobEventArgs) Handles m_objUDPClient.RunJobComplete
        CloseForm(DialogResult.OK)
    End Sub

#End Region

End Class
