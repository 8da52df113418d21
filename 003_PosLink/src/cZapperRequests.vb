' Wraps a payment service's REST API for one till: it builds QR code payment links, posts bill
' details, polls for payments, acknowledges them, and fetches site credentials using a one-time
' PIN. The constructor must run first, because it trims the configuration, loads or creates a
' persistent POS ID in a file under the app path, and sets up the web request helper that every
' call uses. Every request URL is built by MakeURL from the base URL, merchant ID and site ID. The
' bill, payment and acknowledgement calls also send signed headers from MakeRequestHeaders. The
' two payment queries share the last response body so that an unchanged reply is not logged twice,
' and recent POS references are kept in a list shared by all instances.
Imports EposDatabase
Imports EposWebComms
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Public Class cZapperRequests
    Implements IDisposable

#Region "Variables"
    ''' <summary>
    ''' Till record whose EcrNo goes into POS references, the credential string and the web helper's
    ''' Terminal setting.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    Private m_szMerchantID As String
    Private m_szSiteID As String
    Private m_szVersion As String
    ''' <summary>
    ''' Colon-joined configuration that the constructor builds from the untrimmed arguments, so
    ''' surrounding spaces in the settings appear here even though requests use trimmed values.
    ''' </summary>
    Private m_szCredString As String
    ''' <summary>
    ''' Persistent identifier sent as PosId in bill bodies; the constructor reads it from, or writes
    ''' it to, a text file under the app path.
    ''' </summary>
    Private m_szPosID As String = Nothing
    Private m_szPosKey As String
    Private m_szSecret As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szCompanyCode As String
    Private m_szMacAddress As String
    Private m_objWebRequests As cWebRequest = Nothing
    ''' <summary>
    ''' Shared by every instance: the most recent POS references, which CreatePosReference caps at
    ''' ten.
    ''' </summary>
    Private Shared m_arrPosRef As New ArrayList
    ''' <summary>
    ''' Last raw body returned by either payment query, compared on each poll so that only a changed
    ''' reply is logged.
    ''' </summary>
    Private m_szLastPollResult As String = String.Empty
#End Region

#Region "Types"
    ''' <summary>
    ''' Acknowledgement outcomes; AckPayment sends the member's integer value in the Status field,
    ''' so eSuccessful goes out as 2 and eFailed as 3.
    ''' </summary>
    Public Enum eACKStatus
        eUNKNOWN = 0
        eDontKnow = 1
        eSuccessful = 2
        eFailed = 3
        eExpired = 4
    End Enum
#End Region


    ''' <summary>
    ''' Maps Nothing to an empty string, so callers can compare or split the value without a null
    ''' check.
    ''' </summary>
    Public ReadOnly Property CredString As String
        Get
            If m_szCredString Is Nothing Then
                Return String.Empty
            Else
                Return m_szCredString
            End If
        End Get
    End Property


    ''' <summary>
    ''' Output of MakeQRCode; all three strings stay empty when the inputs fail its guard.
    ''' </summary>
    Public Class cMakeQRCodeResult
        Public m_szQrCode As String
        Public m_szPosReference As String
        Public m_szTransRef As String
    End Class

    Public Class cRequestOneTimePinResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' m_bError is set only when the request fails; a reply that cannot be decoded leaves it False
    ''' with empty strings, so callers should also check m_szKey.
    ''' </summary>
    Public Class cGetMerchantSiteDetailsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szKey As String = String.Empty
        Public m_szSecret As String = String.Empty
        Public m_szCurrency As String = String.Empty
        Public m_szResturantName As String = String.Empty
    End Class

    Public Class cZapperReturn
        Public m_bError As Boolean
        Public m_szError As String
    End Class


    ''' <summary>
    ''' m_arrRecords stays Nothing when no record qualifies, so test it for Nothing before reading
    ''' Length.
    ''' </summary>
    Public Class cPollPaymentsResult
        Public m_bError As Boolean
        Public m_szError As String

        Public m_arrRecords() As cPollPaymentRec
    End Class

    Public Class cAckPaymentResult
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cPollPaymentRec

        Public m_szPaymentId As String
        Public m_szMerchantOrderId As String
        Public m_szPosRef As String
        Public m_dPaidAmount As Double
        Public m_dTotalVoucherAmount As Double
        Public m_dZapperDiscountAmount As Double
        Public m_dTipAmount As Double
        Public m_iReceiptStatus As Integer
        Public m_dInvoicedAmount As Double
        Private m_szTableName As String

        ''' <summary>
        ''' Adds paid, voucher, discount and tip amounts and rounds to two places with Math.Round's
        ''' default to-even rule, which removes floating-point residue; e.g. 12.5 + 2 + 0.5 + 1.25
        ''' gives 16.25.
        ''' </summary>
        Public ReadOnly Property TotalPaid As Double
            Get
                Return Math.Round(m_dPaidAmount + m_dTotalVoucherAmount + m_dZapperDiscountAmount + m_dTipAmount, 2)
            End Get
        End Property

        ''' <summary>
        ''' The getter turns Nothing into an empty string, so StartsWith and comparisons on the
        ''' value do not throw.
        ''' </summary>
        Public Property TableName As String
            Get
                Return If(m_szTableName Is Nothing, String.Empty, m_szTableName)
            End Get
            Set(value As String)
                m_szTableName = value
            End Set
        End Property

    End Class


#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose call; no resources are released, the flag only records that Dispose
    ''' ran.
    ''' </summary>
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Uses a one-time PIN to fetch the site's key, secret, currency and restaurant name. The
    ''' reply's "data" field holds Base64 text that decodes to a second JSON document containing
    ''' those values.
    ''' </summary>
    Public Function GetMerchantSiteDetails(szPinCode As String) As cGetMerchantSiteDetailsResult
        Dim objResult As New cGetMerchantSiteDetailsResult
        cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "In GetMerchantSiteDetails")
        Dim objResponse As cWebRequest.cWebRequestResult
        ' Passes Nothing for headers, unlike the bill and payment calls, so no signature is needed
        ' for this request.
        objResponse = m_objWebRequests.DoGETRequest(MakeURL("api/v2/merchants/" & m_szMerchantID & "/sites/" & m_szSiteID & "?OneTimePin=" & szPinCode),
                                                    Nothing, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = objResponse.m_szError
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "In GetMerchantSiteDetails Got response")

            Dim objJSONDecoder As New cJSONDecoderEx(objResponse.m_szData)
            Dim szData As String = String.Empty

            objJSONDecoder.Decode()
            szData = objJSONDecoder.GetString("data")
            ' Removes every double quote so that only the Base64 text reaches the decoder.
            szData = szData.Replace("""", "")

            Dim arrResult As Byte()
            ' Invalid Base64 throws FormatException; it is caught and treated as no data, which
            ' leaves the result without an error and with empty fields.
            Try
                arrResult = Convert.FromBase64String(szData)
            Catch ex As Exception
                arrResult = Nothing
            End Try

            If arrResult IsNot Nothing Then
                Dim szDecodedString As String
                Try
                    szDecodedString = System.Text.Encoding.UTF8.GetString(arrResult, 0, arrResult.Length)
                Catch ex As Exception
                    szDecodedString = String.Empty
                End Try
                ' An empty decoded string skips parsing, so the result keeps its empty defaults.
                If szDecodedString IsNot Nothing AndAlso szDecodedString.Length > 0 Then
                    cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "In GetMerchantSiteDetails Decoded site details")
                    Dim objResultDecoder As New cJSONDecoderEx(szDecodedString)
                    objResultDecoder.Decode()
                    objResult.m_szKey = objResultDecoder.GetString("Key")
                    objResult.m_szSecret = objResultDecoder.GetString("Secret")
                    objResult.m_szCurrency = objResultDecoder.GetString("IsoCode")
                    objResult.m_szResturantName = objResultDecoder.GetString("ResturantName")
                End If
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Only the request status is reported; the reply body is not read.
    ''' </summary>
    Public Function RequestOneTimePin() As cRequestOneTimePinResult
        Dim objResult As New cRequestOneTimePinResult


        Dim objResponse As cWebRequest.cWebRequestResult
        objResponse = m_objWebRequests.DoGETRequest(MakeURL("api/v2/merchants/" & m_szMerchantID & "/sites/" & m_szSiteID & "/onetimepins"),
                                                    Nothing, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = objResponse.m_szError
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Builds a payment link for the amount and returns it with the transaction reference and a new
    ''' POS reference. Callers pass that POS reference to SendBillDetails or GetPaymentByPOSID.
    ''' </summary>
    Public Function MakeQRCode(dValue As Double, objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, szCurrencyCode As String, szRestaurantName As String, eTipOption As cInterfaces.cZapperInterface.eZapperTipOption, bSplitEnabled As Boolean, szTableNo As String) As cMakeQRCodeResult
        Dim objResult As New cMakeQRCodeResult
        objResult.m_szQrCode = String.Empty
        objResult.m_szPosReference = String.Empty
        objResult.m_szTransRef = String.Empty

        ' An empty base URL, merchant ID or site ID, or a zero amount, returns the all-empty
        ' result and creates no POS reference. Negative amounts pass this check.
        If m_szBaseURL.Length > 0 AndAlso m_szMerchantID.Length > 0 AndAlso m_szSiteID.Length > 0 AndAlso dValue <> 0 Then

            Dim objGID As New Guid(objTrans.TransactionGUID)

            ' Reads the first eight bytes of the GUID's byte array as a signed 64-bit integer,
            ' which can be negative, then appends "-" and TransactionPos. For example, an integer
            ' of 42 and position 3 give "42-3".
            objResult.m_szTransRef = BitConverter.ToInt64(objGID.ToByteArray, 0).ToString & "-" & objTrans.TransactionPos

            ' Each link gets a fresh reference, which is also added to the shared list.
            objResult.m_szPosReference = CreatePosReference()

            Dim szTipText As String = String.Empty
            ' Each tip option selects a fixed segment; eNone and any unlisted value add no tip
            ' segment.
            Select Case eTipOption
                Case cInterfaces.cZapperInterface.eZapperTipOption.eNone
                    szTipText = String.Empty
                Case cInterfaces.cZapperInterface.eZapperTipOption.eAt10Percent
                    szTipText = "40n|298|13"
                Case cInterfaces.cZapperInterface.eZapperTipOption.eAt12And5Percent
                    szTipText = "40n|278|13"
                Case cInterfaces.cZapperInterface.eZapperTipOption.eAt15Percent
                    szTipText = "40n||13"
                Case cInterfaces.cZapperInterface.eZapperTipOption.eAt17And5Percent
                    szTipText = "40n|280|13"
                Case cInterfaces.cZapperInterface.eZapperTipOption.eAt18Percent
                    szTipText = "40n|282|13"
                Case cInterfaces.cZapperInterface.eZapperTipOption.eAt20Percent
                    szTipText = "40n|284|13"
                Case Else
                    szTipText = String.Empty
            End Select

            ' Segments are comma-joined, so a non-empty tip segment needs a trailing comma; the
            ' split segment already ends with one.
            If szTipText.Length > 0 Then
                szTipText &= ","
            End If

            Dim szSplitText As String = String.Empty
            If bSplitEnabled Then
                szSplitText = "63n||18,"
            End If

            ' An empty currency code falls back to GBP.
            If szCurrencyCode.Length = 0 Then
                szCurrencyCode = "GBP"
            End If


            Dim szRestaurantText As String = String.Empty
            ' The leading comma is added only when a name is given, so no empty trailing segment
            ' is produced.
            If szRestaurantName.Length > 0 Then
                szRestaurantText = ",38|" & szRestaurantName
            End If

            ' Joins the merchant and site IDs, the amount (converted by VB's default
            ' Double-to-string conversion), the optional tip and split segments, the transaction
            ' and POS references, the table number, the clerk description, the currency and the
            ' optional restaurant name. With eNone, no split and no name, only the mandatory
            ' segments appear.
            objResult.m_szQrCode = "http://2.zap.pe?t=6&i=" & m_szMerchantID & ":" & m_szSiteID & ":7[34|" & dValue & "|11," & szTipText & szSplitText & "33n|" & objResult.m_szTransRef & "|10,66|" & objResult.m_szPosReference & "|10,77|" & szTableNo & "|10,78|" & objCurrentClerk.Description & "|10:10[39|" & szCurrencyCode & szRestaurantText
            cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "Created QR Code: " & objResult.m_szQrCode)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Builds a 16-character reference: 8 hex digits from the clock, then the location, then the
    ''' till number left-padded with zeros to fill the remaining width.
    ''' </summary>
    Private Function CreatePosReference() As String
        Dim szPosRef As String = String.Empty

        ' Keeps the low 32 bits of the tick count and formats them as 8 uppercase hex digits, so
        ' the value repeats roughly every seven minutes of ticks.
        szPosRef = String.Format("{0:X8}", DateTime.Now.Ticks And &HFFFFFFFFL)

        szPosRef &= m_szLocation

        ' For example, location "LOC" gives 11 characters, so iPad is 5 and till 7 becomes
        ' "00007". A location longer than eight characters makes iPad negative, and PadLeft then
        ' throws ArgumentOutOfRangeException. A till number wider than iPad is not truncated, so
        ' the reference grows past 16 characters.
        Dim iPad As Integer = 16 - szPosRef.Length
        szPosRef &= m_objThisEcr.EcrNo.ToString.PadLeft(iPad, "0"c)

        ' A repeated reference is not added again, because the list is shared by all instances.
        If Not m_arrPosRef.Contains(szPosRef) Then
            m_arrPosRef.Add(szPosRef)
        End If
        ' Each call adds at most one entry, so removing the oldest entry keeps the list at ten.
        If m_arrPosRef.Count > 10 Then
            m_arrPosRef.RemoveAt(0)
        End If

        Return szPosRef
    End Function

    ''' <summary>
    ''' Posts the bill for a POS reference as hand-built JSON with LF-separated lines. m_bError and
    ''' m_szError are set only when the request reports eError.
    ''' </summary>
    Public Function SendBillDetails(szPosRef As String, dValue As Double, objTrans As cTransaction) As cZapperReturn
        Dim objResult As New cZapperReturn
        Dim szJSON As String = String.Empty
        Dim objHeaders As cWebRequest.cHeaderInfo = MakeRequestHeaders()

        Dim c As Char = vbLf

        szJSON &= "{" & c
        szJSON &= cUtilities.OutPutJsonLine("PosId", m_szPosID, True) & "," & c
        szJSON &= cUtilities.OutPutJsonLine("PosReference", szPosRef, True) & "," & c
        ' CStr formats the amount with the current culture's decimal separator.
        szJSON &= cUtilities.OutPutJsonLine("BillAmount", CStr(dValue), True) & "," & c

        ' The transaction's items are inserted as-is after BillAmount's trailing comma and before
        ' the closing brace, so they must form the rest of a valid JSON object.
        szJSON &= objTrans.GetZapperJSONItems

        szJSON &= "}" & c

        cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "SendBillDetails Sent: " & szJSON)

        Dim objResponse As cWebRequest.cWebRequestResult

        ' Uses signed headers, built freshly for this call.
        objResponse = m_objWebRequests.DoPostRequest(MakeURL("api/v2/merchants/" & m_szMerchantID & "/sites/" & m_szSiteID & "/bills"), objHeaders,
                                                 szJSON, "application/json;charset=UTF-8", "application/json;charset=UTF-8")

        If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = objResponse.m_szError
            cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "SendBillDetails Error: " & objResponse.m_szError)
        End If


        Return objResult
    End Function


    ''' <summary>
    ''' Confirms one payment by posting a one-element JSON array that holds its ID, status and
    ''' message.
    ''' </summary>
    Public Function AckPayment(szPaymentID As String, szError As String, iStatus As eACKStatus) As cAckPaymentResult
        Dim objResult As New cAckPaymentResult

        Dim objHeaders As cWebRequest.cHeaderInfo = MakeRequestHeaders()

        Dim c As Char = vbLf

        Dim szJSON As String = String.Empty

        szJSON &= "[" & c
        szJSON &= "{" & c

        ' An empty error text becomes "OK", so Message is never empty.
        If szError.Length = 0 Then
            szError = "OK"
        End If

        szJSON &= cUtilities.OutPutJsonLine("PaymentId", szPaymentID, False) & "," & c
        ' Sends the enum's integer value rather than its name.
        szJSON &= cUtilities.OutPutJsonLine("Status", CStr(CInt(iStatus)), False) & "," & c
        szJSON &= cUtilities.OutPutJsonLine("Message", szError, True) & c
        szJSON &= "}" & c
        szJSON &= "]" & c


        cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "AckPayment Sent: " & szJSON)
        Dim objResponse As cWebRequest.cWebRequestResult

        objResponse = m_objWebRequests.DoPostRequest(MakeURL("api/v2/merchants/" & m_szMerchantID & "/sites/" & m_szSiteID & "/PaymentConfirmations"), objHeaders,
                                                 szJSON, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        ' Only eNoError counts as success here, while the other methods treat only eError as
        ' failure.
        If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            objResponse.m_szData.Replace(",""", "," & c & """")
            Dim objDecoder As New cJSONDecoderEx(objResponse.m_szData)
            objDecoder.Decode()

        Else
            objResult.m_bError = True
            objResult.m_szError = objResponse.m_szError
        End If
        ' The reply is logged on both success and failure.
        cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "AckPayment Got: " & objResponse.m_szData)
        Return objResult
    End Function

    ''' <summary>
    ''' Fetches the payments that match one POS reference. Unlike PollPayments, it keeps every
    ''' record, including those whose table name starts with TERMINAL.
    ''' </summary>
    Public Function GetPaymentByPOSID(szPosID As String) As cPollPaymentsResult
        Dim objResult As New cPollPaymentsResult
        Dim objHeaders As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim c As Char = vbLf

        Dim objResponse As cWebRequest.cWebRequestResult
        objResponse = m_objWebRequests.DoGETRequest(MakeURL("api/v2/merchants/" & m_szMerchantID & "/sites/" & m_szSiteID & "/Payments?PosReference=" & szPosID),
                                                    objHeaders, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = objResponse.m_szError
        Else
            Dim szData As String = objResponse.m_szData
            ' This comparison uses the same field as PollPayments, so alternating calls that
            ' return different bodies are logged each time.
            If m_szLastPollResult <> objResponse.m_szData Then
                cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "In PollPayments Got: " & objResponse.m_szData)
                m_szLastPollResult = objResponse.m_szData
                szData = szData.Replace(",""", "," & c & """")
            End If
            Dim objJSONDecoder As New cJSONDecoderEx(objResponse.m_szData)
            ' Registers the names that DecodeWithFields extracts for each record.
            objJSONDecoder.AddField("ID")
            objJSONDecoder.AddField("PosReference")
            objJSONDecoder.AddField("MerchantOrderId")
            objJSONDecoder.AddField("InvoicedAmount")
            objJSONDecoder.AddField("PaidAmount")
            objJSONDecoder.AddField("TotalVoucherAmount")
            objJSONDecoder.AddField("ZapperDiscountAmount")
            objJSONDecoder.AddField("TipAmount")
            objJSONDecoder.AddField("ReceiptStatus")
            objJSONDecoder.AddField("TableName")
            objJSONDecoder.DecodeWithFields()
            Dim iNextRec As Integer
            Dim objRec As cJSONDecoderEx.cRecordObject
            ' The array grows by one per kept record through ReDim Preserve, which copies it each
            ' time. Nothing records are skipped, so output indices can differ from the decoder's.
            For iLoop As Integer = 0 To objJSONDecoder.RecordCount - 1
                objRec = objJSONDecoder.GetRecord(iLoop)
                If objRec IsNot Nothing Then
                    If objResult.m_arrRecords Is Nothing Then
                        iNextRec = 0
                    Else
                        iNextRec = objResult.m_arrRecords.Length
                    End If
                    ReDim Preserve objResult.m_arrRecords(iNextRec)
                    objResult.m_arrRecords(iNextRec) = New cPollPaymentRec
                    objResult.m_arrRecords(iNextRec).m_szPaymentId = objRec.GetString("id")
                    objResult.m_arrRecords(iNextRec).m_szPosRef = objRec.GetString("PosReference")
                    objResult.m_arrRecords(iNextRec).m_szMerchantOrderId = objRec.GetString("MerchantOrderId")
                    objResult.m_arrRecords(iNextRec).m_dInvoicedAmount = objRec.GetDouble("InvoicedAmount")
                    objResult.m_arrRecords(iNextRec).m_dPaidAmount = objRec.GetDouble("PaidAmount")
                    objResult.m_arrRecords(iNextRec).m_dTotalVoucherAmount = objRec.GetDouble("TotalVoucherAmount")
                    objResult.m_arrRecords(iNextRec).m_dZapperDiscountAmount = objRec.GetDouble("ZapperDiscountAmount")
                    objResult.m_arrRecords(iNextRec).m_dTipAmount = objRec.GetDouble("TipAmount")
                    objResult.m_arrRecords(iNextRec).m_iReceiptStatus = objRec.GetInt("ReceiptStatus")
                    objResult.m_arrRecords(iNextRec).TableName = objRec.GetString("TableName")
                End If
            Next
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Fetches all current payments for the site, with no POS reference filter.
    ''' </summary>
    Public Function PollPayments() As cPollPaymentsResult
        Dim objResult As New cPollPaymentsResult
        Dim objHeaders As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim c As Char = vbLf

        Dim objResponse As cWebRequest.cWebRequestResult
        objResponse = m_objWebRequests.DoGETRequest(MakeURL("api/v2/merchants/" & m_szMerchantID & "/sites/" & m_szSiteID & "/Payments"),
                                                    objHeaders, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = objResponse.m_szError
        Else
            Dim szData As String = objResponse.m_szData
            If m_szLastPollResult <> objResponse.m_szData Then
                cLog.Log(m_szAppPath, cLog.eLogType.Zapper, "In PollPayments Got: " & objResponse.m_szData)
                m_szLastPollResult = objResponse.m_szData
                szData = szData.Replace(",""", "," & c & """")
            End If
            Dim objJSONDecoder As New cJSONDecoderEx(objResponse.m_szData)
            objJSONDecoder.AddField("ID")
            objJSONDecoder.AddField("PosReference")
            objJSONDecoder.AddField("MerchantOrderId")
            objJSONDecoder.AddField("InvoicedAmount")
            objJSONDecoder.AddField("PaidAmount")
            objJSONDecoder.AddField("TotalVoucherAmount")
            objJSONDecoder.AddField("ZapperDiscountAmount")
            objJSONDecoder.AddField("TipAmount")
            objJSONDecoder.AddField("ReceiptStatus")
            objJSONDecoder.AddField("TableName")
            objJSONDecoder.DecodeWithFields()
            Dim iNextRec As Integer
            Dim objRec As cJSONDecoderEx.cRecordObject
            For iLoop As Integer = 0 To objJSONDecoder.RecordCount - 1
                objRec = objJSONDecoder.GetRecord(iLoop)
                ' Records whose TableName starts with "TERMINAL" are left out; the
                ' culture-sensitive StartsWith also compares case.
                If objRec IsNot Nothing AndAlso Not objRec.GetString("TableName").StartsWith("TERMINAL") Then
                    If objResult.m_arrRecords Is Nothing Then
                        iNextRec = 0
                    Else
                        iNextRec = objResult.m_arrRecords.Length
                    End If
                    ReDim Preserve objResult.m_arrRecords(iNextRec)
                    objResult.m_arrRecords(iNextRec) = New cPollPaymentRec
                    objResult.m_arrRecords(iNextRec).m_szPaymentId = objRec.GetString("id")
                    objResult.m_arrRecords(iNextRec).m_szPosRef = objRec.GetString("PosReference")
                    objResult.m_arrRecords(iNextRec).m_szMerchantOrderId = objRec.GetString("MerchantOrderId")
                    objResult.m_arrRecords(iNextRec).m_dInvoicedAmount = objRec.GetDouble("InvoicedAmount")
                    objResult.m_arrRecords(iNextRec).m_dPaidAmount = objRec.GetDouble("PaidAmount")
                    objResult.m_arrRecords(iNextRec).m_dTotalVoucherAmount = objRec.GetDouble("TotalVoucherAmount")
                    objResult.m_arrRecords(iNextRec).m_dZapperDiscountAmount = objRec.GetDouble("ZapperDiscountAmount")
                    objResult.m_arrRecords(iNextRec).m_dTipAmount = objRec.GetDouble("TipAmount")
                    objResult.m_arrRecords(iNextRec).m_iReceiptStatus = objRec.GetInt("ReceiptStatus")
                    objResult.m_arrRecords(iNextRec).TableName = objRec.GetString("TableName")
                End If
            Next
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Hashes the secret, "&amp;" and the POS key with SHA-256. For example, secret "ab" and key
    ''' "k1" hash the text "AB&amp;K1".
    ''' </summary>
    Private Function CreateSecuritySignature() As String
        Dim szResult As String = String.Empty
        Dim sz As String = m_szSecret & "&" & m_szPosKey

        ' Uppercasing means the letter case of the configured values does not change the
        ' signature.
        sz = sz.ToUpper()

        ' The ASCII encoding turns any non-ASCII character into '?', so such characters all hash
        ' alike.
        Dim bytInput As Byte() = Encoding.ASCII.GetBytes(sz)
        Dim bytResult As Byte() = SHA256.Create().ComputeHash(bytInput)
        ' The 32 hash bytes become 64 uppercase hex characters once BitConverter's dashes are
        ' removed.
        szResult = BitConverter.ToString(bytResult).Replace("-", "")

        Return szResult
    End Function

    ''' <summary>
    ''' Builds headers freshly for each request; the signature depends only on the secret and POS
    ''' key, so it is the same every time.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim objHeaders As New cWebRequest.cHeaderInfo

        objHeaders.AddHeader("SiteId", m_szSiteID)
        objHeaders.AddHeader("PosKey", m_szPosKey)
        objHeaders.AddHeader("PosType", "POSLink")
        objHeaders.AddHeader("PosVersion", m_szVersion)
        objHeaders.AddHeader("Signature", CreateSecuritySignature())

        Return objHeaders
    End Function

    ''' <summary>
    ''' Adds a slash only when the base lacks one, so bases "a" and "a/" with endpoint "b" both give
    ''' "a/b".
    ''' </summary>
    Private Function MakeURL(szEndPoint As String) As String
        Dim szResult As String = m_szBaseURL
        If Not szResult.EndsWith("/") Then
            szResult = szResult & "/"
        End If
        szResult = szResult & szEndPoint
        Return szResult
    End Function


    ''' <summary>
    ''' Stores the trimmed settings, loads or creates the persistent POS ID, and configures the web
    ''' helper. Every request method depends on that helper, so it must be set up here before any
    ''' call.
    ''' </summary>
    Public Sub New(objThisEcr As EposDatabase.cECRRec, szAppPath As String, szURL As String, szMerchantID As String, szSiteID As String, szPosKey As String, szSecret As String, iTimeout As Integer, szLocation As String, szCompanyCode As String, szVersion As String, szMacAddress As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_szSiteID = Trim(szSiteID)
        m_szMerchantID = Trim(szMerchantID)
        m_iTimeOut = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        m_szPosKey = Trim(szPosKey)
        m_szSecret = Trim(szSecret)
        m_szVersion = szVersion
        m_szCredString = m_szCompanyCode & ":" & m_szLocation & ":" & m_objThisEcr.EcrNo & ":" & szURL & ":" & szMerchantID & ":" & szSiteID & ":" & szPosKey & ":" & szSecret & ":" & iTimeout

        ' The app path is joined without a separator, so it must already end with one.
        Dim szPosIDFile As String = m_szAppPath & "ZapperPosID.txt"
        Dim szID As String = String.Empty

        If cUtilities.FileExists(szPosIDFile) Then
            Dim objReader As StreamReader = cUtilities.OpenFileStreamReader(szPosIDFile)
            If objReader IsNot Nothing Then
                ' Only the first line is read; any later lines are ignored.
                szID = objReader.ReadLine()
                cUtilities.CloseStreamReader(objReader)
            End If
        End If

        If szID IsNot Nothing AndAlso szID.Length > 0 Then
            m_szPosID = szID
        End If

        If m_szPosID Is Nothing Then
            m_szPosID = String.Empty
        End If

        ' A missing file, an unreadable file or an empty first line yields a new uppercase GUID,
        ' which is written out so later runs reuse it. If the writer cannot be opened, the new ID
        ' lasts only for this instance.
        If m_szPosID.Length = 0 Then
            m_szPosID = Guid.NewGuid().ToString.ToUpper
            Dim objWriter As StreamWriter = cUtilities.OpenStreamWriter(szPosIDFile, False, False)
            If objWriter IsNot Nothing Then
                objWriter.WriteLine(m_szPosID)
                cUtilities.CloseStreamWriter(objWriter)
            End If
        End If


        m_szMacAddress = szMacAddress

        ' One helper serves every request and carries the location, till number, company code and
        ' timeout.
        m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersion)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode

    End Sub
End Class
