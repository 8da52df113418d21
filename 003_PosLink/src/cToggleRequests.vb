''' <summary>
''' Requests to the Toggle gift card system: card details and balance, credit or debit of a card,
''' and the reversal of an earlier transaction.
''' </summary>
Public Class cToggleRequests
    Implements IDisposable

#Region "Enums"
    ''' <summary>
    ''' Only picks the "type" string sent in the body. The sign of the amount plays no part in the
    ''' direction.
    ''' </summary>
    Public Enum eTransactionType
        eCredit
        eDebit
    End Enum

    ''' <summary>
    ''' Only success is named. Any other code from the service, such as 517 or the -1 for a comms
    ''' failure, is compared as a plain integer.
    ''' </summary>
    Public Enum eErrorCodes
        eNoErrorSuccess = 0
    End Enum
#End Region

#Region "Records"
    ''' <summary>
    ''' Result of a credit, debit or reversal. m_iErrorCode 0 is success; otherwise m_szError
    ''' holds the service's text.
    ''' </summary>
    Public Class cGiftCardCreditDebitResult
        Public m_iErrorCode As Integer
        Public m_szError As String = String.Empty
        Public m_szMessage As String = String.Empty
        Public m_dBalance As Double
        ''' <summary>
        ''' Like every field below the error, it is set only when the call succeeds. On failure it
        ''' keeps its default of 0 or an empty string.
        ''' </summary>
        Public m_dLast_Transaction_Value As Double
        ''' <summary>
        ''' The originator reference the reply gives back. A caller passes it as szTransRef to
        ''' ReverseTransaction to undo this movement.
        ''' </summary>
        Public m_szLastOriginator_txn_ref As String = String.Empty
    End Class

    ''' <summary>
    ''' On failure m_dBalance stays 0, so the balance must be read only after checking m_iErrorCode.
    ''' </summary>
    Public Class cGetGiftCardDetailsResult
        Public m_iErrorCode As Integer
        Public m_szError As String = String.Empty
        Public m_dBalance As Double
    End Class
#End Region

#Region "Member Variables"
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAppPath As String = String.Empty
    Private m_szURL As String = String.Empty
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_szMerchantRef As String = String.Empty
    ''' <summary>
    ''' Seconds, handed to the web request object as TimeOutSeconds.
    ''' </summary>
    Private m_iTimeOut As Integer
    Private m_szLocation As String = String.Empty
    Private m_szCompanyCode As String = String.Empty
    Private m_szUnitID As String = String.Empty
    Private m_szVersionString As String = String.Empty
    ''' <summary>
    ''' Built once by the constructor and used by every call. Dispose sets it to Nothing, so no
    ''' request can be made afterwards.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal szUserName As String,
                   ByVal szPassword As String,
                   ByVal szMerchantRef As String,
                   ByVal iTimeout As Integer,
                   ByVal szLocation As String,
                   ByVal szCompanyCode As String,
                   ByVal szUnitID As String,
                   ByVal szVersionString As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szURL = szURL
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szMerchantRef = szMerchantRef
        m_iTimeOut = iTimeout
        m_szLocation = szLocation
        m_szCompanyCode = szCompanyCode
        m_szUnitID = szUnitID
        m_szVersionString = szVersionString

        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        ' With no terminal record, the Terminal property is left unset.
        If m_objThisEcr IsNot Nothing Then
            m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        End If
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
    End Sub

#Region "Requests"
    ''' <summary>
    ''' Sends one call (JSON, under the user's basic authorisation) to szPath below the service's
    ''' address and reads the reply: error_code (0 is success) and message. A failed call gives
    ''' error -1 with the comms error.
    ''' </summary>
    Private Function CallService(ByVal szMethod As String, ByVal szPath As String, ByVal objBody As Newtonsoft.Json.Linq.JObject, ByRef iErrorCode As Integer, ByRef szError As String) As EposDatabase.cSimpleJSONRead
        ' The authorisation header is rebuilt for each call from the stored user name and
        ' password, as Base64 of "user:password".
        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
        objHeaders.AddHeader("Authorization", "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(m_szUserName & ":" & m_szPassword)))
        ' Trailing slashes are trimmed so the join has exactly one. For example, "api/" and
        ' "cards/12" give "api/cards/12".
        Dim szURL As String = m_szURL.TrimEnd("/"c) & "/" & szPath
        Dim objReply As EposWebComms.cWebRequest.cWebRequestResult
        If szMethod = "GET" Then
            ' A GET sends merchant_ref and unit_id as escaped query values, and objBody is not
            ' used.
            objReply = m_objWebRequests.DoGETRequest(szURL & "?merchant_ref=" & Uri.EscapeDataString(m_szMerchantRef) & "&unit_id=" & Uri.EscapeDataString(m_szUnitID), objHeaders, "application/json", "application/json")
        Else
            ' A POST writes both values into the caller's JObject, replacing any keys of the same
            ' name.
            objBody("merchant_ref") = m_szMerchantRef
            objBody("unit_id") = m_szUnitID
            objReply = m_objWebRequests.DoPostRequest(szURL, objHeaders, objBody.ToString(Newtonsoft.Json.Formatting.None), "application/json", "application/json")
        End If
        ' Logs the reply body, or the comms error when the body is Nothing.
        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.General, "Toggle " & szMethod & " " & szPath & ": " & If(objReply.m_szData, objReply.m_szError))
        ' The reply is parsed even after a failure, so callers always get a reader back.
        Dim objJSON As New EposDatabase.cSimpleJSONRead(objReply.m_szData)
        ' A comms error whose body still carries error_code is treated as a service reply. The
        ' service's own code and message win over the transport error, so such a body with 517
        ' gives 517 rather than -1.
        If objReply.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError AndAlso Not objJSON.HasField("error_code") Then
            iErrorCode = -1
            szError = objReply.m_szError
        Else
            iErrorCode = objJSON.GetInteger("error_code")
            ' On success szError is empty, and the message is kept only as the error text.
            szError = If(iErrorCode = eErrorCodes.eNoErrorSuccess, String.Empty, objJSON.GetString("message"))
        End If
        Return objJSON
    End Function

    Private Function CreditDebitResult(ByVal objJSON As EposDatabase.cSimpleJSONRead, ByVal iErrorCode As Integer, ByVal szError As String) As cGiftCardCreditDebitResult
        ' The error code and text are copied in every case. The reply fields are read only on
        ' success.
        Dim objResult As New cGiftCardCreditDebitResult With {.m_iErrorCode = iErrorCode, .m_szError = szError}
        If iErrorCode = eErrorCodes.eNoErrorSuccess Then
            objResult.m_szMessage = objJSON.GetString("message")
            objResult.m_dBalance = objJSON.GetDouble("balance")
            objResult.m_dLast_Transaction_Value = objJSON.GetDouble("last_transaction_value")
            objResult.m_szLastOriginator_txn_ref = objJSON.GetString("originator_txn_ref")
        End If
        Return objResult
    End Function

    ''' <summary>The card's balance (error 517: no such card).</summary>
    Public Function GetGiftCardDetails(ByVal szCardNo As String) As cGetGiftCardDetailsResult
        Dim objResult As New cGetGiftCardDetailsResult
        ' The result's own fields are passed by reference, so CallService fills the error code and
        ' text straight into the result.
        Dim objJSON As EposDatabase.cSimpleJSONRead = CallService("GET", "cards/" & Uri.EscapeDataString(szCardNo), Nothing, objResult.m_iErrorCode, objResult.m_szError)
        If objResult.m_iErrorCode = eErrorCodes.eNoErrorSuccess Then objResult.m_dBalance = objJSON.GetDouble("balance")
        Return objResult
    End Function

    ''' <summary>
    ''' Moves dValue on the card: eCredit puts it on, eDebit takes it off. Each call carries a new
    ''' originator reference, which the reply gives back for a later reversal.
    ''' </summary>
    Public Function DebitGiftCard(ByVal szCardNo As String, ByVal dValue As Double, ByVal eType As eTransactionType) As cGiftCardCreditDebitResult
        Dim iErrorCode As Integer
        Dim szError As String = String.Empty
        ' Only the magnitude is sent, rounded to two places: -7.126 becomes 7.13. A fresh GUID per
        ' call means a retried debit carries a different reference.
        Dim objBody As New Newtonsoft.Json.Linq.JObject From {{"type", If(eType = eTransactionType.eCredit, "credit", "debit")}, {"amount", Math.Round(Math.Abs(dValue), 2)}, {"originator_txn_ref", Guid.NewGuid.ToString}}
        Dim objJSON As EposDatabase.cSimpleJSONRead = CallService("POST", "cards/" & Uri.EscapeDataString(szCardNo) & "/transactions", objBody, iErrorCode, szError)
        Return CreditDebitResult(objJSON, iErrorCode, szError)
    End Function

    ''' <summary>Reverses the card's transaction szTransRef (its originator reference) of dValue.</summary>
    Public Function ReverseTransaction(ByVal szCardNo As String, ByVal szTransRef As String, ByVal dValue As Double) As cGiftCardCreditDebitResult
        Dim iErrorCode As Integer
        Dim szError As String = String.Empty
        ' Besides the amount, the body gets only merchant_ref and unit_id, which CallService adds.
        ' The transaction to undo is named in the path.
        Dim objBody As New Newtonsoft.Json.Linq.JObject From {{"amount", Math.Round(Math.Abs(dValue), 2)}}
        Dim objJSON As EposDatabase.cSimpleJSONRead = CallService("POST", "cards/" & Uri.EscapeDataString(szCardNo) & "/transactions/" & Uri.EscapeDataString(szTransRef) & "/reverse", objBody, iErrorCode, szError)
        Return CreditDebitResult(objJSON, iErrorCode, szError)
    End Function
#End Region

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    ''' <summary>
    ''' Only the web request reference is dropped, whatever the value of disposing. A second call
    ''' changes nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_bdisposedValue Then
            m_objWebRequests = Nothing
        End If
        m_bdisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
