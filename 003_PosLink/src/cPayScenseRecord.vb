' Defines the records that carry card-terminal requests and replies between the till and a payment
' process. cWorldPayStatusRec loads a message bundle with ReadMessages, turns newline-separated
' terminal replies into either a status text or a prompt (title, prompt text, buttons) with
' DecodeReply, and builds the answer to that prompt with HandlePromptResponse. Reset must run
' between replies, because response items and buttons otherwise accumulate. cPayScenseRecord holds
' the settings of one request and serialises them with SendString into fields separated by
' character 4 and ended by a line feed. The two result classes pair a transaction reference with
' an error flag, error text and result objects.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Threading
''' <summary>
''' Outcome of one request: m_bError and m_szError report failure. The result objects are created up
''' front, so they are not Nothing unless a caller replaces them.
''' </summary>
Public Class cPayScenseEFTRequestResult
    Public m_lTransRef As Long
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_objTransactionResult As New cGetPayScenceResult.cTransactionResponse
    Public m_objReportResult As New cGetPayScenceResult.cReportMsg
End Class

''' <summary>
''' Same shape as the class above without the report result; it reuses the transaction response type
''' from cGetPayScenceResult.
''' </summary>
Public Class cAdyenEFTRequestResult
    Public m_lTransRef As Long
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_objTransactionResult As New cGetPayScenceResult.cTransactionResponse
End Class

