' Talks to a loyalty web service over JSON for a point-of-sale terminal. It looks up a customer
' profile from a scanned QR code, redeems or refunds points, charges or refunds a payment, uses
' vouchers, updates orders and verification status, and posts finished transactions. The
' constructor stores the service settings and configures one shared cWebRequest. Each request
' method builds its JSON body by string concatenation, takes Basic authorization headers from
' MakeRequestHeaders and an address from MakeURL, logs the body, sends it, and turns the reply
' into one of the nested result classes. Transport failures are reduced to a message by
' FormatError, while replies that arrive are judged by each result class's Decode or by the
' calling method. A transaction post that fails is written to a .sub file under the application
' path.
Imports EposDatabase
Imports EposWebComms

''' <summary>
''' Settings are set only in the constructor and never changed afterward, so every call on one
''' instance goes to the same base URL with the same credentials.
''' </summary>
Public Class c5LoyaltyRequests
    Implements IDisposable

    ''' <summary>
    ''' Application folder, used as the log location passed to cLog.Log and as the root for
    ''' failed-transaction files. PostTransaction appends a relative folder directly onto it, so it
    ''' needs to end with a path separator.
    ''' </summary>
    Dim m_szAppPath As String
    ''' <summary>
    ''' Service root, trimmed in the constructor. MakeURL appends endpoint names to it, and
    ''' PostTransaction refuses to run when it is empty.
    ''' </summary>
    Dim m_szBaseURL As String
    ''' <summary>
    ''' Handed to the shared web client as TimeOutSeconds.
    ''' </summary>
    Dim m_iTimeout As Integer
    ''' <summary>
    ''' Password for Basic authorization. PostTransaction requires it, while the other calls check
    ''' only the user name.
    ''' </summary>
    Dim m_szPassword As String
    ''' <summary>
    ''' When this is Nothing or empty, UseVoucher, RedeemPoints, MakePayment, UserProfile and
    ''' PostTransaction return a No UserName error without sending anything. UpdateVerifyResult,
    ''' UpdateOrder and PostTransactionJSON do not check it.
    ''' </summary>
    Dim m_szUserName As String
    ''' <summary>
    ''' Single web client, created in the constructor and reused by every request; it carries
    ''' location, terminal, company code and timeout.
    ''' </summary>
    Dim m_objWebRequests As cWebRequest = Nothing
    ''' <summary>
    ''' Store location, trimmed. It is sent as the location field of posted transactions and is also
    ''' set on the web client.
    ''' </summary>
    Dim m_szLocation As String
    ''' <summary>
    ''' Company code, stored untrimmed. It is sent with posted transactions and is also set on the
    ''' web client.
    ''' </summary>
    Dim m_szCompanyCode As String

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Nothing is released here; the method only records that disposal ran, and
        ' m_objWebRequests is not disposed.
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
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Outcome of UseVoucher. m_bError is set only on failure, with m_szError holding the reason; a
    ''' success leaves both at their defaults.
    ''' </summary>
    Public Class cUseVoucherResult
        Public m_bError As Boolean
        Public m_szError As String
    End Class
    ''' <summary>
    ''' Sends a voucher QR code, and optionally the basket, with a PUT to user_vouchers. The body
    ''' holds qr_code, then, only when items exist, a basket object with the product array and a
    ''' total. For items priced 1.50 and 2.25 the total field is 3.75. A successful reply is logged
    ''' but not copied into the result, so success shows only as m_bError staying False.
    ''' </summary>
    Public Function UseVoucher(ByVal szVoucherCode As String, ByVal arrBasketItems() As cBasketItem) As cUseVoucherResult

        Dim objRet As New cUseVoucherResult

        ' The password is not checked here; with no password, MakeRequestHeaders returns Nothing
        ' and Nothing is passed as the headers.
        If m_szUserName IsNot Nothing Then
            If m_szUserName.Length > 0 Then
                ' Line feeds only make the logged body easier to read; JSON ignores them between
                ' tokens.
                Dim NEWLINE As String = vbLf
                Dim szPostData As String = String.Empty
                szPostData &= "{" & NEWLINE
                ' Summed from m_dPrice in the same loop that writes each item, so the total always
                ' matches the listed prices.
                Dim dTotal As Decimal = 0
                szPostData &= cUtilities.OutPutJsonLine("qr_code", szVoucherCode, True) & NEWLINE
                If arrBasketItems IsNot Nothing Then
                    If arrBasketItems.Length > 0 Then

                        ' The comma after qr_code is written only here, so a request without items
                        ' stays valid JSON with qr_code as its only field.
                        szPostData &= ", " & NEWLINE
                        szPostData &= """basket"" : {"
                        szPostData &= """products"" : ["

                        ' A comma follows every item except the last, which keeps the array valid.
                        For i As Integer = 0 To arrBasketItems.Length - 1
                            Dim objItem As cBasketItem = arrBasketItems(i)
                            szPostData &= objItem.JsonLine
                            If i <> arrBasketItems.Length - 1 Then
                                szPostData &= ","
                            End If
                            dTotal += objItem.m_dPrice
                        Next
                        szPostData &= "], "
                        ' The False argument is the one this class passes for numeric values;
                        ' string values are passed with True.
                        szPostData &= cUtilities.OutPutJsonLine("total", dTotal, False) & NEWLINE
                        szPostData &= "}"
                    End If
                End If

                ' Closes the outer object whether or not a basket was added.
                szPostData &= "}"

                '------------------------------------------------------------------------
                cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "Use Voucher POST: " & szPostData)
                Dim objHeadersToSend As cWebRequest.cHeaderInfo = MakeRequestHeaders()
                ' Sent as a PUT; UserProfile is the only other call in the class that uses PUT
                ' rather than POST.
                Dim objWebRet As cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoPUTRequest(MakeURL("user_vouchers"), objHeadersToSend, szPostData, "application/json", "application/json")

                ' Only the transport-level error code decides failure here; the reply body is not
                ' checked for a status.
                If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objRet.m_bError = True
                    ' FormatError fills m_szError through its ByRef parameter, preferring a
                    ' message found inside the error body over the raw text.
                    FormatError(objRet.m_szError, objWebRet)
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "Use Voucher Error: " & objWebRet.m_szError)
                Else
                    Dim objSj As New cSimpleJSONRead(objWebRet.m_szData)
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "Use Voucher: " & objWebRet.m_szData)
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No UserName"
            End If
        Else

            objRet.m_bError = True
            objRet.m_szError = "No UserName"
        End If


        Return objRet
    End Function
    ''' <summary>
    ''' One basket line for UseVoucher. Its price is added into the basket total as well as written
    ''' into the item's JSON.
    ''' </summary>
    Public Class cBasketItem
        Public m_szName As String
        Public m_dPrice As Decimal

        ''' <summary>
        ''' Builds one JSON object for the products array. The fourth AddJSONField argument is True
        ''' on every field except the last, the same pattern used throughout the class.
        ''' </summary>
        Public ReadOnly Property JsonLine As String
            Get
                Dim szRet As String = String.Empty
                szRet &= "{"
                szRet &= cUtilities.AddJSONField("name", Me.m_szName, True, True)
                szRet &= cUtilities.AddJSONField("price", Me.m_dPrice, False, False)
                szRet &= "}"
                Return szRet
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One voucher from a profile reply. m_lAdjustmentNo comes from reward.discount_id, and
    ''' m_bAutoApply from reward.auto_apply, which HasAutoTriggerAdjustment checks.
    ''' </summary>
    Public Class cVouchers
        Public m_lID As Long
        Public m_bRedeemed As Boolean
        Public m_szUser As String
        Public m_szName As String
        Public m_lAdjustmentNo As Long
        Public m_szDescription As String
        Public m_bAutoApply As Boolean
    End Class

    ''' <summary>
    ''' Parsed reply of UserProfile. m_szJSON keeps the raw reply text, and the name fields are
    ''' private and reached only through DisplayName.
    ''' </summary>
    Public Class cUserProfileResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szJSON As String
        Public m_lID As Long
        Public m_szUserToken As String
        Public m_szEmail As String
        Dim m_szFirstName As String
        Dim m_szLastName As String
        Public m_iAvailableBalance As Integer
        Public m_dMinRedemption As Double
        Public m_dPointValue As Double
        Public m_szCardLastFour As String
        Public m_szCardExpiry As String
        Public m_szCardType As String
        Public m_szMobile As String
        ''' <summary>
        ''' Filled by converting the integer profile.is_student directly to the enum, so the number
        ''' must match an eVerifyResult member to be meaningful.
        ''' </summary>
        Public m_eStudentVerified As cTransItem.eVerifyResult
        ''' <summary>
        ''' Stays Nothing until Decode finds at least one voucher with an id, so readers must handle
        ''' Nothing as well as an array.
        ''' </summary>
        Public m_arrVouchers() As cVouchers
        ''' <summary>
        ''' Initialized empty so it is not Nothing when Decode stops early on an error reply.
        ''' </summary>
        Public m_szCardHash As String = String.Empty

        ''' <summary>
        ''' True if any decoded voucher has auto_apply set. False when the list is Nothing or when
        ''' no voucher is flagged.
        ''' </summary>
        Public ReadOnly Property HasAutoTriggerAdjustment As Boolean
            Get
                If Me.m_arrVouchers IsNot Nothing Then
                    For Each objV As cVouchers In Me.m_arrVouchers
                        If objV.m_bAutoApply Then
                            Return True
                        End If
                    Next
                End If
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Falls back in order: first the name built from the first and last names, then the email,
        ''' then the literal Customer. A profile with no names but an email shows the email.
        ''' </summary>
        Public ReadOnly Property DisplayName As String
            Get
                Dim szRet As String = cUtilities.MakeName(0, "", Me.m_szFirstName, Me.m_szLastName)
                If szRet.Length = 0 Then
                    szRet = cUtilities.StringtoString(m_szEmail)
                End If
                If szRet.Length = 0 Then
                    szRet = "Customer"
                End If
                Return szRet
            End Get
        End Property


        ''' <summary>
        ''' Parses a profile reply. An error key stops parsing at once, so on error only m_bError
        ''' and m_szError are set and every other field keeps its default.
        ''' </summary>
        Public Sub Decode(ByVal szJSON As String)

            Dim objJl As New cSimpleJSONRead(szJSON)
            Me.m_szError = objJl.GetString("error")

            ' Relies on GetString returning a non-Nothing string for a missing key; every Decode
            ' in the class reads Length or ToLower on its results the same way.
            If m_szError.Length > 0 Then
                Me.m_bError = True
                Exit Sub
            End If
            Me.m_lID = objJl.GetLong("id")
            Me.m_szUserToken = objJl.GetString("profile.user_token")
            Me.m_szEmail = objJl.GetString("profile.email")
            Me.m_szFirstName = objJl.GetString("profile.first_name")
            Me.m_szLastName = objJl.GetString("profile.last_name")
            Me.m_iAvailableBalance = objJl.GetInteger("profile.available_balance")
            Me.m_dMinRedemption = objJl.GetDouble("profile.min_redemption")
            Me.m_dPointValue = objJl.GetDouble("profile.point_value")
            Me.m_szCardLastFour = objJl.GetString("profile.card_last_four")
            Me.m_szCardExpiry = objJl.GetString("profile.card_expiry")
            Me.m_szCardType = objJl.GetString("profile.card_type")
            Me.m_szMobile = objJl.GetString("profile.mobile")
            Me.m_eStudentVerified = objJl.GetInteger("profile.is_student")
            Me.m_szCardHash = objJl.GetString("profile.ctcid")

            ' The vouchers entry is fetched once to learn its highest array index; an m_iMaxArray
            ' of -1 means there are no elements.
            Dim objFr As cSimpleJSONRead.cFieldRec = objJl.GetValue("profile.vouchers")
            If objFr IsNot Nothing Then
                If objFr.m_iMaxArray > -1 Then
                    Dim objRec As cSimpleJSONRead.cFieldRec
                    ' Runs from 0 to m_iMaxArray inclusive, so a highest index of 2 visits three
                    ' entries.
                    For p As Integer = 0 To objFr.m_iMaxArray
                        objRec = objJl.GetValue("profile.vouchers", p, "id")
                        ' Entries without an id are skipped, so positions in m_arrVouchers can
                        ' differ from p. With three entries and the middle one lacking an id, the
                        ' second stored voucher comes from p = 2.
                        If objRec IsNot Nothing Then
                            Dim iInd As Integer
                            ' The array grows by one per voucher with ReDim Preserve, appending
                            ' after whatever it already holds, so calling Decode twice on the same
                            ' object accumulates vouchers.
                            If Me.m_arrVouchers Is Nothing Then
                                iInd = 0
                            Else
                                iInd = Me.m_arrVouchers.Length
                            End If
                            ReDim Preserve Me.m_arrVouchers(iInd)
                            Me.m_arrVouchers(iInd) = New cVouchers
                            Me.m_arrVouchers(iInd).m_lID = objRec.LongValue
                            Me.m_arrVouchers(iInd).m_bRedeemed = objJl.GetBool("profile.vouchers", p, "redeemed")
                            Me.m_arrVouchers(iInd).m_szUser = objJl.GetString("profile.vouchers", p, "user")
                            Me.m_arrVouchers(iInd).m_lAdjustmentNo = objJl.GetLong("profile.vouchers", p, "reward.discount_id")
                            Me.m_arrVouchers(iInd).m_szName = objJl.GetString("profile.vouchers", p, "reward.name")
                            Me.m_arrVouchers(iInd).m_szDescription = objJl.GetString("profile.vouchers", p, "reward.description")
                            Me.m_arrVouchers(iInd).m_bAutoApply = objJl.GetBool("profile.vouchers", p, "reward.auto_apply")
                        End If
                    Next

                End If
            End If

        End Sub
    End Class
    ''' <summary>
    ''' Reply of the redeem and refund point calls. m_dRedeemValue, m_szTransID and m_szUserToken
    ''' are filled by RedeemPoints, not by Decode.
    ''' </summary>
    Public Class cRedeemPointsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_iPointRedeemed As Integer
        Public m_iPointRefunded As Integer
        Public m_dRedeemValue As Double
        Public m_szTransID As String
        Public m_szUserToken As String
        ''' <summary>
        ''' Point counts are read first, then the status field decides the outcome. Only ok, in any
        ''' case, counts as success; any other value, including a missing status, becomes the error
        ''' text, so an empty status gives m_bError True with an empty message.
        ''' </summary>
        Public Sub Decode(ByVal szJSON As String)
            Dim szError As String = String.Empty
            Dim objJl As New cSimpleJSONRead(szJSON)
            Me.m_iPointRedeemed = objJl.GetInteger("points_redeemed")
            Me.m_iPointRefunded = objJl.GetInteger("points_refunded")

            szError = objJl.GetString("status")
            If szError.ToLower = "ok" Then
                Me.m_bError = False
                Me.m_szError = String.Empty
            Else
                Me.m_bError = True
                Me.m_szError = szError
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Converts a money amount into whole points and posts them to redeem_points or refund_points,
    ''' with a fresh GUID as trans_id kept in the result. The point count is the amount divided by
    ''' the point value, rounded with RoundUp to zero decimals: 5.00 at 0.25 per point gives 20
    ''' points.
    ''' </summary>
    Public Function RedeemPoints(ByVal szUserToken As String, ByVal dValueToRedeem As Double, ByVal bRefund As Boolean, ByVal dPointValue As Double, ByVal iMinRedemption As Integer) As cRedeemPointsResult

        Dim objRet As New cRedeemPointsResult
        objRet.m_szUserToken = szUserToken
        If m_szUserName IsNot Nothing Then
            If m_szUserName.Length > 0 Then
                Dim NEWLINE As String = ""     'vbcrlf or vbLf for debug
                Dim szPostData As String = String.Empty


                Dim objHeadersToSend As cWebRequest.cHeaderInfo = MakeRequestHeaders()

                ' A new GUID is made on every call, so a retried redemption is sent with a
                ' different trans_id.
                objRet.m_szTransID = Guid.NewGuid.ToString
                Dim objWebRet As cWebRequest.cWebRequestResult
                ' Stays 0 when dPointValue is 0, which skips the division and ends in the No
                ' Points To Redeem error.
                Dim iPointsToRedeem As Long = 0
                'normally round up
                If dPointValue <> 0 Then
                    iPointsToRedeem = cUtilities.RoundUp(dValueToRedeem / dPointValue, 0)
                End If

                ' For a refund the sign is flipped, and only a positive count is sent. The refund
                ' branch therefore runs only when the amount gave a negative count: -5.00 at 0.25
                ' gives -20, which is flipped to 20. A positive refund amount becomes negative and
                ' ends in No Points To Redeem.
                If bRefund Then
                    iPointsToRedeem *= -1
                End If

                ' Redeem and refund bodies hold the same three fields; only the endpoint differs.
                If iPointsToRedeem > 0 Then
                    If bRefund Then
                        szPostData &= "{" & NEWLINE
                        szPostData &= cUtilities.OutPutJsonLine("user_token", szUserToken, True) & ", " & NEWLINE
                        szPostData &= cUtilities.OutPutJsonLine("points", iPointsToRedeem, False) & ", " & NEWLINE
                        szPostData &= cUtilities.OutPutJsonLine("trans_id", objRet.m_szTransID, True) & NEWLINE

                        szPostData &= "}"
                        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "RedeemPoints refund URL:" & MakeURL("refund_points") & " POST: " & szPostData)

                        objWebRet = Me.m_objWebRequests.DoPostRequest(MakeURL("refund_points"), objHeadersToSend, szPostData, "application/json", "application/json")
                    Else
                        ' A minimum of 0 or less turns the check off. Otherwise 15 points against
                        ' a minimum of 20 returns the error without sending a request.
                        If iMinRedemption > 0 Then
                            If iPointsToRedeem < iMinRedemption Then
                                objRet.m_bError = True
                                objRet.m_szError = "Minimum Points Redemption Is " & iMinRedemption
                            End If
                        End If
                        If Not objRet.m_bError Then

                            szPostData &= "{" & NEWLINE
                            szPostData &= cUtilities.OutPutJsonLine("user_token", szUserToken, True) & ", " & NEWLINE
                            szPostData &= cUtilities.OutPutJsonLine("points", iPointsToRedeem, False) & ", " & NEWLINE
                            szPostData &= cUtilities.OutPutJsonLine("trans_id", objRet.m_szTransID, True) & NEWLINE

                            szPostData &= "}"
                            cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "RedeemPoints URL:" & MakeURL("redeem_points") & " POST: " & szPostData)

                            objWebRet = Me.m_objWebRequests.DoPostRequest(MakeURL("redeem_points"), objHeadersToSend, szPostData, "application/json", "application/json")
                        Else
                            ' Returning here keeps the code below from reading objWebRet, which
                            ' has not been assigned on this path.
                            Return objRet
                        End If
                    End If
                    ' A transport failure takes FormatError's message. A reply that arrives is
                    ' still judged by its status field in Decode.
                    If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                        objRet.m_bError = True
                        FormatError(objRet.m_szError, objWebRet)
                        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "RedeemPoints Error: " & objWebRet.m_szError)
                    Else
                        ' Logged before decoding, so the raw reply is on record even when its
                        ' status fails.
                        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "RedeemPoints OK: " & objWebRet.m_szData)
                        objRet.Decode(objWebRet.m_szData)
                        If Not objRet.m_bError Then
                            '####################################################
                            '#### ASSUME REDEEM POINTS WORKED AND RND OFF
                            If bRefund Then
                                ' Both branches report the requested money amount, not a value
                                ' recomputed from the points the service returned.
                                objRet.m_dRedeemValue = dValueToRedeem
                            Else
                                objRet.m_dRedeemValue = dValueToRedeem
                            End If
                        End If
                    End If
                Else
                    ' Also reached when the point value is 0 or the rounded count is not positive.
                    objRet.m_bError = True
                    objRet.m_szError = "No Points To Redeem"
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "RedeemPoints Error: " & objRet.m_szError)
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No UserName"
            End If
        Else

            objRet.m_bError = True
            objRet.m_szError = "No UserName"
        End If


        Return objRet
    End Function


    ''' <summary>
    ''' Result of posting a transaction. Decode only copies the status; PostTransactionJSON sets the
    ''' error flag from it.
    ''' </summary>
    Public Class cPostTransactionResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szStatus As String
        Public Sub Decode(ByVal szJSON As String)
            Dim objJL As New cSimpleJSONRead(szJSON)
            Me.m_szStatus = objJL.GetString("status")
        End Sub
    End Class
    ''' <summary>
    ''' Reply of the charge and refund calls. Decode accepts only status success, in any case; any
    ''' other value becomes m_szError.
    ''' </summary>
    Public Class cMakePaymentResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_dAuthAmount As Double
        Public m_szReceiptID As String
        Public m_szUserToken As String
        Public Sub Decode(ByVal szJSON As String)
            Dim szError As String = String.Empty
            Dim objJl As New cSimpleJSONRead(szJSON)
            ' Amount and receipt id are read before the status check, so they are filled even when
            ' the status reports a failure.
            Me.m_dAuthAmount = objJl.GetDouble("amount")
            Me.m_szReceiptID = objJl.GetString("receipt_id")
            szError = objJl.GetString("status")
            If szError.ToLower = "success" Then
                Me.m_bError = False
                Me.m_szError = String.Empty
            Else
                Me.m_bError = True
                Me.m_szError = szError
            End If

        End Sub

    End Class
    ''' <summary>
    ''' Reply of UpdateOrder. Success is status ok in any case; otherwise m_bError is set, and an
    ''' empty status is replaced by the text of the error field, leaving m_szError for the caller to
    ''' fill.
    ''' </summary>
    Public Class cUpdateOrderResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szStatus As String = String.Empty
        Public m_szOrderID As String
        Public Sub Decode(ByVal szJson As String)
            Dim objJL As New cSimpleJSONRead(szJson)
            m_szStatus = objJL.GetString("status")
            If m_szStatus.ToLower = "ok" Then
                Me.m_bError = False
                Exit Sub
            End If
            m_bError = True
            If m_szStatus.Length = 0 Then
                m_szStatus = objJL.GetString("error")
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Decodes like cUpdateOrderResult, but success is status success. Having no error field, it
    ''' takes transport errors into m_szStatus from UpdateVerifyResult.
    ''' </summary>
    Public Class cUpdateVerifyResult
        Public m_bError As Boolean
        Public m_szStatus As String = String.Empty
        Public Sub Decode(ByVal szJson As String)
            Dim objJL As New cSimpleJSONRead(szJson)
            m_szStatus = objJL.GetString("status")
            If m_szStatus.ToLower = "success" Then
                Me.m_bError = False
                Exit Sub
            End If
            m_bError = True
            If m_szStatus.Length = 0 Then
                m_szStatus = objJL.GetString("error")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Sends an already-built JSON body to save_transaction and fills the caller's result in place,
    ''' so objRet must already exist. Success needs status OK in any case; any other status,
    ''' including an empty one, becomes the error text.
    ''' </summary>
    Public Sub PostTransactionJSON(ByVal szDataToPost As String, ByRef objRet As cPostTransactionResult)
        Dim objHeadersToSend As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "PostTransactionJSON POST: " & szDataToPost)
        ' Headers come from MakeRequestHeaders even though this method checks no credentials
        ' itself.
        Dim objWebRet As cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoPostRequest(MakeURL("save_transaction"), objHeadersToSend, szDataToPost, "application/json", "application/json")

        If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objRet.m_bError = True
            FormatError(objRet.m_szError, objWebRet)
            cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "PostTransactionJSON Error: " & objWebRet.m_szError)

        Else

            objRet.Decode(objWebRet.m_szData)
            If objRet.m_szStatus.ToUpper <> "OK" Then
                cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "PostTransactionJSON ERROR: " & objWebRet.m_szData)
                objRet.m_bError = True
                objRet.m_szError = objRet.m_szStatus
            Else
                cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "PostTransactionJSON OK: " & objWebRet.m_szData)
                objRet.m_bError = False
                objRet.m_szError = String.Empty
            End If
        End If

    End Sub


    ''' <summary>
    ''' Builds the transaction JSON and hands it to PostTransactionJSON. After checking base URL,
    ''' user name and password, it writes header fields, then walks each uncorrected line of the
    ''' transaction and sorts it into a products, payments or users array. The arrays are built as
    ''' separate strings so the basket can leave out empty ones and put commas only between those
    ''' present. If the post fails for any reason, the exact body is saved to a .sub file named from
    ''' the transaction GUID and position.
    ''' </summary>
    Public Function PostTransaction(ByVal objThisEcr As cECRRec, ByVal szUserToken As String, ByVal objTrans As cTransaction, ByVal lCurrentTransNo As Long, ByVal iTransPOS As Integer) As cPostTransactionResult
        Dim objRet As New cPostTransactionResult
        objRet.m_szError = String.Empty
        objRet.m_szStatus = String.Empty

        ' Each missing setting returns its own message without sending anything; URL is checked
        ' first, then user name, then password.
        If Me.m_szBaseURL IsNot Nothing Then
            If Me.m_szBaseURL.Length > 0 Then
                If m_szUserName IsNot Nothing Then
                    If m_szUserName.Length > 0 Then
                        If m_szPassword IsNot Nothing Then
                            If m_szPassword.Length > 0 Then
                                Dim NEWLINE As String = vbLf
                                Dim szPostData As String = String.Empty
                                ' The receipt id is the transaction number and the position joined
                                ' by a slash: 1234 and 2 give 1234/2.
                                Dim szReceiptID As String = lCurrentTransNo.ToString & "/" & iTransPOS.ToString
                                szPostData &= "{" & NEWLINE

                                szPostData &= cUtilities.OutPutJsonLine("user_token", szUserToken, True) & ", "
                                szPostData &= cUtilities.OutPutJsonLine("transid", objTrans.TransactionGUID, True) & ", "
                                ' Every header field is followed by a comma because the basket
                                ' object always comes after them.
                                szPostData &= cUtilities.OutPutJsonLine("terminalno", objThisEcr.EcrNo, True) & ", "
                                szPostData &= cUtilities.OutPutJsonLine("location", Me.m_szLocation, True) & ", "
                                szPostData &= cUtilities.OutPutJsonLine("companycode", Me.m_szCompanyCode, True) & ", "
                                szPostData &= cUtilities.OutPutJsonLine("receiptid", szReceiptID, True) & ", "
                                ' Lowered so the text reads true or false, the spelling JSON uses
                                ' for booleans, and passed with the False argument used for
                                ' numbers.
                                szPostData &= cUtilities.OutPutJsonLine("refund", objTrans.RefundFlags.IsRefund.ToString.ToLower, False) & ", "
                                szPostData &= cUtilities.OutPutJsonLine("training", objTrans.TrainingTrack.ToString.ToLower, False) & ", "

                                szPostData &= """basket"" : {"
                                Dim szProductLines As String = String.Empty
                                Dim szPayments As String = String.Empty
                                Dim szUsers As String = String.Empty

                                ' Only lines whose correction status is None are sent, so lines
                                ' being corrected or voided are left out.
                                For Each objItem As cTransItem In objTrans.TransItems.Items
                                    '0 - none
                                    '1 - in progress
                                    '2 - finalised
                                    '3 - being corrected
                                    '4 - being voided
                                    If objItem.CorrectedStatus = cTransItem.eCorrectionType.None Then
                                        ' Each case puts a comma before its object only when its
                                        ' array already has content, which keeps every array
                                        ' valid.
                                        Select Case objItem.LineType
                                            Case cTransItem.eLineTypes.Payment
                                                If szPayments.Length > 0 Then
                                                    szPayments &= ","
                                                End If
                                                szPayments &= "{"
                                                szPayments &= cUtilities.AddJSONField("datesold", objItem.DateSold, True, True)
                                                szPayments &= cUtilities.AddJSONField("timesold", objItem.TimeSold, True, True)
                                                szPayments &= cUtilities.AddJSONField("linetype", objItem.LineType, False, True)
                                                szPayments &= cUtilities.AddJSONField("clerkidsold", objItem.ClerkSoldItem, False, True)
                                                szPayments &= cUtilities.AddJSONField("name", objItem.Description, True, True)
                                                szPayments &= cUtilities.AddJSONField("total", objItem.TotalValue, False, True)
                                                szPayments &= cUtilities.AddJSONField("paymentID", objItem.Offset, True, False)
                                                szPayments &= "}"
                                            ' Loyalty refund lines join the payments like ordinary
                                            ' payments, but with their total negated, so a line of
                                            ' 3.00 is sent as -3.00.
                                            Case cTransItem.eLineTypes.LoyaltyRefund
                                                If szPayments.Length > 0 Then
                                                    szPayments &= ","
                                                End If
                                                szPayments &= "{"
                                                szPayments &= cUtilities.AddJSONField("datesold", objItem.DateSold, True, True)
                                                szPayments &= cUtilities.AddJSONField("timesold", objItem.TimeSold, True, True)
                                                szPayments &= cUtilities.AddJSONField("linetype", objItem.LineType, False, True)
                                                szPayments &= cUtilities.AddJSONField("clerkidsold", objItem.ClerkSoldItem, False, True)
                                                szPayments &= cUtilities.AddJSONField("name", objItem.Description, True, True)
                                                szPayments &= cUtilities.AddJSONField("total", objItem.TotalValue * -1, False, True)
                                                szPayments &= cUtilities.AddJSONField("paymentID", objItem.Offset, True, False)
                                                szPayments &= "}"
                                            ' Voucher lines go to products with their quantity
                                            ' negated, so a quantity of 1 is sent as -1, and their
                                            ' voucherID is the text None.
                                            Case cTransItem.eLineTypes.Voucher
                                                If szProductLines.Length > 0 Then
                                                    szProductLines &= ","
                                                End If
                                                szProductLines &= "{"
                                                szProductLines &= cUtilities.AddJSONField("voucherID", "None", True, True)
                                                szProductLines &= cUtilities.AddJSONField("datesold", objItem.DateSold, True, True)
                                                szProductLines &= cUtilities.AddJSONField("timesold", objItem.TimeSold, True, True)
                                                szProductLines &= cUtilities.AddJSONField("linetype", objItem.LineType, False, True)
                                                szProductLines &= cUtilities.AddJSONField("clerkidsold", objItem.ClerkSoldItem, False, True)
                                                szProductLines &= cUtilities.AddJSONField("name", objItem.Description, True, True)
                                                szProductLines &= cUtilities.AddJSONField("price", objItem.TotalValue, False, True)
                                                szProductLines &= cUtilities.AddJSONField("productID", objItem.Offset, True, True)
                                                szProductLines &= cUtilities.AddJSONField("quantity", objItem.Quantity * -1, False, False)
                                                szProductLines &= "}"

                                                ' Vouchers whose system is 10 add a second,
                                                ' zero-priced product line. It carries the voucher
                                                ' code, converted to a number, as voucherID and the
                                                ' description prefixed with Voucher:.
                                                If objItem.VoucherSystem = 10 Then
                                                    Dim VoucherCode As String = objItem.VoucherCodeUsed

                                                    If szProductLines.Length > 0 Then
                                                        szProductLines &= ","
                                                    End If
                                                    szProductLines &= "{"
                                                    szProductLines &= cUtilities.AddJSONField("voucherID", cUtilities.StringToLong(VoucherCode), False, True)
                                                    szProductLines &= cUtilities.AddJSONField("datesold", objItem.DateSold, True, True)
                                                    szProductLines &= cUtilities.AddJSONField("timesold", objItem.TimeSold, True, True)
                                                    szProductLines &= cUtilities.AddJSONField("linetype", objItem.LineType, False, True)
                                                    szProductLines &= cUtilities.AddJSONField("clerkidsold", objItem.ClerkSoldItem, False, True)
                                                    szProductLines &= cUtilities.AddJSONField("name", "Voucher:" & objItem.Description, True, True)
                                                    szProductLines &= cUtilities.AddJSONField("price", "0.00", False, True)
                                                    szProductLines &= cUtilities.AddJSONField("productID", "None", True, True)
                                                    szProductLines &= cUtilities.AddJSONField("quantity", 1, False, False)
                                                    szProductLines &= "}"
                                                End If
                                            ' Comment lines are always sent as products, unlike
                                            ' the Case Else lines, which need AddToSubTotal.
                                            Case cTransItem.eLineTypes.LineComment
                                                If szProductLines.Length > 0 Then
                                                    szProductLines &= ","
                                                End If
                                                szProductLines &= "{"
                                                szProductLines &= cUtilities.AddJSONField("voucherID", "null", True, True)
                                                szProductLines &= cUtilities.AddJSONField("datesold", objItem.DateSold, True, True)
                                                szProductLines &= cUtilities.AddJSONField("timesold", objItem.TimeSold, True, True)
                                                szProductLines &= cUtilities.AddJSONField("linetype", objItem.LineType, False, True)
                                                szProductLines &= cUtilities.AddJSONField("clerkidsold", objItem.ClerkSoldItem, False, True)
                                                szProductLines &= cUtilities.AddJSONField("name", objItem.Description, True, True)
                                                szProductLines &= cUtilities.AddJSONField("price", objItem.TotalValue, False, True)
                                                szProductLines &= cUtilities.AddJSONField("productID", objItem.Offset, True, True)
                                                szProductLines &= cUtilities.AddJSONField("quantity", objItem.Quantity, False, False)
                                                szProductLines &= "}"
                                            ' Loyalty lines become the users array, carrying the
                                            ' order id and the customer token taken from UserID.
                                            Case cTransItem.eLineTypes.Loyalty
                                                If szUsers.Length > 0 Then
                                                    szUsers &= ","
                                                End If
                                                szUsers &= "{"
                                                szUsers &= cUtilities.AddJSONField("datesold", objItem.DateSold, True, True)
                                                szUsers &= cUtilities.AddJSONField("timesold", objItem.TimeSold, True, True)
                                                szUsers &= cUtilities.AddJSONField("linetype", objItem.LineType, False, True)
                                                szUsers &= cUtilities.AddJSONField("clerkidsold", objItem.ClerkSoldItem, False, True)
                                                szUsers &= cUtilities.AddJSONField("name", objItem.Description, True, True)
                                                szUsers &= cUtilities.AddJSONField("orderid", objItem.OrderID, True, True)
                                                szUsers &= cUtilities.AddJSONField("user_token", objItem.UserID, True, False)
                                                szUsers &= "}"
                                            Case Else
                                                ' Other line types are sent only when they count
                                                ' toward the subtotal; the rest are dropped.
                                                If objItem.AddToSubTotal Then
                                                    If szProductLines.Length > 0 Then
                                                        szProductLines &= ","
                                                    End If
                                                    szProductLines &= "{"
                                                    szProductLines &= cUtilities.AddJSONField("voucherID", "null", True, True)
                                                    szProductLines &= cUtilities.AddJSONField("datesold", objItem.DateSold, True, True)
                                                    szProductLines &= cUtilities.AddJSONField("timesold", objItem.TimeSold, True, True)
                                                    szProductLines &= cUtilities.AddJSONField("linetype", objItem.LineType, False, True)
                                                    szProductLines &= cUtilities.AddJSONField("clerkidsold", objItem.ClerkSoldItem, False, True)
                                                    szProductLines &= cUtilities.AddJSONField("name", objItem.Description, True, True)
                                                    szProductLines &= cUtilities.AddJSONField("price", objItem.TotalValue, False, True)
                                                    szProductLines &= cUtilities.AddJSONField("productID", objItem.Offset, True, True)
                                                    szProductLines &= cUtilities.AddJSONField("quantity", objItem.Quantity, False, False)
                                                    szProductLines &= "}"
                                                End If

                                        End Select

                                    End If
                                Next
                                ' Sections are written in a fixed order, products then payments
                                ' then users, each only when non-empty; a basket with no
                                ' qualifying lines becomes an empty object.
                                If szProductLines.Length > 0 Then
                                    szPostData &= """products"" : ["
                                    szPostData &= szProductLines
                                    szPostData &= "]"
                                End If
                                If szPayments.Length > 0 Then
                                    If szProductLines.Length > 0 Then
                                        szPostData &= ", "
                                    End If
                                    szPostData &= """payments"" : ["
                                    szPostData &= szPayments
                                    szPostData &= "]"
                                End If
                                If szUsers.Length > 0 Then
                                    If szProductLines.Length > 0 OrElse szPayments.Length > 0 Then
                                        szPostData &= ", "
                                    End If
                                    szPostData &= """users"" : ["
                                    szPostData &= szUsers
                                    szPostData &= "]"
                                End If
                                ' The first brace closes the basket and the second closes the
                                ' outer object.
                                szPostData &= "}"

                                szPostData &= "}"
                                '------------------------------------------------------------------------

                                PostTransactionJSON(szPostData, objRet)
                                ' On any failure, transport or status, the body is written to the
                                ' 5Loyalty\Submit folder under the application path as
                                ' GUID-position.sub, so a second failure for the same transaction
                                ' and position uses the same file name.
                                If objRet.m_bError Then
                                    Dim sw As System.IO.StreamWriter = cUtilities.OpenStreamWriter(Me.m_szAppPath & "5Loyalty\Submit\" & objTrans.TransactionGUID & "-" & objTrans.TransactionPos & ".sub", False, False)
                                    If sw IsNot Nothing Then
                                        cUtilities.WriteLine(sw, szPostData)
                                    End If
                                    ' Called even when opening failed and sw is Nothing.
                                    cUtilities.CloseStreamWriter(sw)
                                End If
                            Else
                                objRet.m_bError = True
                                objRet.m_szError = "No Password"
                            End If
                        Else
                            objRet.m_bError = True
                            objRet.m_szError = "No Password"
                        End If
                    Else
                        objRet.m_bError = True
                        objRet.m_szError = "No UserName"
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No UserName"
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No URL"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL"
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Posts a customer's student verification result to user_profile. Unlike most calls, it checks
    ''' no settings first. The enum is written with the numeric-field argument. Any error text,
    ''' whether from FormatError or from the reply's error field, ends up in m_szStatus.
    ''' </summary>
    Public Function UpdateVerifyResult(ByVal eResult As cTransItem.eVerifyResult, ByVal szUserToken As String) As cUpdateVerifyResult
        Dim objRet As New cUpdateVerifyResult
        Dim szJSON As String = String.Empty

        Dim NEWLINE As String = vbLf
        szJSON &= "{" & NEWLINE
        szJSON &= cUtilities.OutPutJsonLine("user_token", szUserToken, True) & ", " & NEWLINE
        szJSON &= cUtilities.OutPutJsonLine("student_verified", eResult, False) & NEWLINE
        szJSON &= "}"


        Dim objHeadersToSend As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UpdateVerifyResult POST: " & szJSON)
        ' A POST to the same user_profile endpoint that UserProfile reaches with a PUT.
        Dim objWebRet As cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoPostRequest(MakeURL("user_profile"), objHeadersToSend, szJSON, "application/json", "application/json")

        If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objRet.m_bError = True
            FormatError(objRet.m_szStatus, objWebRet)
            cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UpdateVerifyResult Error: " & objWebRet.m_szError)
        Else
            objRet.Decode(objWebRet.m_szData)
            cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UpdateVerifyResult OK: " & objWebRet.m_szData)
        End If

        Return objRet
    End Function


    ''' <summary>
    ''' Posts order JSON built by the caller to update_transaction. Decode already sets m_bError for
    ''' any status other than ok; this method then also copies the status, or the error text Decode
    ''' put in its place, into m_szError.
    ''' </summary>
    Public Function UpdateOrder(ByVal szOrderID As String, ByVal szOrderJSON As String, ByRef objCustomer As cTransItem) As cUpdateOrderResult
        Dim objRet As New cUpdateOrderResult
        objRet.m_szOrderID = szOrderID

        Dim objHeadersToSend As cWebRequest.cHeaderInfo = MakeRequestHeaders()

        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UpdateOrder POST: " & szOrderJSON)
        Dim objWebRet As cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoPostRequest(MakeURL("update_transaction"), objHeadersToSend, szOrderJSON, "application/json", "application/json")
        If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objRet.m_bError = True
            FormatError(objRet.m_szError, objWebRet)
            cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UpdateOrder Error: " & objWebRet.m_szError)
        Else
            objRet.Decode(objWebRet.m_szData)
            cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UpdateOrder Result: " & objWebRet.m_szData)
            If objRet.m_szStatus.ToUpper <> "OK" Then
                objRet.m_bError = True
                objRet.m_szError = objRet.m_szStatus
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Charges or refunds an amount against a customer token through the charge or refund endpoint.
    ''' A refund adds receipt_id only when one is given, so szReceiptID must not be Nothing on that
    ''' path. The amount is sent as given in both directions, with no sign change.
    ''' </summary>
    Public Function MakePayment(ByVal szUserToken As String, ByVal dTotal As Decimal, ByVal bRefund As Boolean, ByVal szReceiptID As String) As cMakePaymentResult
        Dim objRet As New cMakePaymentResult
        objRet.m_szUserToken = szUserToken
        ' Starts empty so a transport failure never shows a receipt id; Decode replaces it with
        ' receipt_id from any reply that arrives.
        objRet.m_szReceiptID = ""
        If m_szUserName IsNot Nothing Then
            If m_szUserName.Length > 0 Then
                Dim NEWLINE As String = ""     'vbcrlf or vbLf for debug
                Dim szPostData As String = String.Empty

                Dim objHeadersToSend As cWebRequest.cHeaderInfo = MakeRequestHeaders()
                Dim objWebRet As cWebRequest.cWebRequestResult

                If bRefund Then
                    szPostData &= "{" & NEWLINE
                    szPostData &= cUtilities.OutPutJsonLine("user_token", szUserToken, True) & ", " & NEWLINE
                    If szReceiptID.Length > 0 Then
                        szPostData &= cUtilities.OutPutJsonLine("receipt_id", szReceiptID, True) & ", " & NEWLINE
                    End If
                    szPostData &= cUtilities.OutPutJsonLine("amount", dTotal, False) & NEWLINE
                    szPostData &= "}"
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "MakePayment refund POST: " & szPostData)

                    objWebRet = Me.m_objWebRequests.DoPostRequest(MakeURL("refund"), objHeadersToSend, szPostData, "application/json", "application/json")
                Else
                    szPostData &= "{" & NEWLINE
                    szPostData &= cUtilities.OutPutJsonLine("user_token", szUserToken, True) & ", " & NEWLINE
                    szPostData &= cUtilities.OutPutJsonLine("amount", dTotal, False) & NEWLINE
                    szPostData &= "}"
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "MakePayment charge POST: " & szPostData)

                    ' A charge body holds only the token and the amount; no receipt id is sent.
                    objWebRet = Me.m_objWebRequests.DoPostRequest(MakeURL("charge"), objHeadersToSend, szPostData, "application/json", "application/json")
                End If

                If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objRet.m_bError = True
                    FormatError(objRet.m_szError, objWebRet)
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "MakePayment Error: " & objWebRet.m_szError)
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "MakePayment OK: " & objWebRet.m_szData)
                    objRet.Decode(objWebRet.m_szData)
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No UserName"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No UserName"
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Looks up a customer by QR code with a PUT to user_profile. The raw reply is kept in m_szJSON
    ''' before decoding, so it is available even when Decode stops early. A reply that carries an
    ''' error key yields m_bError with that message and no profile data.
    ''' </summary>
    Public Function UserProfile(ByVal szQRCode As String) As cUserProfileResult
        Dim objRet As New cUserProfileResult
        If m_szUserName IsNot Nothing Then
            If m_szUserName.Length > 0 Then
                ' An empty code fails locally with No QR Code; szQRCode itself must not be
                ' Nothing.
                If szQRCode.Length > 0 Then
                    Dim NEWLINE As String = vbLf
                    Dim szPostData As String = String.Empty
                    szPostData &= "{" & NEWLINE
                    szPostData &= cUtilities.OutPutJsonLine("qr_code", szQRCode, True) & NEWLINE
                    szPostData &= "}"


                    '------------------------------------------------------------------------
                    Dim objHeadersToSend As cWebRequest.cHeaderInfo = MakeRequestHeaders()
                    Dim szURL As String = MakeURL("user_profile")
                    cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UserProfile POST: " & szURL & " Data: " & szPostData)
                    Dim objWebRet As cWebRequest.cWebRequestResult = m_objWebRequests.DoPUTRequest(szURL, objHeadersToSend, szPostData, "application/json", "application/json")

                    If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                        objRet.m_bError = True
                        FormatError(objRet.m_szError, objWebRet)
                        'main point of failure is here where the web request fails before sending anything.
                        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UserProfile Error: " & szURL & " Err: " & objRet.m_szError)
                    Else
                        objRet.m_szJSON = objWebRet.m_szData
                        ' Decode reads the same text just stored, so m_szJSON and the decoded
                        ' fields always describe one reply.
                        objRet.Decode(objRet.m_szJSON)
                        cLog.Log(m_szAppPath, cLog.eLogType.Loyalty, "UserProfile OK: " & objWebRet.m_szData)
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No QR Code"
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No UserName"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No UserName"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Turns a failed request's error text into a short message. It starts from the raw text, then
    ''' replaces it with the first non-empty value among a JSON Error key, a JSON detail key and an
    ''' HTML title element, in that order. A body of {"detail":"Not found"} gives Not found; plain
    ''' text with none of these stays unchanged.
    ''' </summary>
    Private Sub FormatError(ByRef szErrorString As String, ByVal objWebRet As cWebRequest.cWebRequestResult)
        Dim szErrToReturn As String = String.Empty
        szErrorString = objWebRet.m_szError
        Dim objJL As New cSimpleJSONRead(objWebRet.m_szError)
        ' The lookup uses Error with a capital E, while profile replies are read with a lowercase
        ' error key.
        szErrToReturn = objJL.GetString("Error")
        If szErrToReturn.Length > 0 Then
            szErrorString = szErrToReturn
            Exit Sub
        End If
        szErrToReturn = objJL.GetString("detail")
        If szErrToReturn.Length > 0 Then
            szErrorString = szErrToReturn
            Exit Sub
        End If
        szErrToReturn = cUtilities.getHTTPElement("title", objWebRet.m_szError, False)
        If szErrToReturn.Length > 0 Then
            szErrorString = szErrToReturn
        End If
    End Sub


    ''' <summary>
    ''' Builds Basic authorization from the user name and password joined by a colon and encoded by
    ''' BaseEncode. It returns Nothing, not an empty header set, when either value is empty. The
    ''' constructor passes both through Trim, which turns Nothing into an empty string, so the
    ''' Length reads here do not meet Nothing.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim szAuth As String = String.Empty
        Dim objRet As cWebRequest.cHeaderInfo = Nothing

        If m_szUserName.Length > 0 AndAlso m_szPassword.Length > 0 Then
            szAuth = "Basic " & cUtilities.BaseEncode(Me.m_szUserName & ":" & m_szPassword)
        End If

        If szAuth.Length > 0 Then
            objRet = New cWebRequest.cHeaderInfo
            objRet.AddHeader("Authorization", szAuth)
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Joins the base URL and the endpoint with one slash when the base lacks a trailing one: a
    ''' base of api gives api/charge, and a base that already ends in a slash is used as it is. An
    ''' empty base yields just a slash and the endpoint.
    ''' </summary>
    Private Function MakeURL(ByVal szEndPoint As String) As String
        Dim szRet As String = Me.m_szBaseURL
        If Not szRet.EndsWith("/") Then
            szRet &= "/"
        End If
        szRet &= szEndPoint
        Return szRet
    End Function

    ''' <summary>
    ''' Stores trimmed settings, except the company code, and configures the one shared web client.
    ''' iEcrNo is used only as the client's Terminal, and szVersionString goes only to the client's
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal iEcrNo As Integer, ByVal szAppPath As String, ByVal szURL As String, ByVal szUserName As String, ByVal szPassword As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersionString As String)
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_szUserName = Trim(szUserName)
        m_szPassword = Trim(szPassword)
        m_iTimeout = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode

        Me.m_objWebRequests = New cWebRequest(szAppPath, szVersionString)
        Me.m_objWebRequests.Location = m_szLocation
        Me.m_objWebRequests.Terminal = iEcrNo
        Me.m_objWebRequests.CompanyCode = m_szCompanyCode
        Me.m_objWebRequests.TimeOutSeconds = m_iTimeout
        Me.m_objWebRequests.CompanyCode = Me.m_szCompanyCode
    End Sub
End Class
