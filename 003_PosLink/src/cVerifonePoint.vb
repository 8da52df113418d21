''' <summary>
''' Card payments on a Verifone Point terminal over TCP/IP: sale and refund transactions, stage
''' reports and terminal reports. The terminal and the till exchange lines of fields separated by
''' "|" (this project's own format). The till sends SALE or REFUND|amount|cashback|tip (pence)|
''' not-present (0/1)|reference|tax (pence)|clerk|training (0/1), then answers the stages with
''' NEXT, AUTH|code, FORCE, REVERSE or CANCEL, and asks for REPORT|n. The terminal sends
''' STAGE|name|message, RECEIPT|CUSTOMER or MERCHANT|receipt XML, COMPLETE|0|value|cashback|
''' gratuity|auth code|reference|card type|masked card or COMPLETE|1|error; a report as TITLE|text,
''' LINE|width|L, C or R|text (a column each three fields), then END or ERROR|text.
''' </summary>
Public Class cVerifonePoint

    Public Enum eTransType
        eSale
        eRefund
    End Enum

    Public Event UpdateStatus(ByVal sender As Object, ByVal e As StageEventArgs)

    Private ReadOnly m_szAppPath As String
    Private ReadOnly m_iEcrNo As Integer
    Private ReadOnly m_szIP As String
    Private ReadOnly m_iPort As Integer
    Private ReadOnly m_lClerkID As Long
    Private ReadOnly m_bTraining As Boolean
    Private m_objClient As EposComms.cSimpleTCPClient
    Private m_objStage As StageEventArgs
    Private m_bPolling As Boolean

    Public Property CustomerNotPresent As Boolean
    Public Property CashBackValue As Double
    Public Property TipValue As Double

    Public Sub New(ByVal szAppPath As String, ByVal iEcrNo As Integer, ByVal szLocation As String, ByVal dtBusDate As Date, ByVal szIP As String, ByVal iPort As Integer, ByVal lClerkID As Long, ByVal bTraining As Boolean)
        m_szAppPath = szAppPath
        m_iEcrNo = iEcrNo
        m_szIP = szIP
        m_iPort = iPort
        m_lClerkID = lClerkID
        m_bTraining = bTraining
    End Sub

    ''' <summary>True while the terminal's messages are read; set False to stop and drop the link.</summary>
    Public Property Polling As Boolean
        Get
            Return m_bPolling
        End Get
        Set(ByVal value As Boolean)
            m_bPolling = value
            If Not value AndAlso m_objClient IsNot Nothing Then m_objClient.Close()
        End Set
    End Property

    Private Function Connect(ByRef szError As String) As Boolean
        m_objClient = New EposComms.cSimpleTCPClient With {.CheckConnectedWithPoll = True}
        Dim objConnect As EposComms.cSimpleTCPClient.cConnectResult = m_objClient.Connect(m_szIP, m_iPort)
        If objConnect.m_bError Then szError = "Failed To Connect To " & m_szIP & ":" & m_iPort & " " & objConnect.m_szError
        Return Not objConnect.m_bError
    End Function

    Private Sub Send(ByVal ParamArray arrFields() As Object)
        If m_objClient IsNot Nothing Then m_objClient.Send(String.Join("|", arrFields) & vbLf)
    End Sub

    Private Sub RaiseStage(ByVal objStage As StageEventArgs)
        m_objStage = objStage
        RaiseEvent UpdateStatus(Me, objStage)
    End Sub

    ''' <summary>
    ''' Starts a sale or refund of dAmount (with the cash back and tip set) and reports its stages
    ''' through UpdateStatus as the terminal sends them, ending with eComplete.
    ''' </summary>
    Public Sub DoTransaction(ByVal eType As eTransType, ByVal dAmount As Double, ByVal bRefund As Boolean, ByVal szReference As String, ByVal dTax As Double)
        Dim szError As String = String.Empty
        If Not Connect(szError) Then
            RaiseStage(New StageEventArgs With {.m_eStage = StageEventArgs.eStage.eComplete, .m_bError = True, .m_szMessage = szError})
            Exit Sub
        End If
        Send(If(eType = eTransType.eRefund OrElse bRefund, "REFUND", "SALE"), Math.Round(dAmount * 100), Math.Round(CashBackValue * 100), Math.Round(TipValue * 100),
             If(CustomerNotPresent, 1, 0), szReference, Math.Round(dTax * 100), m_lClerkID, If(m_bTraining, 1, 0))
        m_bPolling = True
        Dim objThread As New Threading.Thread(AddressOf PollProc) With {.IsBackground = True, .Name = "VerifonePointPoll"}
        objThread.Start()
    End Sub

    Private Sub PollProc()
        Do While m_bPolling
            Dim objPacket As EposComms.cSimpleTCPClient.cGetPacketResult = m_objClient.GetPacket(1, 0, 10)
            If objPacket.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.eTimeOut Then Continue Do
            If objPacket.m_eErrorCode <> EposComms.cSimpleTCPClient.eErrorCode.eNOError Then
                If m_bPolling Then RaiseStage(New StageEventArgs With {.m_eStage = StageEventArgs.eStage.eComplete, .m_bError = True, .m_szMessage = objPacket.ErrorMessage})
                Exit Do
            End If
            Dim arrFields() As String = objPacket.DataNoCR.Split("|"c)
            Dim objStage As New StageEventArgs
            Select Case arrFields(0).ToUpper
                Case "STAGE"
                    Select Case Field(arrFields, 1).ToUpper
                        Case "SIGNATURE" : objStage.m_eStage = StageEventArgs.eStage.eSignature
                        Case "CALLAUTHCENTRE" : objStage.m_eStage = StageEventArgs.eStage.eCallAuthCentre
                        Case "DUPLICATE" : objStage.m_eStage = StageEventArgs.eStage.eDuplicateTransaction
                        Case Else : objStage.m_eStage = StageEventArgs.eStage.eWaitingForCard
                    End Select
                    objStage.m_szMessage = Field(arrFields, 2)
                Case "RECEIPT"
                    objStage.m_eStage = If(Field(arrFields, 1).ToUpper = "MERCHANT", StageEventArgs.eStage.eMerchantReceipt, StageEventArgs.eStage.eCustomerReceipt)
                    objStage.m_objReceipt = New cEFTReceipt
                    objStage.m_objReceipt.DecodeXML(String.Join("|", arrFields.Skip(2)), cLog.eLogType.eEFT, m_szAppPath)
                Case "COMPLETE"
                    objStage.m_eStage = StageEventArgs.eStage.eComplete
                    objStage.m_bError = Field(arrFields, 1) <> "0"
                    If objStage.m_bError Then
                        objStage.m_szMessage = Field(arrFields, 2)
                    Else
                        objStage.m_dValue = cUtilities.StringToDouble(Field(arrFields, 2)) / 100
                        objStage.m_dCashBack = cUtilities.StringToDouble(Field(arrFields, 3)) / 100
                        objStage.m_dGratuity = cUtilities.StringToDouble(Field(arrFields, 4)) / 100
                        objStage.m_szAuthCode = Field(arrFields, 5)
                        objStage.m_szTransRef = Field(arrFields, 6)
                        objStage.m_szCardType = Field(arrFields, 7)
                        objStage.m_szMaskedCardNo = Field(arrFields, 8)
                    End If
                    m_bPolling = False
                Case Else
                    Continue Do
            End Select
            RaiseStage(objStage)
        Loop
        m_objClient.Close()
    End Sub

    Private Shared Function Field(ByVal arrFields() As String, ByVal iIndex As Integer) As String
        Return If(iIndex < arrFields.Length, arrFields(iIndex), String.Empty)
    End Function

    ''' <summary>The stage the terminal last reported, with its receipt.</summary>
    Public Function GetStageData() As StageEventArgs
        Return m_objStage
    End Function

    ''' <summary>Tells the terminal the till has dealt with the stage it waits on.</summary>
    Public Sub ProgressNextStage()
        Send("NEXT")
    End Sub

    ''' <summary>Gives the terminal the authorisation code the auth centre gave by phone.</summary>
    Public Sub DoTransactionAuth(ByVal szAuthCode As String)
        Send("AUTH", szAuthCode)
    End Sub

    ''' <summary>Has the terminal go ahead with a transaction it took for a duplicate.</summary>
    Public Sub ForceTransaction()
        Send("FORCE")
    End Sub

    ''' <summary>Reverses the transaction (its signature was refused).</summary>
    Public Sub ReverseTransaction()
        Send("REVERSE")
    End Sub

    Public Sub CancelTransaction()
        Send("CANCEL")
    End Sub

    ''' <summary>Has the terminal run report eReport and reads it back.</summary>
    Public Function DoReport(ByVal eReport As FunctionFlags.cVerifonePointReport.eReport) As cReportResult
        Dim objResult As New cReportResult
        If Not Connect(objResult.m_szError) Then
            objResult.m_bError = True
            Return objResult
        End If
        Send("REPORT", CInt(eReport))
        Do
            Dim objPacket As EposComms.cSimpleTCPClient.cGetPacketResult = m_objClient.GetPacket(60, 0, 10)
            If objPacket.m_eErrorCode <> EposComms.cSimpleTCPClient.eErrorCode.eNOError Then
                objResult.m_bError = True
                objResult.m_szError = objPacket.ErrorMessage
                Exit Do
            End If
            Dim arrFields() As String = objPacket.DataNoCR.Split("|"c)
            Select Case arrFields(0).ToUpper
                Case "TITLE" : objResult.m_szTitle = Field(arrFields, 1)
                Case "LINE"
                    Dim objLine As New cReportLine
                    For i As Integer = 1 To arrFields.Length - 3 Step 3
                        objLine.m_arrCols.Add(New cReportLine.cReportCol With {.m_iColWidth = cUtilities.StringToInt(arrFields(i)), .m_szText = arrFields(i + 2),
                                              .m_eJustify = If(arrFields(i + 1) = "R", StringAlignment.Far, If(arrFields(i + 1) = "C", StringAlignment.Center, StringAlignment.Near))})
                    Next
                    objResult.m_arrReportLines.Add(objLine)
                Case "ERROR"
                    objResult.m_bError = True
                    objResult.m_szError = Field(arrFields, 1)
                    Exit Do
                Case "END" : Exit Do
            End Select
        Loop
        m_objClient.Close()
        Return objResult
    End Function

    ''' <summary>The stage a transaction has reached, with its message and (at a receipt stage) the receipt.</summary>
    Public Class StageEventArgs
        Inherits EventArgs

        Public Enum eStage
            eWaitingForCard
            eSignature
            eCallAuthCentre
            eCustomerReceipt
            eMerchantReceipt
            eDuplicateTransaction
            eComplete
        End Enum

        Public m_eStage As eStage
        Public m_szMessage As String = String.Empty
        Public m_objReceipt As cEFTReceipt
        ''' <summary>At eComplete: the transaction failed (m_szMessage says why), else its outcome below.</summary>
        Public m_bError As Boolean
        Public m_dValue As Double
        Public m_dCashBack As Double
        Public m_dGratuity As Double
        Public m_szAuthCode As String = String.Empty
        Public m_szTransRef As String = String.Empty
        Public m_szCardType As String = String.Empty
        Public m_szMaskedCardNo As String = String.Empty
    End Class

    ''' <summary>A terminal report: its title and lines, or the error that stopped it.</summary>
    Public Class cReportResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szTitle As String
        Public m_arrReportLines As New List(Of cReportLine)
    End Class

    ''' <summary>One report line: its columns side by side.</summary>
    Public Class cReportLine
        ''' <summary>A column: its text, width in characters and alignment.</summary>
        Public Class cReportCol
            Public m_szText As String = String.Empty
            Public m_iColWidth As Integer
            Public m_eJustify As StringAlignment = StringAlignment.Near
        End Class

        Public m_arrCols As New List(Of cReportCol)
    End Class

End Class