Public Class cWorldPayStatusRec
    Private m_szData As String
    ''' <summary>
    ''' Maps lowercase message keys to display text; ReadMessages fills it and GetMessage reads it.
    ''' </summary>
    Private ReadOnly m_arrMessageLookup As New Hashtable
    ReadOnly Property RespButtons() As ArrayList
        Get
            Return m_arrRespButtons
        End Get
    End Property
    ReadOnly Property ResponsePrompt() As String
        Get
            If m_szResponsePrompt Is Nothing Then Return String.Empty Else Return m_szResponsePrompt
        End Get
    End Property
    ReadOnly Property ResponseTitle() As String
        Get
            If m_szResponseTitle Is Nothing Then Return String.Empty Else Return m_szResponseTitle
        End Get
    End Property
    ReadOnly Property ResponseType() As eResponseType
        Get
            Return m_eResponseType
        End Get
    End Property
    Private m_bHasTransactionResult As Boolean
    Property HasTransactionResult() As Boolean
        Get
            Return m_bHasTransactionResult
        End Get
        Set(ByVal value As Boolean)
            m_bHasTransactionResult = value
        End Set
    End Property
    Private m_szRawData As String
    ReadOnly Property RawData() As String
        Get
            If m_szRawData Is Nothing Then Return String.Empty Else Return m_szRawData
        End Get
    End Property
    Private m_iClearAbortCount As Integer
    Property ClearAbortCount() As Integer
        Get
            Return m_iClearAbortCount
        End Get
        Set(ByVal value As Integer)
            m_iClearAbortCount = value
        End Set
    End Property
    Private m_eMsgType As enumMsgType
    ReadOnly Property MsgType() As enumMsgType
        Get
            Return m_eMsgType
        End Get
    End Property
    ''' <summary>
    ''' True only when the untrimmed raw reply equals one of the two info strings exactly; a reply
    ''' with extra packets or trailing whitespace gives False.
    ''' </summary>
    ReadOnly Property ShowAbort() As Boolean
        Get
            'info:addTip
            'info:insertSwipeCard

            Select Case RawData
                Case "info:addTip"
                    Return True
                Case "info:insertSwipeCard"
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Trims the key and looks it up lowercased, so " PleaseWait " finds the seeded "Please Wait".
    ''' Unknown keys come back trimmed, in their original case, with bFound False; Nothing gives an
    ''' empty string.
    ''' </summary>
    Private Function GetMessage(ByVal szKey As String, ByRef bFound As Boolean) As String
        bFound = False
        If szKey IsNot Nothing Then
            szKey = Trim(szKey)
            If m_arrMessageLookup.ContainsKey(szKey.ToLower()) Then
                bFound = True
                Return CStr(m_arrMessageLookup.Item(szKey.ToLower()))
            Else
                Thread.Sleep(0)
                Return szKey
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the lookup from &lt;folder&gt;\properties\JVTMessageBundle_en_GB.properties, adding
    ''' the trailing backslash to the folder when it is missing. The seeded pleasewait entry goes in
    ''' first, and later duplicates are skipped, so the first occurrence of a key wins. A missing
    ''' file leaves only the seeded entry.
    ''' </summary>
    Sub ReadMessages(ByVal szWorldPayFolder As String)
        If Not szWorldPayFolder.EndsWith("\") Then szWorldPayFolder = szWorldPayFolder & "\"
        szWorldPayFolder = szWorldPayFolder & "properties"

        m_arrMessageLookup.Clear()
        m_arrMessageLookup.Add("pleasewait", "Please Wait")

        If EposDatabase.cUtilities.FileExists(szWorldPayFolder & "\JVTMessageBundle_en_GB.properties") Then
            Dim objStream As StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szWorldPayFolder & "\JVTMessageBundle_en_GB.properties")
            If objStream IsNot Nothing Then
                Dim szLine As String = String.Empty
                ' ReadLine returns Nothing at end of file, which ends the loop; blank lines are
                ' skipped.
                Do Until szLine Is Nothing
                    szLine = objStream.ReadLine
                    If szLine IsNot Nothing AndAlso szLine.Length > 0 Then
                        ' Every part after the first is appended without the separator, so the
                        ' line "a=b=c" stores key a with value "bc". Lines with no '=' are
                        ' ignored.
                        Dim arrStrings As String() = szLine.Split(New Char() {CChar("=")})
                        If arrStrings.Length >= 2 Then
                            Dim szVal As String = String.Empty
                            Dim szKey As String = arrStrings(0)
                            If szKey IsNot Nothing AndAlso szKey.Length > 0 Then
                                szKey = szKey.ToLower()
                                For i As Integer = 1 To arrStrings.Length - 1
                                    szVal = szVal & arrStrings(i)
                                Next

                                If Not m_arrMessageLookup.ContainsKey(szKey) Then
                                    m_arrMessageLookup.Add(szKey, szVal)
                                End If
                            End If
                        End If
                    End If
                Loop
            End If
            EposDatabase.cUtilities.CloseStreamReader(objStream)
        End If

    End Sub
    ''' <summary>
    ''' Packets of the last decoded reply, split on line feeds; Reset sets this to Nothing.
    ''' </summary>
    Private m_arrPkts As String()
    ReadOnly Property DataString() As String
        Get
            If m_szData Is Nothing Then Return String.Empty Else Return m_szData
        End Get
    End Property
    ''' <summary>
    ''' Returns the record to its unparsed state. Call it before each DecodeReply: DecodeReply adds
    ''' to the response items and buttons without clearing them, and it keeps the earlier message
    ''' type when no packet sets one.
    ''' </summary>
    Sub Reset()
        m_szData = String.Empty
        m_eMsgType = enumMsgType.eUnknown
        m_szRawData = String.Empty
        m_arrPkts = Nothing
        m_bCancelingMsg = False
        m_bClearInstruction = False
        m_arrReponseItems.Clear()
        m_iRespCode = 0
        m_arrRespButtons.Clear()
        m_szResponseTitle = String.Empty
        m_szResponsePrompt = String.Empty
        m_eResponseType = eResponseType.eNone
    End Sub
    ''' <summary>
    ''' Every packet containing '=' from the replies decoded since the last Reset; GetValue searches
    ''' it in order.
    ''' </summary>
    Private ReadOnly m_arrReponseItems As New ArrayList
    ''' <summary>
    ''' Returns the text after the '=' of the first item starting with "&lt;index&gt;=". For
    ''' "3=c07e125", IndexOf gives 1, so Mid starts at 1-based position 3 and yields "c07e125". No
    ''' match gives an empty string. Items are searched oldest first, so an earlier reply's value is
    ''' found before a later one unless Reset ran between them.
    ''' </summary>
    Private Function GetValue(ByVal iIndex As Integer) As String
        For Each szResp As String In m_arrReponseItems
            If szResp.StartsWith(iIndex.ToString() & "=") Then
                Dim iPos As Integer = szResp.IndexOf("=") + 2
                Return Mid(szResp, iPos)
            End If
        Next

        Return String.Empty
    End Function
    Private m_iRespCode As Integer
    ReadOnly Property RespCode() As Integer
        Get
            Return m_iRespCode
        End Get
    End Property
    ''' <summary>
    ''' Keeps the raw text, removes every "99=0" occurrence wherever it appears, then splits on line
    ''' feeds and classifies each trimmed packet. A packet starting with info: sets a status
    ''' message: the text after the five-character prefix, translated key by key. A "2=nnn" packet
    ''' sets the response code that later chooses the prompt.
    ''' </summary>
    Sub DecodeReply(ByVal szData As String)
        If szData IsNot Nothing AndAlso szData.Length > 0 Then

            m_szRawData = szData

            szData = szData.Replace("99=0", "")

            m_arrPkts = szData.Split(New Char() {Chr(10)})    '"\n"
            If m_arrPkts.Length > 1 Then
                For Each ch As Char In szData
                Next

            End If
            Dim bFound As Boolean
            Dim bShowPleaseWait As Boolean = False
            Dim szMessageText As String = String.Empty

            ' Message type and text are overwritten per packet. With several info packets, the
            ' last one's text is kept, and the type reflects whichever classified packet came
            ' last.
            For Each szReply As String In m_arrPkts
                szReply = Trim(szReply)
                bShowPleaseWait = False
                If szReply.StartsWith("info:") Then
                    Dim szKey As String
                    m_eMsgType = enumMsgType.eStatusInfo
                    szKey = Mid(szReply, 6)
                    ' For "info:a=b", each side is looked up separately and rejoined with '=', so
                    ' "pleasewait=x" becomes "Please Wait=x". Parts with no bundle entry pass
                    ' through trimmed.
                    If szKey.IndexOf("=") > -1 Then
                        Dim arrKeys As String() = szKey.Split(New Char() {CChar("=")})
                        Dim szTemp As String = String.Empty
                        For Each szKeyVal As String In arrKeys
                            If szKeyVal IsNot Nothing Then

                                szMessageText = GetMessage(szKeyVal, bFound)

                                If szTemp.Length > 0 Then szTemp = szTemp & "="
                                szTemp = szTemp & szMessageText
                            End If
                        Next
                        szMessageText = szTemp
                    Else
                        szMessageText = GetMessage(szKey, bFound)
                    End If

                End If
                ' Only a packet with exactly one '=' sets the code, and a non-numeric value leaves
                ' the previous code in place.
                If szReply.StartsWith("2=") Then
                    m_eMsgType = enumMsgType.ePosResponse
                    Dim arrStrings As String() = szReply.Split(New Char() {CChar("=")})
                    If arrStrings.Length = 2 Then
                        Try
                            m_iRespCode = CInt(arrStrings(1))
                        Catch ex As Exception

                        End Try
                    End If
                End If
                ' Info packets and response packets alike are stored here when they contain '='.
                If szReply.IndexOf("=") > -1 Then m_arrReponseItems.Add(szReply)
                ' These two flags stay set until Reset clears them.
                If szReply.StartsWith("cancelingmsg") Then
                    m_bCancelingMsg = True
                    bShowPleaseWait = True
                End If
                If szReply.StartsWith("ClearInstruction") Then
                    m_bClearInstruction = True
                    bShowPleaseWait = True
                End If
            Next
            ' Status info copies the translated text into DataString. A POS response builds the
            ' prompt for codes 400 to 407; any other code leaves the title, prompt and buttons as
            ' they were.
            Select Case m_eMsgType
                Case enumMsgType.eStatusInfo
                    m_szData = szMessageText
                Case enumMsgType.ePosResponse
                    Thread.Sleep(0)
                    Select Case m_iRespCode
                        ' Each button's data is what HandlePromptResponse sends back as field 3:
                        ' "0" to accept and "1" to reject.
                        Case 401
                            m_eResponseType = eResponseType.eButtons
                            m_szResponseTitle = "Accept/reject Signature"
                            m_szResponsePrompt = GetValue(3)

                            m_arrRespButtons.Add(New cRespButton(1, "Accept", "0"))
                            m_arrRespButtons.Add(New cRespButton(2, "Reject", "1"))
                        Case 400
                            m_eResponseType = eResponseType.eString
                            m_szResponseTitle = "Referral Request"
                            'See page 54
                            ' 3 = Referral Key
                            ' 3 = S
                            ' 11 = CallCentre Number
                            ' 12 = CallCentre Terminal Id
                            m_szResponsePrompt = GetValue(3) & vbCrLf & GetValue(11) & vbCrLf & GetValue(12)
                        Case 402
                            m_eResponseType = eResponseType.eButtons
                            m_szResponseTitle = "FallBack Confirmation"
                            m_szResponsePrompt = GetValue(3)

                            m_arrRespButtons.Add(New cRespButton(1, "Accept", "0"))
                            m_arrRespButtons.Add(New cRespButton(2, "Reject", "1"))
                        Case 403
                            m_eResponseType = eResponseType.eButtons
                            m_szResponseTitle = "CNP Confirmation Request"
                            m_szResponsePrompt = GetValue(3)

                            m_arrRespButtons.Add(New cRespButton(1, "Accept", "0"))
                            m_arrRespButtons.Add(New cRespButton(2, "Reject", "1"))
                        ' Offers a single button, which returns "1".
                        Case 404
                            m_eResponseType = eResponseType.eButtons
                            m_szResponseTitle = "DCC Confirmation Request"
                            m_szResponsePrompt = GetValue(3)

                            m_arrRespButtons.Add(New cRespButton(1, "Reject", "1"))
                        ' Reads no prompt text; HandlePromptResponse sends the entered amount as
                        ' field 5.
                        Case 405
                            m_eResponseType = eResponseType.eDouble
                            m_szResponseTitle = "CashBack Confirmation"
                        Case 406
                            m_eResponseType = eResponseType.eString
                            m_szResponseTitle = "GiftCard Security Code"
                            m_szResponsePrompt = GetValue(3)
                        ' The user's answer is expected as "number,postcode" text, which
                        ' HandlePromptResponse splits on the comma.
                        Case 407
                            m_eResponseType = eResponseType.eAddressPostCode
                            m_szResponseTitle = "House No. PostCode"
                            m_szResponsePrompt = GetValue(3)
                    End Select
            End Select
        End If
    End Sub
    Private m_bCancelingMsg As Boolean
    Private m_bClearInstruction As Boolean
    Private m_szResponseTitle As String
    Private m_szResponsePrompt As String
    Private m_eResponseType As eResponseType
    Private ReadOnly m_arrRespButtons As New ArrayList
    Sub New()
    End Sub
    ''' <summary>
    ''' Builds the reply to the current prompt: "2=&lt;code&gt;" first, then the fields for that
    ''' code, then "99=0", each ended by a line feed. For 405 with "5.00" the result is
    ''' "2=405\n3=0\n5=5.00\n99=0\n"; with empty input, field 3 becomes 1 and field 5 is empty.
    ''' RespCode must already hold the code from DecodeReply, because it selects the layout.
    ''' </summary>
    Function HandlePromptResponse(ByVal szData As String) As String
        Dim szResponse As String = "2=" & m_iRespCode.ToString() & ChrW(10)
        Select Case m_iRespCode
            'Strings are returned by adding to the @ 2 & command with a linefeed. 
            '"401" { 2=401 \n 3=c07e125 \n}"
            'Accept reject signature
            Case 401 '{ 2=401 \n 3=c07e125 \n}"
                szResponse = szResponse & "3=" & szData & ChrW(10)
                '99=0 \n 
            Case 400
                'above, with last element listed as below.
                '400,1,0,0,2019,1,4,16,49,15.0,Referral Key,?,?,?,?,?<CR><LF>
                'Therefore the data to be returned for @2 being 400, element 3 is just "\n". 
                'This results in essentially a positive acknowledgement. A "0" should also be allowed.
                '"400" { 2=400 \n 3=0 \n 4=MG 23432442342432C \n}"
                'Referral auth

                If szData.Length > 0 Then
                    ' Any entered text counts as acceptance (3=0) and is sent as field 4. Empty
                    ' text sends 3=1 with an empty field 4.
                    szResponse = szResponse & "3=0" & ChrW(10)
                Else
                    szResponse = szResponse & "3=1" & ChrW(10)
                End If
                szResponse = szResponse & "4=" & szData & ChrW(10)
            Case 402
                '402,1,0,0,2019,1,4,16,49,17.1,FallBack Confirmation,?,?,?,?,?<CR><LF>
                'and also:
                '402,1,0,0,2019,1,4,16,49,17.0,FallBack Confirmation,?,?,?,?,?<CR><LF>
                '@2=402 \n @3=0 \n <CR> is allowed. Therefore the data to be returned for @2 being 400, element 3 is just "\n". Might not work actually, but worth a try. See page 40
                'This results in essentially a positive acknowledgement. A "0" should also be allowed.
                'FallBack confirm
                szResponse = szResponse & "3=" & szData & ChrW(10)
            Case 403
                szResponse = szResponse & "3=" & szData & ChrW(10)
            Case 404
                szResponse = szResponse & "3=" & szData & ChrW(10)
            Case 405
                '@2=405 \n @3=0 \n @5=0.00 \n.
                If szData.Length > 0 Then
                    ' Same pattern as the referral case: a non-empty answer sends 3=0, and the
                    ' value goes in its own numbered field.
                    szResponse = szResponse & "3=0" & ChrW(10)
                Else
                    szResponse = szResponse & "3=1" & ChrW(10)
                End If
                szResponse = szResponse & "5=" & szData & ChrW(10)
            Case 406
                ' 2=406 \n 3=0 \n 6=4817 \n .
                If szData.Length > 0 Then
                    szResponse = szResponse & "3=0" & ChrW(10)
                Else
                    szResponse = szResponse & "3=1" & ChrW(10)
                End If
                szResponse = szResponse & "6=" & szData & ChrW(10)
            Case 407
                'Request for House No. & PostCode for AVS
                'Strings are returned by adding to the @ 2 & command with a linefeed.
                '@2=407 \n @3=0 \n @7=addr."\n".
                'If no 2 & address is entered, the response should be @2=407 \n @3=0 \n @7= . \n @8= \n
                If szData.Length > 0 Then
                    ' The input is split on commas, so "12,XY" gives 7=12 and 8=XY. Without a
                    ' comma, the index error is caught and field 8 is left out. Empty input sends
                    ' only 3=1, with no fields 7 or 8.
                    szResponse = szResponse & "3=0" & ChrW(10)
                    Dim arrData As String() = szData.Split(New Char() {CChar(",")})
                    '@7 - HouseNumber, 
                    '@8 -ESN number, Zip / post code, 
                    '@9 - and indicates whether to store customer details.
                    Try
                        szResponse = szResponse & "7=" & arrData(0) & ChrW(10)
                    Catch ex As Exception

                    End Try
                    Try
                        szResponse = szResponse & "8=" & arrData(1) & ChrW(10)
                    Catch ex As Exception

                    End Try
                Else
                    szResponse = szResponse & "3=1" & ChrW(10)
                End If
            ' Codes not listed pass the input through unchanged as field 3.
            Case Else
                szResponse = szResponse & "3=" & szData & ChrW(10)
        End Select
        szResponse = szResponse & "99=0" & ChrW(10)
        Return szResponse
    End Function
    ''' <summary>
    ''' One prompt button: its number, its caption and the text sent back as field 3.
    ''' </summary>
    Class cRespButton

        Sub New(ByVal iButton As Integer, ByVal szText As String, ByVal szData As String)
            m_iButtonNo = iButton
            m_szButtonText = szText
            m_szRetData = szData
        End Sub
        Public m_szRetData As String
        Public m_iButtonNo As Integer
        Public m_szButtonText As String
    End Class
    Enum eResponseType
        eNone
        eButtons
        eString
        eDouble
        eAddressPostCode
    End Enum
    Enum enumMsgType
        eUnknown
        eStatusInfo
        ePosResponse
    End Enum

End Class
''' <summary>
''' Settings for one request to the payment process; SendString serialises them in a fixed order.
''' </summary>
Public Class cPayScenseRecord
    ''' <summary>
    ''' SendString writes these explicit values, so renumbering the members changes the data sent.
    ''' </summary>
    Enum eTerminalType
        Ingenico_CA_005_RemoteSettle = 2
        Ingenico_CA_005 = 1
        Ingenico_TLV_16 = 0
        Spire_EFT_16_1 = 3
    End Enum
    Private m_eTerminalType As eTerminalType
    Enum eCommsType
        eNone
        eSerial
        eTCPIP
    End Enum
    Private m_bPrintEnabled As Boolean
    Property PrintEnabled() As Boolean
        Get
            Return m_bPrintEnabled
        End Get
        Set(ByVal value As Boolean)
            m_bPrintEnabled = value
        End Set
    End Property
    Private m_szTillIP As String
    Property TillIP() As String
        Get
            If m_szTillIP Is Nothing Then Return String.Empty Else Return m_szTillIP
        End Get
        Set(ByVal value As String)
            m_szTillIP = value
        End Set
    End Property
    Private m_eCommsType As eCommsType
    Property CommsType() As eCommsType
        Get
            Return m_eCommsType
        End Get
        Set(ByVal value As eCommsType)
            m_eCommsType = value
        End Set
    End Property
    Private m_iEftDeviceNo As Integer
    Property EftDeviceNo() As Integer
        Get
            Return m_iEftDeviceNo
        End Get
        Set(ByVal value As Integer)
            m_iEftDeviceNo = value
        End Set
    End Property
    Private m_iDevicePOS As Integer
    Property DevicePOS() As Integer
        Get
            Return m_iDevicePOS
        End Get
        Set(ByVal value As Integer)
            m_iDevicePOS = value
        End Set
    End Property
    Private m_iPortNo As Integer
    Property PortNo() As Integer
        Get
            Return m_iPortNo
        End Get
        Set(ByVal value As Integer)
            m_iPortNo = value
        End Set
    End Property
    Property TerminalType() As eTerminalType
        Get
            Return m_eTerminalType
        End Get
        Set(ByVal value As eTerminalType)
            m_eTerminalType = value
        End Set
    End Property
    ''' <summary>
    ''' Sent as the currency field of a transaction message when no other value is set.
    ''' </summary>
    Private m_szCurrencyCode As String = "826"
    Property CurrencyCode() As String
        Get
            If m_szCurrencyCode Is Nothing Then Return String.Empty Else Return m_szCurrencyCode
        End Get
        Set(ByVal value As String)
            m_szCurrencyCode = value
        End Set
    End Property
    Private m_bPromptForGratuity As Boolean
    Property PromptForGratuity() As Boolean
        Get
            Return m_bPromptForGratuity
        End Get
        Set(ByVal value As Boolean)
            m_bPromptForGratuity = value
        End Set
    End Property
    Private m_bPromptForCashBack As Boolean
    Property PromptForCashBack() As Boolean
        Get
            Return m_bPromptForCashBack
        End Get
        Set(ByVal value As Boolean)
            m_bPromptForCashBack = value
        End Set
    End Property
    ''' <summary>
    ''' SendString writes a member's position number, so reordering or inserting members changes the
    ''' value sent.
    ''' </summary>
    Enum eTransType
        Sale
        refund
        Void
        Duplicate
        CashAdvance
        PWCB
        PreAuth
        Completion
        VerifyCardHolder
        VerifyAccount
        Reversal
        CancelCurrentTransaction
    End Enum
    Private m_eTransType As eTransType
    Property TransType() As eTransType
        Get
            Return m_eTransType
        End Get
        Set(ByVal value As eTransType)
            m_eTransType = value
        End Set
    End Property
    Private m_dCashBackValue As Double
    Property CashBackValue() As Double
        Get
            Return m_dCashBackValue
        End Get
        Set(ByVal value As Double)
            m_dCashBackValue = value
        End Set
    End Property
    Private m_lTransRef As Long
    Property TransRef() As Long
        Get
            Return m_lTransRef
        End Get
        Set(ByVal value As Long)
            m_lTransRef = value
        End Set
    End Property
    Private m_bCustomerNotPresent As Boolean
    Property CustomerNotPresent() As Boolean
        Get
            Return m_bCustomerNotPresent
        End Get
        Set(ByVal value As Boolean)
            m_bCustomerNotPresent = value
        End Set
    End Property
    Private m_dValue As Double
    Property TransValue() As Double
        Get
            Return m_dValue
        End Get
        Set(ByVal value As Double)
            m_dValue = value
        End Set
    End Property
    ''' <summary>
    ''' Mirrors the flag that DecodeReply clears at its start.
    ''' </summary>
    ReadOnly Property ReportComplete() As Boolean
        Get
            Return m_bPacketOK
        End Get
    End Property
    ''' <summary>
    ''' Its number is the first field of every SendString message and selects which other fields
    ''' follow.
    ''' </summary>
    Enum eNumReportType
        eNONE
        eTransaction
        eGetReport
        eCancelTransaction
        eDISCONNECT
        eRegisterForPAT
    End Enum
    Enum eGetReportType
        eBanking
        eEod
        eXbal
        eZbal
    End Enum

    Private m_eReportType As eNumReportType = eNumReportType.eNONE
    Property ReportType() As eNumReportType
        Get
            Return m_eReportType
        End Get
        Set(ByVal value As eNumReportType)
            m_eReportType = value
        End Set
    End Property
    Private m_eGetReportType As eGetReportType
    Property GetReportType() As eGetReportType
        Get
            Return m_eGetReportType
        End Get
        Set(ByVal value As eGetReportType)
            m_eGetReportType = value
        End Set
    End Property

    Private m_dPwcbValue As Double
    Property PwcbValue() As Double
        Get
            Return m_dPwcbValue
        End Get
        Set(ByVal value As Double)
            m_dPwcbValue = value
        End Set
    End Property
    Private m_bPacketOK As Boolean = False

    Private m_szTerminalID As String
    ''' <summary>
    ''' Clears the flag read by ReportComplete, splits the reply on commas, and returns the flag.
    ''' </summary>
    Function DecodeReply(ByVal szData As String) As Boolean
        Dim arrStrings As String()
        m_bPacketOK = False
        If szData.Length <> 0 Then
            arrStrings = szData.Split(New Char() {CChar(",")})

            For Each str As String In arrStrings
            Next
        End If

        Return m_bPacketOK
    End Function
    Property TerminalID() As String
        Get
            Return m_szTerminalID
        End Get
        Set(ByVal value As String)
            m_szTerminalID = value
        End Set
    End Property
    Private m_szPortName As String
    Property PortName() As String
        Get
            Return m_szPortName
        End Get
        Set(ByVal value As String)
            m_szPortName = value
        End Set
    End Property
    ''' <summary>
    ''' Joins the fields for the current ReportType, each followed by ChrW(4), and ends the message
    ''' with a line feed; eNONE gives only the line feed. Enums are written as numbers by CStr and
    ''' booleans as numbers by BoolToNumber. Doubles go through CStr, whose decimal separator
    ''' follows the current culture. A disconnect message is therefore "4", ChrW(4), line feed.
    ''' </summary>
    Function SendString() As String
        Dim szString As String = String.Empty
        Select Case Me.m_eReportType
            Case eNumReportType.eDISCONNECT
                szString = szString & CStr(m_eReportType) & ChrW(4)
            ' The fields carry no names, so their meaning rests on this order: kind, reference,
            ' transaction type, value, cashback, three flags, currency, PWCB value, terminal ID,
            ' terminal type, port name, print flag, comms type.
            Case eNumReportType.eTransaction
                szString = szString & CStr(m_eReportType) & ChrW(4)
                szString = szString & CStr(m_lTransRef) & ChrW(4)
                szString = szString & CStr(m_eTransType) & ChrW(4)
                szString = szString & CStr(m_dValue) & ChrW(4)
                szString = szString & CStr(m_dCashBackValue) & ChrW(4)
                szString = szString & CStr(EposDatabase.cUtilities.BoolToNumber(m_bPromptForCashBack)) & ChrW(4)
                szString = szString & CStr(EposDatabase.cUtilities.BoolToNumber(m_bPromptForGratuity)) & ChrW(4)
                szString = szString & CStr(EposDatabase.cUtilities.BoolToNumber(m_bCustomerNotPresent)) & ChrW(4)
                szString = szString & CurrencyCode & ChrW(4)
                szString = szString & CStr(PwcbValue) & ChrW(4)
                szString = szString & TerminalID & ChrW(4)
                szString = szString & CStr(TerminalType) & ChrW(4)
                szString = szString & PortName & ChrW(4)
                szString = szString & CStr(EposDatabase.cUtilities.BoolToNumber(PrintEnabled)) & ChrW(4)
                szString = szString & CStr(CommsType) & ChrW(4)

            Case eNumReportType.eGetReport
                szString = szString & CStr(m_eReportType) & ChrW(4)
                szString = szString & TerminalID & ChrW(4)
                szString = szString & CStr(GetReportType) & ChrW(4)
                szString = szString & CStr(TerminalType) & ChrW(4)
                szString = szString & PortName & ChrW(4)
                szString = szString & CStr(CommsType) & ChrW(4)
            Case eNumReportType.eCancelTransaction
                szString = szString & CStr(m_eReportType) & ChrW(4)
                szString = szString & CStr(m_lTransRef) & ChrW(4)
                szString = szString & TerminalID & ChrW(4)
                szString = szString & CStr(CommsType) & ChrW(4)
            ' After the terminal ID and comms type come the port number, terminal type, till IP,
            ' device POS and EFT device numbers.
            Case eNumReportType.eRegisterForPAT
                szString = szString & CStr(ReportType) & ChrW(4)
                szString = szString & TerminalID & ChrW(4)
                szString = szString & CStr(CommsType) & ChrW(4)
                szString = szString & CStr(PortNo) & ChrW(4)
                szString = szString & CStr(TerminalType) & ChrW(4)
                szString = szString & TillIP & ChrW(4)
                szString = szString & CStr(DevicePOS) & ChrW(4)
                szString = szString & CStr(EftDeviceNo) & ChrW(4)
        End Select
        Return szString & ChrW(10)
    End Function

End Class
