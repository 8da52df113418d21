' Wraps a REST payment service for the point of sale, turning till transactions into JSON requests
' and JSON replies into typed result objects. The outer class holds connection settings and one
' shared cWebRequest built in the constructor, which every public call then uses. MakeURL and
' AuthString prepare the address and bearer header, and DecodeError turns failure bodies into
' readable text. A payment is a POST that must come back authorized, followed by a PATCH that
' moves it to complete. A refund first reads the stored transaction, then PATCHes it to refunded
' only when the full charged amount matches.
Imports EposDatabase
Imports EposWebComms

Public Class cLokeRequests
    Implements IDisposable
    ''' <summary>
    ''' States a transaction can be moved to by DoTransCommitProc; eUnknown has no matching text
    ''' there, so it sends an empty state.
    ''' </summary>
    Enum eTransState
        eUnknown
        eCanceled
        eComplete
        eRefunded
    End Enum

    ''' <summary>
    ''' Decoded reply for one transaction. Decode fills the data fields, while m_bError and
    ''' m_szError are set afterwards by the calling request method.
    ''' </summary>
    Public Class cTransactionResponse
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_sztransactionId As String
        Public m_szrefId As String
        Public m_szterminalId As String
        Public m_szclientId As String
        Public m_szstate As String
        ''' <summary>
        ''' Created up front so the customer record is never Nothing, even on a response that was
        ''' not decoded.
        ''' </summary>
        Public m_objcustomer As New cLokeRequests.cCustomerRec
        Public m_szmerchantId As String
        Public m_szmerchantName As String
        Public m_dItemTotal As Decimal
        Public m_dItemTax As Decimal
        Public m_dDiscountTotal As Decimal
        Public m_dDiscountTax As Decimal
        Public m_dTotal As Decimal
        Public m_dTax As Decimal
        Public m_dBalance As Decimal
        Public m_dTipAmount As Decimal
        Public m_dModifiedAmount As Decimal
        Public m_dChargeAmount As Decimal
        Public m_dChargedAmount As Decimal
        Public m_dFeeAmount As Decimal
        Public m_szcurrency As String
        Public m_dtcreated As Date
        Public m_dtupdated As Date
        Public m_dtcompleted As Date

        Public m_arrItems() As cLokeRequests.cLokeItem
        Public m_arrDiscounts() As cLokeRequests.cLokeDiscount
        Public m_arrPayments() As cLokeRequests.cLokePayments
        Public m_arrModifiers() As cLokeRequests.cLokeModifiers

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads a single transaction object. Money arrives as integer minor units and is divided
        ''' by 100, so "total": 1234 becomes 12.34. Each list is grown one slot at a time with ReDim
        ''' Preserve. A list that is absent or empty leaves its array as Nothing, so callers must
        ''' check before looping.
        ''' </summary>
        Public Sub Decode(ByVal objReader As cSimpleJSONRead)
            m_sztransactionId = objReader.GetString("transactionId")
            m_szrefId = objReader.GetString("refId")
            m_szterminalId = objReader.GetString("terminalId")
            m_szclientId = objReader.GetString("clientId")
            m_szstate = objReader.GetString("state")
            m_objcustomer = New cLokeRequests.cCustomerRec
            ' The customer is read from the nested "customer." paths of the same reader, not from
            ' a separate JSON object.
            m_objcustomer.Decode(objReader)
            m_szmerchantId = objReader.GetString("merchantId")
            m_szmerchantName = objReader.GetString("merchantName")

            m_dItemTotal = objReader.GetInteger("itemTotal") / 100
            m_dItemTax = objReader.GetInteger("itemTax") / 100
            m_dDiscountTotal = objReader.GetInteger("discountTotal") / 100
            m_dDiscountTax = objReader.GetInteger("discountTax") / 100
            m_dTotal = objReader.GetInteger("total") / 100
            m_dTax = objReader.GetInteger("tax") / 100
            m_dBalance = objReader.GetInteger("balance") / 100
            m_dTipAmount = objReader.GetInteger("tipAmount") / 100
            m_dModifiedAmount = objReader.GetInteger("modifiedAmount") / 100
            m_dChargeAmount = objReader.GetInteger("chargeAmount") / 100
            m_dChargedAmount = objReader.GetInteger("chargedAmount") / 100
            m_dFeeAmount = objReader.GetInteger("FeeAmount") / 100
            m_szcurrency = objReader.GetString("currency")
            m_dtcreated = objReader.GetDate("created")
            m_dtupdated = objReader.GetDate("updated")
            m_dtcompleted = objReader.GetDate("completed")

            Dim objField As cSimpleJSONRead.cFieldRec

            objField = objReader.GetValue("items")
            ' m_iMaxArray is the highest index found, so -1 means no elements and the loop is
            ' skipped.
            If objField.m_iMaxArray > -1 Then
                For iTousandsLoopVar As Integer = 0 To objField.m_iMaxArray
                    Dim objItem As New cLokeRequests.cLokeItem
                    ' DecodeArray builds its own "items[n]." path, so each element is read
                    ' straight from the shared reader by index.
                    objItem.DecodeArray(objReader, iTousandsLoopVar)
                    ReDim Preserve m_arrItems(iTousandsLoopVar)
                    m_arrItems(iTousandsLoopVar) = objItem
                Next
            End If

            objField = objReader.GetValue("discounts")
            If objField.m_iMaxArray > -1 Then
                For iTousandsLoopVar As Integer = 0 To objField.m_iMaxArray
                    Dim objDisc As New cLokeRequests.cLokeDiscount
                    objDisc.DecodeArray(objReader, iTousandsLoopVar)
                    ReDim Preserve m_arrDiscounts(iTousandsLoopVar)
                    m_arrDiscounts(iTousandsLoopVar) = objDisc
                Next
            End If

            objField = objReader.GetValue("payments")
            If objField.m_iMaxArray > -1 Then
                For iTousandsLoopVar As Integer = 0 To objField.m_iMaxArray
                    Dim objPayment As New cLokeRequests.cLokePayments
                    objPayment.DecodeArray(objReader, iTousandsLoopVar)
                    ReDim Preserve m_arrPayments(iTousandsLoopVar)
                    m_arrPayments(iTousandsLoopVar) = objPayment
                Next
            End If

            objField = objReader.GetValue("modifiers")
            If objField.m_iMaxArray > -1 Then
                For iTousandsLoopVar As Integer = 0 To objField.m_iMaxArray
                    Dim objModifier As New cLokeRequests.cLokeModifiers
                    objModifier.DecodeArray(objReader, iTousandsLoopVar)
                    ReDim Preserve m_arrModifiers(iTousandsLoopVar)
                    m_arrModifiers(iTousandsLoopVar) = objModifier
                Next
            End If

        End Sub

        ''' <summary>
        ''' Charged amount less any modified amount. For example, charged 25.00 with modified 5.00
        ''' gives 20.00, and a modified amount of 0 leaves the charged amount unchanged.
        ''' </summary>
        Public ReadOnly Property TotalCharge As Decimal
            Get
                Dim dAns As Decimal
                dAns = m_dChargedAmount
                If m_dModifiedAmount <> 0 Then
                    dAns += -m_dModifiedAmount
                End If
                Return dAns
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Customer details, filled either from a transaction's nested customer object (Decode) or from
    ''' one element of a top-level array (DecodeArray, used by GetCustomers).
    ''' </summary>
    Public Class cCustomerRec

        Public m_szCustomerId As String
        Public m_szfirstName As String
        Public m_szlastName As String
        Public m_dtdob As Date
        Public m_szcheckInId As String
        Public m_szcheckInNumber As String
        Public m_dtcheckInDate As Date
        Public m_arrPhotoBytes As Byte()
        Public m_szPhotoURL As String
        Public m_szuid As String
        Public m_szemail As String
        Public m_szphone As String
        Public m_szmerchantId As String
        Public m_szmerchantName As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Every path is prefixed "customer.", matching how a transaction reply nests the customer.
        ''' Only the photo URL is read here; m_arrPhotoBytes is not set by either decoder.
        ''' </summary>
        Public Sub Decode(ByVal objReader As cSimpleJSONRead)
            m_szCustomerId = objReader.GetString("customer.customerId")
            m_szfirstName = objReader.GetString("customer.firstName")
            m_szlastName = objReader.GetString("customer.lastName")
            m_dtdob = objReader.GetDate("customer.dob")
            m_szcheckInId = objReader.GetString("customer.checkInId")
            m_szcheckInNumber = objReader.GetString("customer.checkInNumber")
            m_dtcheckInDate = objReader.GetDate("customer.checkInDate")
            m_szPhotoURL = objReader.GetString("customer.photo")
            m_szuid = objReader.GetString("customer.uid")
            m_szemail = objReader.GetString("customer.email")
            m_szphone = objReader.GetString("customer.phone")
            m_szmerchantId = objReader.GetString("customer.merchantId")
            m_szmerchantName = objReader.GetString("customer.merchantName")
        End Sub

        ''' <summary>
        ''' Paths start at the array root "[x].", so this expects the whole response body to be a
        ''' JSON array. It reads a smaller set of fields than Decode: uid, email, phone and merchant
        ''' details stay unset.
        ''' </summary>
        Public Sub DecodeArray(ByVal objReader As cSimpleJSONRead, ByVal x As Integer)
            m_szCustomerId = objReader.GetString("[" & x & "].customerId")
            m_szfirstName = objReader.GetString("[" & x & "].firstName")
            m_szlastName = objReader.GetString("[" & x & "].lastName")
            m_dtdob = objReader.GetDate("[" & x & "].dob")
            m_szcheckInId = objReader.GetString("[" & x & "].checkInId")
            m_szcheckInNumber = objReader.GetString("[" & x & "].checkInNumber")
            m_dtcheckInDate = objReader.GetDate("[" & x & "].checkInDate")
            m_szPhotoURL = objReader.GetString("[" & x & "].photo")
        End Sub

        ''' <summary>
        ''' Returns a trimmed first name, or an empty string when the field was never set, so
        ''' FullName can test Length without a null check.
        ''' </summary>
        Public ReadOnly Property FirstName As String
            Get
                Dim szAns As String
                If m_szfirstName Is Nothing Then
                    szAns = String.Empty

                Else
                    szAns = Trim(m_szfirstName)
                End If
                Return szAns
            End Get
        End Property

        ''' <summary>
        ''' Base64 of the photo bytes, or an empty string when there are no bytes or the conversion
        ''' throws.
        ''' </summary>
        Public ReadOnly Property PhotoBase64 As String
            Get
                Dim szAns As String = String.Empty
                If m_arrPhotoBytes IsNot Nothing AndAlso m_arrPhotoBytes.Length > 0 Then
                    Try
                        szAns = Convert.ToBase64String(m_arrPhotoBytes)
                    Catch ex As Exception
                    End Try
                End If
                Return szAns
            End Get
        End Property

        Public ReadOnly Property LastName As String
            Get
                Dim szAns As String
                If m_szlastName Is Nothing Then
                    szAns = String.Empty

                Else
                    szAns = Trim(m_szlastName)
                End If
                Return szAns
            End Get
        End Property

        ''' <summary>
        ''' Joins the trimmed names with a single space, adding the space only when both parts are
        ''' present. " Ann " and "Lee" give "Ann Lee", and a missing first name gives just "Lee".
        ''' </summary>
        Public ReadOnly Property FullName As String
            Get
                Dim szAns As String = String.Empty

                If FirstName.Length > 0 Then
                    If szAns.Length > 0 Then
                        szAns += " "
                    End If
                    szAns += FirstName
                End If


                If LastName.Length > 0 Then
                    If szAns.Length > 0 Then
                        szAns += " "
                    End If
                    szAns += LastName
                End If

                Return szAns
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Result of GetCustomers; m_arrCustomers stays Nothing when the list is empty or the call
    ''' failed.
    ''' </summary>
    Public Class cGetCustomersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrCustomers() As cCustomerRec

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' Result of Ping; m_szError holds either the unexpected body or the decoded error text.
    ''' </summary>
    Public Class cStatusResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' One sale line in minor units (amount and tax are cents, not decimal values), used both when
    ''' sending a payment and when reading a reply.
    ''' </summary>
    Public Class cLokeItem
        Public m_szId As String
        Public m_szName As String
        Public m_iQuantity As Integer
        Public m_iAmount As Integer
        Public m_iTax As Integer

        Public Sub New()
        End Sub

        Public Sub DecodeArray(ByVal objReader As cSimpleJSONRead, ByVal x As Integer)
            m_szId = objReader.GetString("items[" & x & "].id")
            m_szName = objReader.GetString("items[" & x & "].name")
            m_iQuantity = objReader.GetInteger("items[" & x & "].quantity")
            m_iAmount = objReader.GetInteger("items[" & x & "].amount")
            m_iTax = objReader.GetInteger("items[" & x & "].tax")
        End Sub

        ''' <summary>
        ''' Builds the element's JSON object by hand. String fields pass True as the third
        ''' AddJSONField argument and integers pass False. The fourth argument is False only on the
        ''' final field, where no separator follows.
        ''' </summary>
        Public ReadOnly Property JSONString As String
            Get
                Dim szAns As String = String.Empty
                szAns += "{"
                szAns += cUtilities.AddJSONField("id", m_szId, True, True)
                szAns += cUtilities.AddJSONField("name", m_szName, True, True)
                szAns += cUtilities.AddJSONField("quantity", m_iQuantity, True, True)
                szAns += cUtilities.AddJSONField("amount", m_iAmount, False, True)
                szAns += cUtilities.AddJSONField("tax", m_iTax, False, False)
                szAns += "}"
                Return szAns
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One discount line in minor units, built in MakePayment from non-service-charge comment
    ''' lines.
    ''' </summary>
    Public Class cLokeDiscount
        Public m_szId As String
        Public m_szName As String
        Public m_iAmount As Integer
        Public m_iTax As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads element x of the "discounts" array of a transaction reply.
        ''' </summary>
        Public Sub DecodeArray(ByVal objReader As cSimpleJSONRead, ByVal x As Integer)
            m_szId = objReader.GetString("discounts[" & x & "].id")
            m_szName = objReader.GetString("discounts[" & x & "].name")
            m_iAmount = objReader.GetInteger("discounts[" & x & "].amount")
            m_iTax = objReader.GetInteger("discounts[" & x & "].tax")
        End Sub

        ''' <summary>
        ''' Same layout rule as cLokeItem.JSONString, with tax as the last field.
        ''' </summary>
        Public ReadOnly Property JSONString As String
            Get
                Dim szAns As String = String.Empty
                szAns += "{"
                szAns += cUtilities.AddJSONField("id", m_szId, True, True)
                szAns += cUtilities.AddJSONField("name", m_szName, True, True)
                szAns += cUtilities.AddJSONField("amount", m_iAmount, False, True)
                szAns += cUtilities.AddJSONField("tax", m_iTax, False, False)
                szAns += "}"
                Return szAns
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One tender already taken on the till, sent so the service can see what has been paid; amount
    ''' is in minor units.
    ''' </summary>
    Public Class cLokePayments
        Public m_szMethod As String
        Public m_iAmount As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads element x of the "payments" array of a transaction reply.
        ''' </summary>
        Public Sub DecodeArray(ByVal objReader As cSimpleJSONRead, ByVal x As Integer)
            m_szMethod = objReader.GetString("payments[" & x & "].method")
            m_iAmount = objReader.GetInteger("payments[" & x & "].amount")
        End Sub

        Public ReadOnly Property JSONString As String
            Get
                Dim szAns As String = String.Empty
                szAns += "{"
                szAns += cUtilities.AddJSONField("method", m_szMethod, True, True)
                szAns += cUtilities.AddJSONField("amount", m_iAmount, False, False)
                szAns += "}"
                Return szAns
            End Get
        End Property

    End Class

    ''' <summary>
    ''' An amount change reported by the service on a transaction, read from the reply's "modifiers"
    ''' array.
    ''' </summary>
    Public Class cLokeModifiers
        Public m_szName As String
        Public m_iAmount As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads element x of the "modifiers" array of a transaction reply.
        ''' </summary>
        Public Sub DecodeArray(ByVal objReader As cSimpleJSONRead, ByVal x As Integer)
            m_szName = objReader.GetString("modifiers[" & x & "].name")
            m_iAmount = objReader.GetInteger("modifiers[" & x & "].amount")
        End Sub

        Public ReadOnly Property JSONString As String
            Get
                Dim szAns As String = String.Empty
                szAns += "{"
                szAns += cUtilities.AddJSONField("name", m_szName, True, True)
                szAns += cUtilities.AddJSONField("amount", m_iAmount, False, False)
                szAns += "}"
                Return szAns
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Connection settings captured once in the constructor and used by every request.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    Private m_szAPIKey As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szCompanyCode As String
    Private m_bKeepAliveService As Boolean
    Private m_bSendChunked As Boolean
    Private m_szVersionString As String = String.Empty

    ''' <summary>
    ''' The single web client shared by every call on this instance; it is configured only in the
    ''' constructor.
    ''' </summary>
    Private m_objWebRequests As cWebRequest = Nothing

    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal szAPIKey As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersionString As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = szURL
        m_szAPIKey = szAPIKey
        m_iTimeOut = iTimeout
        m_szLocation = szLocation
        m_szCompanyCode = szCompanyCode

        ' The option is a disable flag, so it is inverted to get keep-alive on by default.
        m_bKeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDisableHttpClientKeepAlive)
        m_bSendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLokeSendChunked)

        m_szVersionString = szVersionString

        ' The web client is given the location, terminal number, company code and timeout before
        ' any request is made, so these values are fixed for the life of this object.
        m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.MinTimeout = 30    ' Required For Loke Responses

    End Sub

    ''' <summary>
    ''' Extracts a readable message from an error body. It tries a top-level "message" first, then a
    ''' nested "error.message", and otherwise returns the raw text unchanged. For the sample body
    ''' shown, it returns "Unauthorized".
    ''' </summary>
    Private Function DecodeError(ByRef szErr As String) As String
        Dim szAns As String = szErr
        Dim objJsonErr As New cSimpleJSONRead(szErr)                ' {"error":{"message":"Unauthorized","status":401,"errorType":"authorization"}}
        If objJsonErr.GetString("message").Length > 0 Then
            szAns = objJsonErr.GetString("message")
        ElseIf objJsonErr.GetString("error.message").Length > 0 Then
            szAns = objJsonErr.GetString("error.message")
        End If
        Return szAns
    End Function


    ''' <summary>
    ''' Health check. It succeeds only when the request itself succeeds and the body contains "pong"
    ''' in any letter case. Any other body is returned as the error text.
    ''' </summary>
    Public Function Ping() As cLokeRequests.cStatusResult
        Dim szURL As String = MakeURL("ping")
        Dim objHeader As New cWebRequest.cHeaderInfo
        Dim objResult As cWebRequest.cWebRequestResult

        Dim objStatus As New cLokeRequests.cStatusResult

        If AuthString.Length > 0 Then
            objHeader.AddHeader("Authorization", AuthString)
        End If

        cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "GET Call: " & szURL)

        objResult = m_objWebRequests.DoGETRequest(szURL, objHeader, "application/json", "application/json")
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response OK: " & objResult.m_szData & " Time: " & objResult.m_dSeconds)
            If Not objResult.m_szData.ToLower.Contains("pong") Then
                objStatus.m_bError = True
                objStatus.m_szError = objResult.m_szData

            End If

        Else
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response Error: " & objResult.m_szError)
            objStatus.m_bError = True
            objStatus.m_szError = DecodeError(objResult.m_szError)
        End If


        Return objStatus
    End Function

    ''' <summary>
    ''' Moves an existing transaction to the given state with a PATCH whose body is {"state":"..."}.
    ''' The call counts as a success only when the returned state equals the requested text,
    ''' compared without regard to case.
    ''' </summary>
    Private Function DoTransCommitProc(ByVal szTransID As String, ByVal eState As eTransState) As cLokeRequests.cTransactionResponse
        Dim szURL As String = MakeURL("transactions/" & szTransID)
        Dim objHeader As New cWebRequest.cHeaderInfo
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objTrans As New cLokeRequests.cTransactionResponse
        Dim szJSON As String = String.Empty

        Dim szStringState As String = ""

        Select Case eState
            Case eTransState.eCanceled
                szStringState = "canceled"
            Case eTransState.eComplete
                szStringState = "complete"
            Case eTransState.eRefunded
                szStringState = "refunded"
        End Select

        szJSON += "{"
        szJSON += cUtilities.AddJSONField("state", szStringState, True, False)
        szJSON += "}"

        If AuthString.Length > 0 Then
            objHeader.AddHeader("Authorization", AuthString)
        End If

        cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "PATCH Call: " & szURL)

        objResult = m_objWebRequests.DoPATCHRequest(szURL, objHeader, szJSON, "application/json", "application/json")
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response OK: " & objResult.m_szData & " Time: " & objResult.m_dSeconds)
            Dim objJson As New cSimpleJSONRead(objResult.m_szData)
            objTrans.Decode(objJson)
            ' A 200 reply is not enough: the service may answer with a different state, and that
            ' is reported as a failure that names the state returned.
            If objTrans.m_szstate.ToLower = szStringState.ToLower Then
                objTrans.m_bError = False
                objTrans.m_szError = String.Empty
            Else
                objTrans.m_bError = True
                objTrans.m_szError = "Transaction Failed State: " & objTrans.m_szstate
            End If

        Else
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response Error: " & objResult.m_szError)
            ' After a timeout the PATCH may still have been applied. The transaction is read back,
            ' and its current state decides success, so a late but successful commit is not
            ' reported as a failure.
            If objResult.m_bTimeOut Then
                ' The read-back result replaces objTrans entirely, including any error from that
                ' GET.
                objTrans = Me.GetTransaction(szTransID)

                If objTrans.m_szstate.ToLower = szStringState.ToLower Then
                    objTrans.m_bError = False
                    objTrans.m_szError = String.Empty
                Else
                    objTrans.m_bError = True
                    objTrans.m_szError = "Transaction Failed State: " & objTrans.m_szstate
                End If

            Else
                objTrans.m_bError = True
                objTrans.m_szError = DecodeError(objResult.m_szError)
            End If

        End If

        Return objTrans
    End Function

    ''' <summary>
    ''' Refund values arrive negative and are flipped. For example, dValue -25.00 gives 25.00, which
    ''' is compared with the stored charged amount. Only an exact match is refunded, through a PATCH
    ''' to "refunded". Any other amount is rejected, and a failed lookup passes its error straight
    ''' back.
    ''' </summary>
    Public Function MakeRefund(ByVal dValue As Decimal, ByVal objTrans As cTransaction, ByVal szRef As String) As cLokeRequests.cTransactionResponse
        Dim objAns As cLokeRequests.cTransactionResponse
        Dim dRefund As Decimal = dValue * -1
        Dim objTransSearch As cLokeRequests.cTransactionResponse
        objTransSearch = Me.GetTransaction(szRef)
        If Not objTransSearch.m_bError Then
            ' A whole-transaction refund needs no line detail, which is why an exact match with
            ' the charged amount is the only accepted case.
            If objTransSearch.m_dChargedAmount = dRefund Then
                objAns = DoTransCommitProc(szRef, eTransState.eRefunded)
            Else
                ' Partial Refunds Require The Original Items, and we know nothing about the refund at this point, so - REJECT!
                objAns = New cTransactionResponse
                objAns.m_bError = True
                objAns.m_szError = "Partial Refunds Not Allowed With Loke Integration"

            End If

        Else
            objAns = New cTransactionResponse
            objAns.m_bError = objTransSearch.m_bError
            objAns.m_szError = objTransSearch.m_szError
        End If
        Return objAns
    End Function

    ''' <summary>
    ''' Reads one transaction by reference. On success only Decode runs, so m_bError stays False and
    ''' the caller inspects m_szstate. On failure the decoded error text is set.
    ''' </summary>
    Public Function GetTransaction(ByVal szRef As String) As cLokeRequests.cTransactionResponse
        Dim szURL As String = MakeURL("transactions\" & szRef)
        Dim objHeader As New cWebRequest.cHeaderInfo
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objTrans As New cLokeRequests.cTransactionResponse

        If AuthString.Length > 0 Then
            objHeader.AddHeader("Authorization", AuthString)
        End If

        cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "GET Call: " & szURL)

        objResult = m_objWebRequests.DoGETRequest(szURL, objHeader, "application/json", "application/json")
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response OK: " & objResult.m_szData & " Time: " & objResult.m_dSeconds)
            Dim objJson As New cSimpleJSONRead(objResult.m_szData)
            objTrans.Decode(objJson)

        Else
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response Error: " & objResult.m_szError)
            objTrans.m_bError = True
            objTrans.m_szError = DecodeError(objResult.m_szError)
        End If


        Return objTrans
    End Function

    ''' <summary>
    ''' Builds a new transaction from the till's uncorrected lines, POSTs it, and commits it to
    ''' complete if the service answers authorized. All amounts are converted to integer minor
    ''' units. Lines counted in the subtotal become items or discounts, and the others contribute
    ''' tenders. The returned object is the commit result when commit runs, otherwise the POST
    ''' result marked as failed.
    ''' </summary>
    Public Function MakePayment(ByVal dValue As Decimal, ByVal objTrans As cTransaction, ByVal szRef As String, ByVal szUserID As String, ByVal szTabID As String) As cLokeRequests.cTransactionResponse
        Dim szURL As String = MakeURL("transactions")
        Dim objHeader As New cWebRequest.cHeaderInfo
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objTransResult As New cLokeRequests.cTransactionResponse

        If AuthString.Length > 0 Then
            objHeader.AddHeader("Authorization", AuthString)
        End If

        Dim szJSON As String = String.Empty
        ' Line feeds between fields only make the logged or sent body readable; JSON parsing does
        ' not depend on them.
        Dim szCrLf As String = vbLf

        ' Decimal to Integer conversion rounds rather than truncates, so 12.34 becomes 1234.
        Dim iDue As Integer = dValue * 100
        ' itemTax, discountTax and tax are sent from these counters, which this method leaves at
        ' their initial zero.
        Dim iItemTotal As Integer
        Dim iItemTax As Integer
        Dim iDiscountTotal As Integer
        Dim iDiscountTax As Integer
        Dim iTotal As Integer
        Dim iTotalPayments As Integer
        Dim iTotalTax As Integer
        Dim iOutstanding As Integer

        Dim arrDiscounts As New ArrayList
        Dim arrItems As New ArrayList
        Dim arrPay As New ArrayList


        ' Corrected lines are already excluded here, so the loop sees only lines still standing on
        ' the transaction.
        Dim arrLines As ArrayList = objTrans.GetLineItemsNotCorrected

        For Each objLine As cTransItem In arrLines
            If objLine.AddToSubTotal Then
                Select Case objLine.LineType
                    Case cTransItem.eLineTypes.ePLU
                        Dim objItem As New cLokeRequests.cLokeItem
                        objItem.m_iAmount = objLine.TotalValue * 100
                        objItem.m_iQuantity = objLine.Quantity
                        objItem.m_szId = "PLU_" & objTrans.Offset
                        objItem.m_szName = objLine.Description
                        arrItems.Add(objItem)
                        iItemTotal += objItem.m_iAmount
                    Case cTransItem.eLineTypes.eComment
                        ' A service charge is sent as an item, so it adds to itemTotal rather than
                        ' discountTotal.
                        If objLine.IsServiceCharge Then
                            Dim objItem As New cLokeRequests.cLokeItem
                            objItem.m_iAmount = objLine.TotalValue * 100
                            objItem.m_iQuantity = objLine.Quantity
                            objItem.m_szId = "SERV_" & objTrans.Offset
                            objItem.m_szName = objLine.Description
                            arrItems.Add(objItem)
                            iItemTotal += objItem.m_iAmount
                        Else
                            ' Must Be A Discount
                            Dim objDisc As New cLokeRequests.cLokeDiscount
                            objDisc.m_iAmount = objLine.TotalValue * 100
                            objDisc.m_szId = "DISC_" & objTrans.Offset
                            objDisc.m_szName = objLine.Description
                            arrDiscounts.Add(objDisc)
                            iDiscountTotal += objDisc.m_iAmount

                        End If
                    Case Else
                        Dim objItem As New cLokeRequests.cLokeItem
                        objItem.m_iAmount = objLine.TotalValue * 100
                        objItem.m_iQuantity = objLine.Quantity
                        objItem.m_szId = "OTHER_" & objTrans.Offset
                        objItem.m_szName = objLine.Description
                        arrItems.Add(objItem)
                        iItemTotal += objItem.m_iAmount

                End Select
            Else
                ' Lines not in the subtotal contribute only when they are tenders or corrections;
                ' other line types are ignored.
                If objLine.LineType = cTransItem.eLineTypes.eTender Then
                    Dim objPay As New cLokeRequests.cLokePayments
                    objPay.m_iAmount = objLine.TotalValue * 100
                    objPay.m_szMethod = objLine.Description
                    arrPay.Add(objPay)
                    iTotalPayments += objPay.m_iAmount
                End If
                If objLine.LineType = cTransItem.eLineTypes.eCorrection Then
                    ' A correction reduces only the first tender already collected (Exit For stops
                    ' after one), and it also lowers the running payment total. A correction that
                    ' comes before any tender changes nothing.
                    For Each objPay As cLokeRequests.cLokePayments In arrPay
                        Dim iCorr As Integer = objLine.TotalValue * 100
                        objPay.m_iAmount -= iCorr
                        iTotalPayments -= iCorr
                        Exit For
                    Next
                End If

            End If
        Next

        ' Discount amounts are added, so a discount line carrying a negative value lowers the
        ' total. Items 1000 and discount -200 give total 800, and with payments 300 the balance
        ' sent is 500.
        iTotal = iItemTotal + iDiscountTotal
        iOutstanding = iTotal - iTotalPayments


        szJSON += "{" & szCrLf
        ' refId is left out entirely when no reference is supplied, rather than sent as an empty
        ' string.
        If szRef.Length > 0 Then
            szJSON += cUtilities.AddJSONField("refId", szRef, True, True) & szCrLf
        End If

        szJSON += cUtilities.AddJSONField("terminalId", m_objThisEcr.EcrNo, True, True) & szCrLf
        szJSON += cUtilities.AddJSONField("chargeAmount", iDue, False, True) & szCrLf
        szJSON += cUtilities.AddJSONField("itemTotal", iItemTotal, False, True) & szCrLf
        szJSON += cUtilities.AddJSONField("itemTax", iItemTax, False, True) & szCrLf
        szJSON += cUtilities.AddJSONField("discountTotal", iDiscountTotal, False, True) & szCrLf
        szJSON += cUtilities.AddJSONField("discountTax", iDiscountTax, False, True) & szCrLf
        szJSON += cUtilities.AddJSONField("total", iTotal, False, True) & szCrLf
        szJSON += cUtilities.AddJSONField("tax", iTotalTax, False, True) & szCrLf
        szJSON += cUtilities.AddJSONField("balance", iOutstanding, False, True) & szCrLf
        ' Opens the nested customer object with no trailing separator. The "}," written after
        ' checkInId closes it and separates it from "items".
        szJSON += cUtilities.AddJSONField("customer", "{", False, False) & szCrLf
        szJSON += cUtilities.AddJSONField("customerId", szUserID, True, True) & szCrLf
        szJSON += cUtilities.AddJSONField("checkInId", szTabID, True, False) & szCrLf
        szJSON += "}," & szCrLf

        ' Each array is written with commas between elements only, so an empty list is sent as [].
        szJSON += cUtilities.AddJSONField("items", "[", False, False)
        For iLoop As Integer = 0 To arrItems.Count - 1
            Dim objItem As cLokeRequests.cLokeItem = arrItems.Item(iLoop)
            szJSON += objItem.JSONString & szCrLf
            If iLoop <> arrItems.Count - 1 Then
                szJSON += "," & szCrLf
            End If
        Next
        szJSON += "]," & szCrLf

        szJSON += cUtilities.AddJSONField("discounts", "[", False, False)
        For iLoop As Integer = 0 To arrDiscounts.Count - 1
            Dim objItem As cLokeRequests.cLokeDiscount = arrDiscounts.Item(iLoop)
            szJSON += objItem.JSONString & szCrLf
            If iLoop <> arrDiscounts.Count - 1 Then
                szJSON += "," & szCrLf
            End If
        Next
        szJSON += "]," & szCrLf

        szJSON += cUtilities.AddJSONField("payments", "[", False, False)
        For iLoop As Integer = 0 To arrPay.Count - 1
            Dim objItem As cLokeRequests.cLokePayments = arrPay.Item(iLoop)
            szJSON += objItem.JSONString & szCrLf
            If iLoop <> arrPay.Count - 1 Then
                szJSON += "," & szCrLf
            End If
        Next
        ' payments is the last member, so its closing bracket has no comma before the outer brace.
        szJSON += "]" & szCrLf

        szJSON += "}" & szCrLf

        cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "POST Call: " & szURL)

        objResult = m_objWebRequests.DoPostRequest(szURL, objHeader, szJSON, "application/json", "application/json")
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response OK: " & objResult.m_szData & " Time: " & objResult.m_dSeconds)
            Dim objJson As New cSimpleJSONRead(objResult.m_szData)
            objTransResult.Decode(objJson)

            ' Only "authorized" continues to commit. Any other state is returned as a failure, and
            ' the transaction is left uncommitted on the service.
            If objTransResult.m_szstate.ToLower = "authorized" Then
                ' The commit reply replaces the POST reply, so the caller sees the final completed
                ' state or the commit error.
                objTransResult = DoTransCommitProc(objTransResult.m_sztransactionId, eTransState.eComplete)

            Else
                objTransResult.m_bError = True
                objTransResult.m_szError = "Transaction Failed State: " & objTransResult.m_szstate
            End If

        Else
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response Error: " & objResult.m_szError)
            objTransResult.m_bError = True
            objTransResult.m_szError = DecodeError(objResult.m_szError)
        End If


        Return objTransResult

    End Function

    ''' <summary>
    ''' Lists customers from a response whose body is a top-level JSON array. Elements are read by
    ''' index until one has an empty customerId, so reading stops at the first such entry.
    ''' </summary>
    Public Function GetCustomers() As cLokeRequests.cGetCustomersResult
        Dim szURL As String = MakeURL("Customers")
        Dim objHeader As New cWebRequest.cHeaderInfo
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objCustomers As New cLokeRequests.cGetCustomersResult

        If AuthString.Length > 0 Then
            objHeader.AddHeader("Authorization", AuthString)
        End If

        cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "GET Call: " & szURL)

        objResult = m_objWebRequests.DoGETRequest(szURL, objHeader, "application/json", "application/json")
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response OK: " & objResult.m_szData & " Time: " & objResult.m_dSeconds)

            Dim objJson As New cSimpleJSONRead(objResult.m_szData)

            Dim x As Integer = 0
            Do
                Dim objCust As New cCustomerRec
                objCust.DecodeArray(objJson, x)
                ' An empty id marks the end of the array. With no entries, the loop exits at x = 0
                ' and m_arrCustomers stays Nothing.
                If objCust.m_szCustomerId.Length = 0 Then
                    Exit Do
                Else
                    ReDim Preserve objCustomers.m_arrCustomers(x)
                    objCustomers.m_arrCustomers(x) = objCust
                End If
                x += 1
            Loop

        Else
            cLog.Log(m_szAppPath, cLog.eLogType.eLokeDebug, "Response Error: " & objResult.m_szError)
            objCustomers.m_bError = True
            objCustomers.m_szError = DecodeError(objResult.m_szError)
        End If


        Return objCustomers
    End Function

    ''' <summary>
    ''' The API key is sent as a bearer token. With an empty key, every request method skips the
    ''' Authorization header entirely.
    ''' </summary>
    Private ReadOnly Property AuthString As String
        Get
            Dim szAns As String
            If m_szAPIKey.Length > 0 Then
                szAns = "Bearer " & m_szAPIKey
            Else
                szAns = String.Empty
            End If
            Return szAns
        End Get
    End Property

    ''' <summary>
    ''' Joins the base URL and a path with exactly one slash, so "base" or "base/" plus "ping" both
    ''' give "base/ping". An empty base URL returns an empty string whatever the path.
    ''' </summary>
    Private Function MakeURL(ByVal szPart As String) As String
        Dim szAns As String = m_szBaseURL
        If szAns.Length > 0 Then
            If Not szAns.EndsWith("/") Then
                szAns += "/"
            End If
            szAns += szPart
        End If

        Return szAns
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is released here; the flag only records that Dispose has run.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Stops the finalizer from running after an explicit Dispose.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
