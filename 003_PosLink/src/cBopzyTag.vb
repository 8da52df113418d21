' Wraps a remote loyalty SOAP service for the till. InitHost configures the service proxy and the
' terminal identity. BeginTrans opens a host transaction from the sale's item lines, and its
' cBeginTransResult is then passed to EarnLoyalty, RedeemPoints, RedeemCash, AddPrePay, UseVoucher
' and UseAllVouchers, which sign each call with the host transaction number and write the host's
' newer balance back into it; EndTrans or ReverseTransaction closes the transaction. Every service
' call is signed by CreateSignedTerminalIdentifier, which consumes a sequence number. An exception
' that looks like a connection failure sets InternetOnline to False and starts a background thread
' that polls the URL until it answers, then raises ServiceBackOnline. PortionDiscount turns the
' host's redeemed loyalty items into discount lines on the local transaction, using adjustment
' numbers cached per code in a shared table.
Imports PosLink
Imports SoapApis
Imports EposDatabase.FunctionFlags
Imports SoapApis.BopzyWebService2
Imports SoapApis.PosLinkLoyaltyWebService

Namespace Global.PosLink

    Public Class cBopzyTag
        Implements IDisposable

        ''' <summary>
        ''' Starts as True, so no poll thread runs until HandleException sees a connection-type
        ''' failure. Read through InternetOnline, including by the poll thread.
        ''' </summary>
        Private m_bInternetOnline As Boolean = True
        ''' <summary>
        ''' The background poll thread created by HandleException, kept so that a second thread is
        ''' not started while this one is still alive.
        ''' </summary>
        Private m_objCheckInternetThread As Threading.Thread = Nothing
        ''' <summary>
        ''' Loop flag for CheckInternet. CloseHost clears it, so the poll thread ends after its
        ''' current two-second sleep. InitHost sets it again.
        ''' </summary>
        Private m_bRunning As Boolean = True
        ''' <summary>
        ''' Raised by HandleInternetOnline only when the state changes from offline to online.
        ''' RaiseEvent calls handlers on the raising thread, so when the poll thread detects
        ''' recovery the handlers run on that background thread.
        ''' </summary>
        Public Event ServiceBackOnline(ByVal sender As Object, ByVal e As System.EventArgs)
        ''' <summary>
        ''' Created by InitHost or GetBalances and released by CloseHost. While it is Nothing, most
        ''' public calls skip the host and return an empty, error-free result.
        ''' </summary>
        Private m_objBopzyService As SoapApis.SoapApis.cBopzySoapRequests

        ''' <summary>
        ''' Service enable flags, set only from the AvailableServices reply in InitHost. A service
        ''' name missing from that reply keeps its previous value.
        ''' </summary>
        Private m_bLoyaltyEnabled As Boolean
        Private m_bPrePayEnabled As Boolean
        Private m_bCouponsEnabled As Boolean
        Private m_bBookletEnabled As Boolean
        Private m_bEGiftEnabled As Boolean

        ''' <summary>
        ''' Created once by InitHost. CreateSignedTerminalIdentifier writes a new SATN and the
        ''' transaction id into this object on every call, so a signed identity can only be built
        ''' after InitHost has run.
        ''' </summary>
        Private m_objLocalTerminalIdentity As TerminalIdentity

        Private m_szURL As String = String.Empty
        Private m_iTimeout As Int32 = 0
        Private m_szTerminalCode As String = String.Empty
        ''' <summary>
        ''' Points given per unit of currency. In this class it is read only when EarnLoyalty sizes
        ''' the points taken back on a refund. Set by InitHost and by BopzyPointPerUnit.
        ''' </summary>
        Private m_lPointsPerCurrency As Int64 = 0
        Private m_szMerchantName As String = String.Empty
        Private m_szMerchantID As String = String.Empty
        ''' <summary>
        ''' Source of the SATN sequence number that each signed request consumes.
        ''' </summary>
        Private m_rstControl As New EposDatabase.cControl
        ''' <summary>
        ''' Appended to the hash of the identity text before the second hash that forms the request
        ''' signature. It is not sent as a field of its own.
        ''' </summary>
        Private m_szSharedSecret As String = String.Empty
        Private m_szLastException As String = String.Empty

        ''' <summary>
        ''' Shared by every instance. Maps an uppercased adjustment code to the host's
        ''' cGetBopzyAdjustmentCodeResult. GetAdjustmentNo adds only lookups that succeeded.
        ''' </summary>
        Public Shared m_arrAdjustmentCodes As New Hashtable
        Public ReadOnly Property CouponsEnabled() As Boolean
            Get
                Return m_bCouponsEnabled
            End Get
        End Property

        Public ReadOnly Property PrePayEnabled() As Boolean
            Get
                Return m_bPrePayEnabled
            End Get
        End Property

        Public ReadOnly Property LoyaltyEnabled() As Boolean
            Get
                Return m_bLoyaltyEnabled
            End Get
        End Property

        ''' <summary>
        ''' Rounds a positive value with a fraction up to the next whole number. It cuts the text at
        ''' the decimal point and adds one: 2.5 formats as "2.5", the cut keeps "2.", which converts
        ''' to 2, giving 3. A whole value formats without a point and comes back unchanged. Any
        ''' runtime error jumps to L0, and the function then returns the default 0.
        ''' </summary>
        Private Function roundUp(ByVal dblValue As Double) As Double

            On Error GoTo L0

            Dim szString As String
            Dim lLoc As Long

            ' The long run of optional digits keeps every significant fractional digit without
            ' padding, so the text contains a point only when the value has a fraction.
            szString = dblValue.ToString("#0.#######################################")
            ' InStr is 1-based, so lLoc is also the length of the prefix up to and including the
            ' point, which is exactly what Substring(0, lLoc) takes.
            lLoc = InStr(1, szString, ".", CompareMethod.Text)
            If lLoc > 0 Then
                Return CDbl(szString.Substring(0, lLoc)) + 1
            Else
                Return dblValue
            End If

L0:

        End Function

        ''' <summary>
        ''' Returns the adjustment record for a loyalty code and asks the host only the first time a
        ''' code is seen. The key is uppercased, so codes that differ only in case share one entry.
        ''' A Nothing result or an error result is still returned but is not cached, so the next
        ''' call for that code sends the request again.
        ''' </summary>
        Public Function GetAdjustmentNo(ByVal szCode As String, ByVal szDesc As String) As cGetBopzyAdjustmentCodeResult
            Dim objResult As cGetBopzyAdjustmentCodeResult
            If m_arrAdjustmentCodes.ContainsKey(szCode.ToUpper) = False Then
                ' A new request object is built from the global options for each uncached lookup
                ' and disposed straight after the call.
                Dim objRequest As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString)
                objResult = objRequest.GetBopzyAdjustmentCode(szCode, szDesc)
                If objResult IsNot Nothing Then
                    If objResult.m_bError = False Then
                        m_arrAdjustmentCodes.Add(szCode.ToUpper, objResult)
                    End If
                End If
                objRequest.Dispose()
            Else
                ' A cache hit hands every caller the same stored result object.
                objResult = m_arrAdjustmentCodes(szCode.ToUpper)
            End If
            Return objResult
        End Function


        Public ReadOnly Property InternetOnline() As Boolean
            Get
                Return m_bInternetOnline
            End Get
        End Property

        ''' <summary>
        ''' Central handler for service exceptions. Only messages that IsConnectionException
        ''' recognises set the link offline. Other errors leave the online state unchanged, but they
        ''' still start a poll thread if the link was already offline and no thread is running.
        ''' </summary>
        Private Sub HandleException(ByVal ex As Exception)
            If IsConnectionException(ex) = True Then
                m_bInternetOnline = False
            End If

            ' At most one poll thread runs at a time. A poll thread that has ended after CloseHost
            ' is replaced by a new one.
            If m_bInternetOnline = False AndAlso (m_objCheckInternetThread Is Nothing OrElse m_objCheckInternetThread.IsAlive = False) Then
                m_objCheckInternetThread = New Threading.Thread(AddressOf CheckInternet)
                ' Runs at below-normal priority so the two-second polling yields to other threads.
                m_objCheckInternetThread.Priority = Threading.ThreadPriority.BelowNormal
                m_objCheckInternetThread.Start()
            End If
        End Sub

        ''' <summary>
        ''' Classifies an exception by its text alone. Line breaks are removed, and the lowercased
        ''' message is then searched for fixed phrases from name resolution, connection, timeout and
        ''' SOAP failures. A Nothing exception or message becomes an empty string and gives False.
        ''' </summary>
        Private Function IsConnectionException(ByVal ex As Exception) As Boolean
            Dim szMessage As String = String.Empty
            Dim bConnectionError As Boolean = False
            If ex IsNot Nothing Then
                If ex.Message IsNot Nothing Then
                    szMessage = ex.Message
                End If
            End If

            Try
                ' Removing CRLF pairs keeps a phrase that was wrapped across lines searchable as
                ' one piece of text.
                szMessage = szMessage.Replace(vbCrLf, "")
            Catch exp As Exception
            End Try

            If szMessage IsNot Nothing Then
                If szMessage.Length > 0 Then
                    If szMessage.ToLower.IndexOf("unable to connect") <> -1 Then
                        bConnectionError = True
                    End If
                    If szMessage.ToLower.IndexOf("the remote name could not be resolved") <> -1 Then
                        bConnectionError = True
                    End If
                    If szMessage.ToLower.IndexOf("server did not recognize the value of") <> -1 Then
                        bConnectionError = True
                    End If

                    If szMessage.ToLower.IndexOf("the operation has timed out") <> -1 Then
                        bConnectionError = True
                    End If
                    If szMessage.ToLower.IndexOf("a connection that was expected to be kept alive was closed by the server") <> -1 Then
                        bConnectionError = True
                    End If

                    If szMessage.ToLower.IndexOf("the underlying connection was closed") <> -1 Then
                        bConnectionError = True
                    End If

                    If szMessage.ToLower.IndexOf("server did not recognize the value of") <> -1 Then
                        bConnectionError = True
                    End If

                    If szMessage.ToLower.IndexOf("an error message cannot be displayed because an optional resource assembly") <> -1 Then
                        bConnectionError = True
                    End If
                End If
            End If
            Return bConnectionError
        End Function

        ''' <summary>
        ''' Body of the poll thread. While the link is offline, each pass tries CheckHost, and the
        ''' first success sets the link online and raises ServiceBackOnline. The loop keeps running
        ''' after that, so the thread stays alive, and HandleException starts no second thread,
        ''' until CloseHost clears m_bRunning.
        ''' </summary>
        Public Sub CheckInternet()
            While m_bRunning = True
                If InternetOnline = False Then
                    Dim objCheck As cCheckHostResult = CheckHost()
                    ' The poll uses CheckHost's plain GET rather than a signed SOAP call, so no
                    ' SATN numbers are consumed while offline.
                    If objCheck.m_bError = False Then
                        Call HandleInternetOnline()
                    End If
                End If
                ' The sleep runs on every pass, online or not, which limits how long the thread
                ' keeps running after CloseHost.
                Threading.Thread.Sleep(2000)
            End While
        End Sub

        Public ReadOnly Property LastException() As String
            Get
                If m_szLastException Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szLastException
                End If
            End Get
        End Property

        ''' <summary>
        ''' The basket built from the sale lines, with its subtotal and a text key. BeginTrans
        ''' consumes the basket and the subtotal.
        ''' </summary>
        Private Class cMakePurchasesResult
            Public m_arrPurchases As Basket
            Public m_szKey As String
            Public m_dSubTotal As Decimal
        End Class

        Public Class cParseReceiptResult
            Public m_szText As String
            Public m_szName As String
        End Class

        ''' <summary>
        ''' Filled by EarnLoyalty. m_bError and m_szError report a failed call, and the other fields
        ''' are set only when the host replied.
        ''' </summary>
        Public Class cEarnLoyaltyResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_objBalance As Balance
            Public m_lPointsEarned As Int64
            Public m_szReceiptText As String ' This is the rich text as sent by bopzy
            Public m_szName As String ' This is the name as it appears on the multicoloured text
            Public m_arrAllItems() As LoyaltyItem
            Public m_objResult As BopzyHostResult
            Public m_iPointsPerPound As Int32  ' The points per pound given away based on the sale total only. Not taken into account for refunds
        End Class

        ''' <summary>
        ''' Returned by InitHost. m_bError also covers a failed reachability check and a URL the
        ''' proxy rejected.
        ''' </summary>
        Public Class cInitHostResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_bChanges As Boolean ' Do we have credential changes ( And are therefore not setup before )
            Public m_bHasCredentials As Boolean ' Do we have credentials at all
        End Class

        Public Class cCheckHostResult
            Public m_bError As Boolean
            Public m_szError As String
        End Class

        Public Class cAddPrePayResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_dCash As Decimal
            Public m_dOpeningBalance As Decimal
            Public m_dNewBalance As Decimal
        End Class

        Private Class cMakePointsResult
            Public m_dPoints As Decimal
            Public m_dBalance As Decimal
        End Class

        Public Class cEndTransResult
            Public m_bError As Boolean
            Public m_szError As String
        End Class

        Public Class cReverseTransactionResult
            Public m_bError As Boolean
            Public m_szError As String
        End Class

        ''' <summary>
        ''' Carries one host transaction from call to call. BeginTrans fills it. Later calls sign
        ''' with m_lTransNo and identify the customer with m_objIdentity. RedeemPoints, RedeemCash,
        ''' UseVoucher and UseAllVouchers replace m_objBalance with the host's newer balance, and
        ''' the voucher calls also add items to m_objBasket.
        ''' </summary>
        Public Class cBeginTransResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_lTransNo As Int64
            Public m_objIdentity As Identity
            Public m_objBasket As Basket
            Public m_objBalance As Balance
            Public m_dBasketTotal As Decimal ' Pre discount basket total
        End Class

        Public Class cRedeemCashResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_dVal As Decimal
            Public m_dNewBalance As Decimal
            Public m_szRRN As String
        End Class

        ''' <summary>
        ''' m_dVal is the host's total discount. m_iPointsBalance and m_dCashBalance come from the
        ''' points balance in the host's reply.
        ''' </summary>
        Public Class cRedeemPointsResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_iPointsUsed As Integer
            Public m_iPointsBalance As Integer
            Public m_dCashBalance As Decimal
            Public m_dVal As Double
            Public m_szRRN As String
        End Class

        ''' <summary>
        ''' Balance snapshot built by GetBalances. Points and PointsValue are derived from
        ''' AvailablePoints rather than stored.
        ''' </summary>
        Public Class cGetBalanceResult
            Private m_objavailablePoints As Points
            Private m_objavailableCoupons() As Voucher
            Private m_objAvailableEMoney As EMoney
            Private m_bError As Boolean = False
            Private m_szError As String = String.Empty
            Private m_szBopzyTagNo As String = String.Empty
            Private m_dConvFactor As Single
            Private m_szCardNo As String = String.Empty
            Private m_eIDType As cBopzyTag.IdentityType
            Private m_iMinorUnits As Int32
            Private m_dEMoneyBalance As Decimal
            Private m_bCardRegistered As Boolean
            Private m_bCancel As Boolean
            Public Property Canceled() As Boolean
                Get
                    Return m_bCancel
                End Get
                Set(ByVal val As Boolean)
                    m_bCancel = val
                End Set
            End Property

            Public Property MoneyBalance() As Decimal
                Get
                    Return m_dEMoneyBalance
                End Get
                Set(ByVal val As Decimal)
                    m_dEMoneyBalance = val
                End Set
            End Property

            Public Property MinorUnits() As Int32
                Get
                    Return m_iMinorUnits
                End Get
                Set(ByVal val As Int32)
                    m_iMinorUnits = val
                End Set
            End Property

            Public Property CardNo() As String
                Get
                    If m_szCardNo Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szCardNo
                    End If
                End Get
                Set(ByVal val As String)
                    m_szCardNo = val
                End Set
            End Property

            Public Property IDType() As cBopzyTag.IdentityType
                Get
                    Return m_eIDType
                End Get
                Set(ByVal val As cBopzyTag.IdentityType)
                    m_eIDType = val
                End Set
            End Property

            Public Property ConvFactor() As Single
                Get
                    Return m_dConvFactor
                End Get
                Set(ByVal val As Single)
                    m_dConvFactor = val
                End Set
            End Property

            Public Property BopzyTagNo() As String
                Get
                    ' Replaces Nothing with an empty string and stores it, so later reads also
                    ' return empty.
                    If m_szBopzyTagNo Is Nothing Then
                        m_szBopzyTagNo = String.Empty
                    End If
                    Return m_szBopzyTagNo
                End Get
                Set(ByVal val As String)
                    m_szBopzyTagNo = val
                End Set
            End Property

            ''' <summary>
            ''' The raw point count scaled by its minor unit; for example, Value 1500 with MinorUnit
            ''' 2 gives 15. Returns 0 when the host sent no points balance.
            ''' </summary>
            Public ReadOnly Property Points() As Decimal
                Get
                    Dim dPoints As Decimal
                    If m_objavailablePoints IsNot Nothing Then
                        dPoints = cBopzyTag.CalcVal(m_objavailablePoints.Value, m_objavailablePoints.MinorUnit)
                    End If
                    Return dPoints
                End Get
            End Property

            ''' <summary>
            ''' The money value of the points: Points times the conversion ratio, rounded down to
            ''' two places. For example, 1234 points at a ratio of 0.0125 give 15.425, which is
            ''' returned as 15.42. Returns 0 when there is no points balance.
            ''' </summary>
            Public ReadOnly Property PointsValue() As Decimal
                Get
                    Dim dPointsValue As Decimal = 0.0
                    Dim dConversionRatio As Double
                    If m_objavailablePoints IsNot Nothing Then
                        dPointsValue = cBopzyTag.CalcVal(m_objavailablePoints.Value, m_objavailablePoints.MinorUnit)
                        dConversionRatio = m_objavailablePoints.ConversionRatio
                        dPointsValue = EposDatabase.cUtilities.RoundDown(CDbl(dConversionRatio * Points), 2)
                    End If
                    Return dPointsValue
                End Get
            End Property

            Public Property IsError() As Boolean
                Get
                    Return m_bError
                End Get
                Set(ByVal val As Boolean)
                    m_bError = val
                End Set
            End Property

            Public Property ErrorText() As String
                Get
                    Return m_szError
                End Get
                Set(ByVal val As String)
                    m_szError = val
                End Set
            End Property

            Public Property AvailablePoints() As Points
                Get
                    Return m_objavailablePoints
                End Get
                Set(ByVal val As Points)
                    m_objavailablePoints = val
                End Set
            End Property

            Public Property AvailableCoupons() As Voucher()
                Get
                    Return m_objavailableCoupons
                End Get
                Set(ByVal val As Voucher())
                    m_objavailableCoupons = val
                End Set
            End Property

            Public Property CardRegistered() As Boolean
                Get
                    Return m_bCardRegistered
                End Get
                Set(ByVal val As Boolean)
                    m_bCardRegistered = val
                End Set
            End Property


            Public Property AvailableEMoney() As EMoney
                Get
                    Return m_objAvailableEMoney
                End Get
                Set(ByVal val As EMoney)
                    m_objAvailableEMoney = val
                End Set
            End Property

            ''' <summary>
            ''' Only the tag number is set here. Every other field keeps its default until
            ''' GetBalances fills it.
            ''' </summary>
            Public Sub New(ByVal szBopzyTagNo As String)
                m_szBopzyTagNo = szBopzyTagNo
            End Sub
        End Class

        ''' <summary>
        ''' Sent to the host as Identity.IdentityType. GetBalances forces Track2 (4) for any token
        ''' that contains "=".
        ''' </summary>
        Public Enum IdentityType As Short
            None = 0
            Pan = 1
            ShortPan = 2
            Track1 = 3
            Track2 = 4
            Track3 = 5
            QRCode = 6
            MobileNumber = 7
            Device = 8
        End Enum

        ''' <summary>
        ''' Deposits dVal of stored value against the open host transaction. The result's new
        ''' balance comes from the host's reply, and the opening balance is worked out from it. With
        ''' no proxy, the result is empty and has no error.
        ''' </summary>
        Public Function AddPrePay(ByVal objBeginTransResult As cBopzyTag.cBeginTransResult, ByVal dVal As Decimal) As cAddPrePayResult
            Dim objResult As New cAddPrePayResult
            If m_objBopzyService IsNot Nothing Then
                Dim objHostRes As BopzyHostResponse = Nothing
                Dim objAmount As New EMoney
                ' The amount is sent in minor units with two decimals, so 10.00 becomes 1000.
                objAmount.Value = MakeVal(dVal, 2)
                objAmount.MinorUnit = 2
                objAmount.CurrencyCodeSpecified = False
                Dim objResponse As EMoney
                Try
                    objResponse = m_objBopzyService.EMoneyDeposit(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objAmount, objHostRes)
                Catch ex As Exception
                    Call HandleException(ex)
                    objResult.m_bError = True
                    objResult.m_szError = ex.Message
                    objResponse = Nothing
                End Try
                If objResponse IsNot Nothing Then
                    objResult.m_dCash = dVal
                    objResult.m_dNewBalance = CalcVal(objResponse.Value, objResponse.MinorUnit)
                    ' The host does not report an opening balance; it is inferred. A new balance
                    ' of 25.50 after a 10.00 deposit gives 15.50.
                    objResult.m_dOpeningBalance = objResult.m_dNewBalance - dVal
                End If
            End If
            Return objResult
        End Function

        ''' <summary>
        ''' Spends iPointsUse points against the open host transaction, or gives them back when
        ''' bRefund is set. The points are scaled by the balance's minor unit and carry dValToUse as
        ''' their money value, using the balance's currency settings, so
        ''' objBeginTransResult.m_objBalance.PointsBalance and its ActualValue must be present. On
        ''' success the transaction's balance is replaced by the host's, and the result holds the
        ''' total discount, the new balances and the RRN.
        ''' </summary>
        Public Function RedeemPoints(ByVal objBeginTransResult As cBopzyTag.cBeginTransResult, ByVal iPointsUse As Integer, ByVal dValToUse As Double, ByVal dSpend As Double, ByVal dFactor As Double, ByVal bRefund As Boolean) As cRedeemPointsResult
            Dim objResult As New cRedeemPointsResult
            If m_objBopzyService IsNot Nothing Then
                Dim objHostRes As BopzyHostResponse = Nothing
                Dim objAmount As New EMoney
                Dim objPoints As New Points
                Dim objResponse As BopzyHostResult
                objAmount.Value = MakeVal(dSpend, 2)
                objAmount.MinorUnit = 2
                objAmount.CurrencyCodeSpecified = False
                objPoints.Value = MakeVal(iPointsUse, objBeginTransResult.m_objBalance.PointsBalance.MinorUnit)
                objPoints.MinorUnit = objBeginTransResult.m_objBalance.PointsBalance.MinorUnit
                objPoints.ConversionRatio = objBeginTransResult.m_objBalance.PointsBalance.ConversionRatio
                If bRefund = True Then
                    ' A refund sends a negative point count to RedeemPointsRefund.
                    objPoints.Value = objPoints.Value * -1
                End If
                objPoints.ActualValue = New EMoney
                objPoints.ActualValue.Value = MakeVal(dValToUse, objBeginTransResult.m_objBalance.PointsBalance.ActualValue.MinorUnit)
                objPoints.ActualValue.MinorUnit = objBeginTransResult.m_objBalance.PointsBalance.ActualValue.MinorUnit
                objPoints.ActualValue.CurrencyCodeSpecified = objBeginTransResult.m_objBalance.PointsBalance.ActualValue.CurrencyCodeSpecified
                objPoints.ActualValue.CurrencyCode = objBeginTransResult.m_objBalance.PointsBalance.ActualValue.CurrencyCode
                If bRefund = True Then
                    Try
                        objResponse = m_objBopzyService.RedeemPointsRefund(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objPoints, objHostRes)
                    Catch ex As Exception
                        Call HandleException(ex)
                        objResult.m_bError = True
                        objResult.m_szError = ex.Message
                        objResponse = Nothing
                    End Try
                Else
                    Try
                        objResponse = m_objBopzyService.RedeemPoints(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objAmount, objPoints, objHostRes)
                    Catch ex As Exception
                        Call HandleException(ex)
                        objResult.m_bError = True
                        objResult.m_szError = ex.Message
                        objResponse = Nothing
                    End Try
                End If

                If objResponse IsNot Nothing Then
                    If objResponse.Balance IsNot Nothing Then
                        objBeginTransResult.m_objBalance = objResponse.Balance ' Update balance
                    End If
                    ' The discount is scaled by the points minor unit of the balance stored just
                    ' above, which is the host's new balance when one was returned.
                    objResult.m_dVal = CalcVal(objResponse.TotalDiscount, objBeginTransResult.m_objBalance.PointsBalance.MinorUnit)
                    objResult.m_iPointsUsed = iPointsUse
                    If objResponse.Balance IsNot Nothing Then
                        ' Assigning the Decimal to an Integer rounds to the nearest whole point.
                        objResult.m_iPointsBalance = CalcVal(objResponse.Balance.PointsBalance.Value, objResponse.Balance.PointsBalance.MinorUnit)
                        objResult.m_dCashBalance = CalcVal(objResponse.Balance.PointsBalance.ActualValue.Value, objResponse.Balance.PointsBalance.ActualValue.MinorUnit)
                    End If
                    If objHostRes IsNot Nothing Then
                        objResult.m_szRRN = objHostRes.RRN
                    End If
                End If
            End If
            Return objResult
        End Function

        ''' <summary>
        ''' Takes dCashToUse from the customer's stored-value balance, or puts it back when bRefund
        ''' is set. The amount reported is not the amount requested; it is how far the host's
        ''' balance actually moved. Requires m_objBalance.EMoneyBalance from BeginTrans.
        ''' </summary>
        Public Function RedeemCash(ByVal objBeginTransResult As cBopzyTag.cBeginTransResult, ByVal dCashToUse As Double, ByVal dSpend As Double, ByVal bRefund As Boolean) As cRedeemCashResult
            Dim objResult As New cRedeemCashResult
            objResult.m_szError = String.Empty
            If m_objBopzyService IsNot Nothing Then
                Dim objHostRes As BopzyHostResponse = Nothing
                Dim objAmount As New EMoney
                Dim objResponse As BopzyHostResult
                objAmount.MinorUnit = 2
                objAmount.CurrencyCodeSpecified = False
                If bRefund = True Then
                    dCashToUse = dCashToUse * -1
                    objAmount.Value = MakeVal(dCashToUse, 2)
                Else
                    objAmount.Value = MakeVal(dCashToUse, 2)
                End If
                ' Captured before the call in raw minor units, so the change can be measured
                ' against the balance the host returns.
                Dim lOpeningBalance As Int64 = objBeginTransResult.m_objBalance.EMoneyBalance.Value
                Dim lBalanceDifference As Int64 = 0
                If bRefund = True Then
                    Try
                        objResponse = m_objBopzyService.EMoneyRedeemRefund(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objAmount, objHostRes)
                    Catch ex As Exception
                        Call HandleException(ex)
                        objResult.m_bError = True
                        objResult.m_szError = ex.Message
                        objResponse = Nothing
                    End Try
                Else
                    Try
                        objResponse = m_objBopzyService.EMoneyRedeem(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objAmount, objHostRes)
                    Catch ex As Exception
                        Call HandleException(ex)
                        objResult.m_bError = True
                        objResult.m_szError = ex.Message
                        objResponse = Nothing
                    End Try
                End If

                If objResponse IsNot Nothing Then
                    If objResponse.Balance IsNot Nothing Then
                        lBalanceDifference = objResponse.Balance.EMoneyBalance.Value
                        ' For example, an opening balance of 5000 and a new balance of 3750, with
                        ' minor unit 2, give 1250, that is 12.50. On a refund the balance rises,
                        ' so the difference is negative, and the sign flip below reports it as a
                        ' positive amount.
                        Dim lDifference As Int64 = lOpeningBalance - lBalanceDifference
                        objResult.m_dVal = CalcVal(lDifference, objResponse.Balance.EMoneyBalance.MinorUnit)
                        If bRefund = True Then
                            objResult.m_dVal = objResult.m_dVal * -1
                        End If
                    End If
                    If objResponse.Balance IsNot Nothing Then
                        objResult.m_dNewBalance = CalcVal(objResponse.Balance.EMoneyBalance.Value, objResponse.Balance.EMoneyBalance.MinorUnit)
                        objBeginTransResult.m_objBalance = objResponse.Balance ' Update balance
                    End If
                    If objHostRes IsNot Nothing Then
                        objResult.m_szRRN = objHostRes.RRN
                    End If
                End If
            End If
            Return objResult
        End Function

        ''' <summary>
        ''' Stops the poll loop and drops the service proxy. After this, most calls return empty
        ''' results until InitHost or GetBalances creates a new proxy. A second call does nothing
        ''' more, because the proxy is already Nothing.
        ''' </summary>
        Public Sub CloseHost()
            m_bRunning = False
            If m_objBopzyService IsNot Nothing Then
                m_objBopzyService.Dispose()
                m_objBopzyService = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Splits the host's receipt text into records. Each record starts with a two-digit length.
        ''' Record texts are joined into m_szText, and the words after "welcome" in any record
        ''' become m_szName. Null or empty input gives two empty strings.
        ''' </summary>
        Public Function ParseReceipt(ByVal receiptText As String) As cParseReceiptResult
            Dim intLen As Int32 = 0
            Dim message As String = String.Empty
            Dim szName As String = "welcome"
            Dim objResult As New cParseReceiptResult
            Dim iLoc As Int32
            objResult.m_szName = String.Empty
            objResult.m_szText = String.Empty
            If receiptText IsNot Nothing Then
                If receiptText.Length > 0 Then
                    ' A non-numeric length prefix, or a record shorter than its prefix, throws out
                    ' of the loop. Records already read are kept.
                    Try
                        ' Parsing stops once two characters or fewer remain, because a record
                        ' needs at least its prefix.
                        While receiptText.Length > 2
                            intLen = CInt(receiptText.Substring(0, 2))
                            ' The prefix counts the record's text plus one more character, which
                            ' is skipped. So "04abcX" yields "abc", and the next record starts
                            ' after the X.
                            message = receiptText.Substring(2, intLen - 1)
                            iLoc = message.ToLower.IndexOf(szName)
                            If iLoc > -1 Then
                                ' IndexOf is 0-based and Mid is 1-based, so adding the word's
                                ' length plus one lands on the character just after "welcome". For
                                ' "Welcome John" this gives " John", which is trimmed to "John". A
                                ' later matching record overwrites the name.
                                iLoc = iLoc + szName.Length + 1
                                objResult.m_szName = Mid(message, iLoc)
                                objResult.m_szName = Trim(objResult.m_szName)
                                objResult.m_szText += message & vbCrLf
                            Else
                                objResult.m_szText += message & vbCrLf
                            End If
                            Try
                                ' When the remaining text is shorter than the prefix claims,
                                ' Substring throws, and the rest of the text is dropped, which
                                ' ends the loop.
                                receiptText = receiptText.Substring(2 + intLen, receiptText.Length - 2 - intLen)
                            Catch ex As Exception
                                receiptText = String.Empty
                            End Try
                        End While
                    Catch ex As Exception

                    End Try
                End If
            End If
            ' All CR and LF characters are stripped, including the CRLF added after each record,
            ' so m_szText comes back as one continuous line.
            objResult.m_szText = objResult.m_szText.Replace(vbLf, "")
            objResult.m_szText = objResult.m_szText.Replace(vbCr, "")
            Return objResult
        End Function

        ''' <summary>
        ''' Posts the host's redeemed loyalty items to the local transaction as discount lines.
        ''' Product rewards (ItemType None) are matched to sale lines with the same code. Any other
        ''' reward type becomes one amount applied to every eligible line. Each reward gets an
        ''' adjustment number through GetAdjustmentNo and is written with one AddDiscount call
        ''' marked as coming from mobile.
        ''' </summary>
        Public Sub PortionDiscount(ByVal objJournal As CustomControl.CustomJournal, ByVal objTrans As EposDatabase.cTransaction, ByVal objResult As SoapApis.BopzyWebService2.BopzyHostResult, ByVal objBopzyCustomer As EposDatabase.cTransItem, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal szCurrencySymbolFormatted As String, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByVal eRewardType As EposDatabase.cTransItem.enumAdjustmentRewardType, ByVal szAppPath As String)
            Dim iItemDiscountTotal As Int32
            Dim iCouponDiscountTotal As Int32
            Dim y As Int32
            Dim objItem As EposDatabase.cTransItem
            Dim szTillMessage As String = String.Empty
            Dim m As Decimal
            Dim arrItems As New ArrayList
            Dim lLastAdjustmentNo As Int64 = 0
            Dim objResponse As cGetBopzyAdjustmentCodeResult
            Dim objAdjustments As New EposDatabase.cAdjustments
            If objResult IsNot Nothing Then
                Dim objItem2 As EposDatabase.cAdjustmentsItem
                Dim x2 As Int32
                Dim objCurrentTransItem As EposDatabase.cTransItem
                Dim objRedeemedItem As SoapApis.BopzyWebService2.LoyaltyItem
                ' arrItems and the till message are reset for each host item, so every reward
                ' produces its own AddDiscount call with its own list of lines.
                For Each objRedeemedItem In objResult.AllItems
                    szTillMessage = String.Empty
                    arrItems = New ArrayList
                    If objRedeemedItem.ItemType = ItemType.None Then
                        Dim iQty As Integer = 0
                        Dim szDesc2 As String = String.Empty
                        ' A free reward applies once for each DiscountQuantity unit, and a
                        ' percentage reward applies once. Any other type leaves iQty at 0, so no
                        ' lines are matched and no discount is posted.
                        Select Case objRedeemedItem.DiscountType
                            Case SoapApis.BopzyWebService2.DiscountType.Free
                                szDesc2 = "Free " & objRedeemedItem.Description
                                iQty = objRedeemedItem.DiscountQuantity
                            Case SoapApis.BopzyWebService2.DiscountType.DiscountPercentage
                                szDesc2 = "Disc " & objRedeemedItem.Description
                                iQty = 1
                        End Select

                        ' If the lookup returns Nothing, the number falls back to 9999. If it
                        ' returns an error, lLastAdjustmentNo keeps the value from the previous
                        ' item, or 0 for the first item.
                        objResponse = GetAdjustmentNo(objRedeemedItem.Code, szDesc2)
                        If objResponse IsNot Nothing Then
                            If objResponse.m_bError = False Then
                                lLastAdjustmentNo = objResponse.m_lAdjustmentNo
                            End If
                        Else
                            lLastAdjustmentNo = 9999
                        End If
                        objItem2 = objAdjustments.FindCache(lLastAdjustmentNo)
                        Dim bOnlyIfMoreThanPintPrice As Boolean = False
                        If objItem2 IsNot Nothing Then
                            bOnlyIfMoreThanPintPrice = objItem2.IgnoreInTaxCalculations
                        End If
                        If objRedeemedItem.DiscountType > SoapApis.BopzyWebService2.DiscountType.None Then
                            Dim bAdded As Boolean
                            Dim id As String = String.Empty
                            Dim dPrice As Decimal = 0.0
                            ' Each unit scans the transaction from its first line again and stops
                            ' at the first match. So one sale line can match several units, and it
                            ' then appears in arrItems once for each unit.
                            For x2 = 1 To iQty
                                If id.Length = 0 Then
                                    Dim objGuid As Guid = Guid.NewGuid
                                    id = objGuid.ToString
                                End If
                                bAdded = False
                                For Each objCurrentTransItem In objTrans.Transaction.Items.Items
                                    ' A line matches when it is not error-corrected, is an item
                                    ' line and has an Offset equal to the reward code.
                                    If objCurrentTransItem.ErrorCorrected = False AndAlso (objCurrentTransItem.Offset = objRedeemedItem.Code And objCurrentTransItem.LineType = EposDatabase.cTransItem.eLineTypes.eItem) Then
                                        ' Check its bigger than the free item price first
                                        Dim dFreeItemTotal As Double = 0
                                        Select Case objRedeemedItem.DiscountType
                                            Case SoapApis.BopzyWebService2.DiscountType.Free
                                                dFreeItemTotal = objRedeemedItem.Price / 100
                                            Case SoapApis.BopzyWebService2.DiscountType.DiscountPercentage
                                                dFreeItemTotal = objRedeemedItem.DiscountValue / 100
                                        End Select
                                        ' A line is used only if its adjusted value covers the
                                        ' reward. For example, a free item priced 350 needs a line
                                        ' worth at least 3.50.
                                        If CDbl(objCurrentTransItem.AdjustedValue(True)) >= dFreeItemTotal Then
                                            Select Case objRedeemedItem.DiscountType
                                                Case SoapApis.BopzyWebService2.DiscountType.Free
                                                    ' Prices arrive in minor units, so 350 becomes a
                                                    ' discount of -3.50, and two free units add up to a
                                                    ' dPrice of -7.00.
                                                    m = objRedeemedItem.Price / 100
                                                    m = m * -1
                                                    dPrice += m
                                                    arrItems.Add(objCurrentTransItem)
                                                    iItemDiscountTotal += objRedeemedItem.Price

                                                Case SoapApis.BopzyWebService2.DiscountType.DiscountPercentage
                                                    m = objRedeemedItem.DiscountValue / 100
                                                    m = m * -1
                                                    dPrice += m
                                                    arrItems.Add(objCurrentTransItem)
                                                    iItemDiscountTotal += objRedeemedItem.DiscountValue
                                            End Select
                                            bAdded = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next
                            ' id is set on the first unit before any matching, so one AddDiscount
                            ' is posted whenever iQty is at least 1, even if no line matched and
                            ' dPrice is still 0.
                            If id.Length > 0 Then
                                objTrans.AddDiscount(objJournal, objCurrentClerk, lLastAdjustmentNo, szDesc2, dPrice, gblOptions.cThisECR, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, arrItems, gblOptions.cThisECR.EcrLocation, EposDatabase.cTransItem.eAddSource.fromMobile, szCurrencySymbolFormatted, , , , eRewardType, , szAppPath, "PortionDiscount")
                            End If

                        End If
                    Else
                        ' Coupon-type reward: DiscountValue, in minor units, becomes one negative
                        ' amount, so 250 gives -2.50. The adjustment number is resolved here with
                        ' the same fallbacks as above.
                        If objRedeemedItem.DiscountType > SoapApis.BopzyWebService2.DiscountType.None Then
                            Dim id As String = String.Empty
                            If id.Length = 0 Then
                                Dim objGuid As Guid = Guid.NewGuid
                                id = objGuid.ToString
                                objResponse = GetAdjustmentNo(objRedeemedItem.Code, objRedeemedItem.Description)
                                If objResponse IsNot Nothing Then
                                    If objResponse.m_bError = False Then
                                        lLastAdjustmentNo = objResponse.m_lAdjustmentNo
                                    End If
                                Else
                                    lLastAdjustmentNo = 9999
                                End If
                                objItem2 = objAdjustments.FindCache(lLastAdjustmentNo)
                                Dim bOnlyIfMoreThanPintPrice As Boolean = False
                                If objItem2 IsNot Nothing Then
                                    bOnlyIfMoreThanPintPrice = objItem2.IgnoreInTaxCalculations
                                End If
                            End If
                            Dim dPercent As Double = 0
                            dPercent = objRedeemedItem.DiscountValue / 100
                            m = dPercent * -1
                            Dim dLineTotal As Decimal = 0.0
                            Dim dLineCost As Decimal = 0.0
                            Dim dItemPercent As Decimal = 0.0
                            Dim dMinus As Decimal = 0.0
                            dMinus = m
                            Dim arrClearedItems As New ArrayList
                            ' Every item line that is not error-corrected and has a non-zero
                            ' adjusted value is eligible. dLineTotal is the sum of their adjusted
                            ' values.
                            For Each objCurrentTransItem In objTrans.Transaction.Items.Items
                                If objCurrentTransItem.ErrorCorrected = False AndAlso objCurrentTransItem.LineType = EposDatabase.cTransItem.eLineTypes.eItem AndAlso objCurrentTransItem.AdjustedValue(True) <> 0 Then
                                    dLineTotal += objCurrentTransItem.AdjustedValue(True)
                                    arrClearedItems.Add(objCurrentTransItem)
                                End If
                            Next
                            ' Every eligible line goes into arrItems. When dLineTotal is 0, none
                            ' do, and the coupon is posted with an empty item list.
                            If dLineTotal <> 0 Then
                                For y = 0 To arrClearedItems.Count - 1
                                    objItem = arrClearedItems(y)
                                    If y = arrClearedItems.Count - 1 Then
                                        arrItems.Add(objItem)
                                        dMinus = 0
                                    Else
                                        If dLineTotal <> 0 Then
                                            dItemPercent = m / dLineTotal
                                        Else
                                            dItemPercent = 0
                                        End If
                                        dLineCost = dItemPercent * objItem.AdjustedValue(True)
                                        dLineCost = Math.Round(dLineCost, 2)
                                        arrItems.Add(objItem)
                                        dMinus -= dLineCost
                                    End If
                                Next
                            End If
                            ' The whole coupon amount is posted once with the description "COUPON:
                            ' " plus the code. iCouponDiscountTotal keeps the running sum in minor
                            ' units.
                            objTrans.AddDiscount(objJournal, objCurrentClerk, lLastAdjustmentNo, String.Concat("COUPON: ", objRedeemedItem.Code), m, gblOptions.cThisECR, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, arrItems, gblOptions.cThisECR.EcrLocation, EposDatabase.cTransItem.eAddSource.fromMobile, szCurrencySymbolFormatted, , , , , , szAppPath, "PortionDiscount")
                            iCouponDiscountTotal += objRedeemedItem.DiscountValue
                        End If
                    End If
                Next
                Dim iPercentTotal As Int32 = objResult.SuppliedAmount - objResult.DiscountedAmount
                Dim iRealTotal As Int32 = iCouponDiscountTotal + iItemDiscountTotal
            End If
        End Sub

        ''' <summary>
        ''' Appends a new item to the basket and returns it, creating the basket when the caller
        ''' passes Nothing (ByRef, so the caller's variable is updated). The returned reference lets
        ''' callers remove exactly this item later.
        ''' </summary>
        Public Function AddBasketItem(ByVal szCode As String, ByVal szDesc As String, ByVal szGroup As String, ByVal eItemType As ItemType, ByVal iPrice As Integer, ByVal iQty As Integer, ByRef arrBasket As Basket) As Item
            Dim objItem As New Item
            If arrBasket Is Nothing Then
                arrBasket = New Basket
            End If
            Dim iCurrentCount As Int32 = 0
            If arrBasket.Items IsNot Nothing Then
                If arrBasket.Items.Length = 0 Then
                    iCurrentCount = 0
                Else
                    iCurrentCount = arrBasket.Items.Length
                End If
            Else
                iCurrentCount = 0
            End If
            If iCurrentCount = 0 Then
                ' A missing or empty array gets one slot. Otherwise ReDim Preserve grows it by
                ' one, so three items become four, with the new item at index 3.
                ReDim arrBasket.Items(iCurrentCount)
            Else
                ReDim Preserve arrBasket.Items(iCurrentCount)
            End If
            objItem.Code = szCode
            objItem.Description = szDesc
            objItem.Group = szGroup
            objItem.ItemType = eItemType
            objItem.Price = iPrice
            objItem.Quantity = iQty
            arrBasket.Items(iCurrentCount) = objItem
            Return objItem
        End Function

        ''' <summary>
        ''' Drops the final entry, which is where AddBasketItem put the most recent item. Three
        ''' items shrink to two, and removing the only item sets Items to Nothing rather than to an
        ''' empty array. A basket passed in must have Items set.
        ''' </summary>
        Public Sub RemoveLastBasketItem(ByRef arrBasket As Basket)
            If arrBasket IsNot Nothing Then
                Dim iNewCount As Int32 = 0
                If arrBasket.Items.Length > 0 Then
                    iNewCount = arrBasket.Items.Length - 1
                    If iNewCount > 0 Then
                        ReDim Preserve arrBasket.Items(iNewCount - 1)
                    Else
                        arrBasket.Items = Nothing
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the basket without any entry that is the same object as objItem (a reference
        ''' test, not a value test) and replaces the caller's basket with the new one. If nothing is
        ''' left, the new basket's Items stays Nothing. Items must not be Nothing.
        ''' </summary>
        Public Sub RemoveBasketItem(ByVal objItem As Item, ByRef arrBasket As Basket)
            If arrBasket IsNot Nothing Then
                Dim arrNewBasket As New Basket
                Dim x As Integer = 0
                For Each objBasketItem As Item In arrBasket.Items
                    If objBasketItem IsNot objItem Then
                        If x = 0 Then
                            ReDim arrNewBasket.Items(x)
                        Else
                            ReDim Preserve arrNewBasket.Items(x)
                        End If
                        arrNewBasket.Items(x) = objBasketItem
                        x += 1
                    End If
                Next
                arrBasket = arrNewBasket
            End If
        End Sub

        ''' <summary>
        ''' Awards points for a sale, or takes points back for a refund, on the open host
        ''' transaction. It does nothing unless InitHost found loyalty enabled and BeginTrans built
        ''' a basket with items. On a reply, it fills the balance, the loyalty items, the points
        ''' earned, the parsed receipt text and name, and appends product offer descriptions to the
        ''' receipt text.
        ''' </summary>
        Public Function EarnLoyalty(ByVal objBeginTransResult As cBopzyTag.cBeginTransResult, ByVal bRefund As Boolean, ByRef objTrans As EposDatabase.cTransaction) As cEarnLoyaltyResult
            Dim objResult As New cEarnLoyaltyResult
            objResult.m_szError = String.Empty
            objResult.m_szReceiptText = String.Empty
            objResult.m_szName = String.Empty
            If LoyaltyEnabled AndAlso m_objBopzyService IsNot Nothing Then
                Dim objHostRes As BopzyHostResponse = Nothing
                Dim objHostResult As BopzyHostResult = Nothing
                Dim iFinalRewardValue As Int32 = 0
                If objBeginTransResult.m_objBasket IsNot Nothing AndAlso objBeginTransResult.m_objBasket.Items IsNot Nothing Then
                    If bRefund = False Then
                        Try
                            objHostResult = m_objBopzyService.EarnReward(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objBeginTransResult.m_objBasket, objHostRes)
                        Catch ex As Exception
                            Call HandleException(ex)
                            objResult.m_bError = True
                            objResult.m_szError = ex.Message
                            objHostResult = Nothing
                        End Try
                    Else
                        Dim objPoints As New Points
                        ' First calculate the reward positive amount from the transaction data. Note the signs will be wrong and the refunds will take off points so we must reverse the sign
                        iFinalRewardValue = objTrans.SaleTotal(False, False) * -1 * m_lPointsPerCurrency
                        Dim iBalancePoints As Int32 = 0
                        If objBeginTransResult.m_objBalance IsNot Nothing Then
                            If objBeginTransResult.m_objBalance.PointsBalance IsNot Nothing Then
                                iBalancePoints = CalcVal(objBeginTransResult.m_objBalance.PointsBalance.Value, objBeginTransResult.m_objBalance.PointsBalance.MinorUnit)
                            End If
                        End If
                        ' The points taken back are capped at the points held. A refund total of
                        ' -12.00 at 10 points per unit asks for 120, but a balance of 80 limits it
                        ' to 80. With no balance the cap is 0.
                        If iFinalRewardValue > iBalancePoints Then
                            iFinalRewardValue = iBalancePoints
                        End If
                        ' When nothing is to be taken back, an empty Points object is sent, so
                        ' this block never reads a balance that is missing.
                        If iFinalRewardValue > 0 Then
                            objPoints.Value = MakeVal(iFinalRewardValue, objBeginTransResult.m_objBalance.PointsBalance.MinorUnit)
                            objPoints.MinorUnit = objBeginTransResult.m_objBalance.PointsBalance.MinorUnit
                            objPoints.ConversionRatio = objBeginTransResult.m_objBalance.PointsBalance.ConversionRatio
                        End If
                        Try
                            objHostResult = m_objBopzyService.EarnRewardRefund(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objPoints, objHostRes)
                        Catch ex As Exception
                            Call HandleException(ex)
                            objResult.m_bError = True
                            objResult.m_szError = ex.Message
                            objHostResult = Nothing
                        End Try
                    End If

                    If objHostResult IsNot Nothing Then
                        ' A reply clears any earlier error flag. Points earned are scaled by their
                        ' minor unit.
                        objResult.m_bError = False
                        objResult.m_objBalance = objHostResult.Balance
                        objResult.m_arrAllItems = objHostResult.AllItems
                        objResult.m_objResult = objHostResult
                        If objHostResult.PointsEarned IsNot Nothing Then
                            objResult.m_lPointsEarned = CalcVal(objHostResult.PointsEarned.Value, objHostResult.PointsEarned.MinorUnit)
                            If bRefund = False Then
                                Try
                                    ' Points per currency unit for the sale: 250 points on a 25.00
                                    ' basket gives 10. The assignment to Int32 rounds, and an
                                    ' empty basket total is skipped.
                                    If objBeginTransResult.m_dBasketTotal > 0 Then
                                        objResult.m_iPointsPerPound = objResult.m_lPointsEarned / objBeginTransResult.m_dBasketTotal
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        Else
                            ' When the host reports no points on a refund, the amount that was
                            ' requested is reported as a negative earning.
                            If bRefund = True Then
                                objResult.m_lPointsEarned = iFinalRewardValue * -1
                            End If
                        End If
                        Dim objParsedResult As cParseReceiptResult = ParseReceipt(objHostResult.ReceiptText)
                        objResult.m_szReceiptText = objParsedResult.m_szText
                        objResult.m_szName = objParsedResult.m_szName
                        If objHostResult.Balance IsNot Nothing Then
                            If objHostResult.Balance.ProductOffers IsNot Nothing Then
                                If objHostResult.Balance.ProductOffers.Product IsNot Nothing Then
                                    ' Each product offer description is appended after a "~", so
                                    ' callers can separate the offers from the receipt text.
                                    For Each objCarrot As Product In objHostResult.Balance.ProductOffers.Product
                                        objResult.m_szReceiptText += "~" & objCarrot.Description
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return objResult
        End Function

        ''' <summary>
        ''' Converts a host integer amount to a decimal by dividing by ten to the power of
        ''' iMinorUnits. Zero or negative minor units return the value unscaled.
        ''' </summary>
        Public Shared Function CalcVal(ByVal iVal As Int32, ByVal iMinorUnits As Int32) As Decimal
            Dim lBase As Int32 = 0
            Dim dRes As New Decimal
            If iMinorUnits > 0 Then
                Dim szBase As String = "1"
                ' PadRight builds "1" followed by iMinorUnits zeros, so 2 gives "100" and 1234
                ' becomes 12.34.
                szBase = szBase.PadRight(iMinorUnits + 1, "0"c)
                Try
                    lBase = CInt(Val(szBase))
                Catch ex As Exception

                End Try
                dRes = iVal / lBase
            Else
                dRes = iVal
            End If
            Return dRes
        End Function

        ''' <summary>
        ''' The reverse of CalcVal: 12.34 with 2 minor units gives 1234. The Double product is
        ''' converted to Int32 when assigned, which rounds halves to the nearest even number and
        ''' throws if the value does not fit.
        ''' </summary>
        Public Shared Function MakeVal(ByVal dVal As Double, ByVal iMinorUnits As Int32) As Int32
            Dim lBase As Int32 = 0
            Dim iRes As Int32 = 0
            If iMinorUnits > 0 Then
                Dim szBase As String = "1"
                szBase = szBase.PadRight(iMinorUnits + 1, "0"c)
                Try
                    lBase = CInt(Val(szBase))
                Catch ex As Exception

                End Try
                iRes = dVal * lBase
            Else
                iRes = dVal
            End If
            Return iRes
        End Function

        ''' <summary>
        ''' Result of UseAllVouchers. m_arrRewardItems holds the host's loyalty items when the
        ''' redemption succeeded.
        ''' </summary>
        Public Class cUseAllVouchersRecult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_arrRewardItems As New ArrayList
            Public m_objResult As BopzyHostResult
        End Class

        ''' <summary>
        ''' Redeems every voucher on the customer's balance in one host call by adding each voucher
        ''' to the transaction basket as a quantity-1 item. On success the balance is refreshed and
        ''' the host's loyalty items are returned. On failure the voucher items are taken back out
        ''' of the basket. Refunds do nothing and return a result with no error.
        ''' </summary>
        Public Function UseAllVouchers(ByVal objBeginTransResult As cBopzyTag.cBeginTransResult, ByVal bRefund As Boolean) As cUseAllVouchersRecult
            Dim objResult As New cUseAllVouchersRecult
            objResult.m_szError = String.Empty
            If m_objBopzyService IsNot Nothing Then
                If bRefund = False Then
                    ' AvailableVouchers must not be Nothing, because its Length is read directly.
                    If objBeginTransResult.m_objBalance.AvailableVouchers.Length > 0 Then
                        Dim arrItems As New ArrayList
                        For Each objBopzyVoucher As Voucher In objBeginTransResult.m_objBalance.AvailableVouchers
                            Dim objMyItem As Item = AddBasketItem(objBopzyVoucher.Code, objBopzyVoucher.Description, objBopzyVoucher.Group, objBopzyVoucher.ItemType, objBopzyVoucher.Price, 1, objBeginTransResult.m_objBasket)
                            arrItems.Add(objMyItem)
                        Next

                        Dim objHostRes As BopzyHostResponse = Nothing
                        ' An empty Points object is sent along with the basket, which now holds
                        ' the vouchers.
                        Dim objPointsToUse As New Points

                        Try
                            objResult.m_objResult = m_objBopzyService.RedeemReward(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objBeginTransResult.m_objBasket, objPointsToUse, objHostRes)
                        Catch ex As Exception
                            Call HandleException(ex)
                            objResult.m_bError = True
                            objResult.m_szError = ex.Message
                            objResult.m_objResult = Nothing
                        End Try

                        If objResult.m_objResult IsNot Nothing Then
                            If objResult.m_objResult.Balance IsNot Nothing Then
                                ' The balance is replaced only when the host returned one. The
                                ' loyalty items are copied out so the caller can post them.
                                objBeginTransResult.m_objBalance = objResult.m_objResult.Balance ' Update balance
                            End If
                            If objResult.m_objResult.AllItems IsNot Nothing Then
                                Dim objRedeemedItem As LoyaltyItem
                                For Each objRedeemedItem In objResult.m_objResult.AllItems
                                    objResult.m_arrRewardItems.Add(objRedeemedItem)
                                Next
                            End If
                        Else
                            ' On failure the basket is rebuilt without the voucher items added
                            ' above, matched by reference, and every other item stays in place. If
                            ' the basket held only vouchers, Items ends up Nothing.
                            Dim arrNewItems As New Basket
                            Dim iNewCount As Int32 = 0
                            Dim objExistingItem As Item
                            Dim bFound As Boolean
                            For Each objExistingItem In objBeginTransResult.m_objBasket.Items
                                bFound = False
                                For Each objNewItem As Item In arrItems
                                    If objNewItem Is objExistingItem Then
                                        bFound = True
                                    End If
                                Next
                                If bFound = False Then
                                    If iNewCount = 0 Then
                                        ReDim arrNewItems.Items(iNewCount)
                                    Else
                                        ReDim Preserve arrNewItems.Items(iNewCount)
                                    End If
                                    arrNewItems.Items(iNewCount) = objExistingItem
                                    iNewCount += 1
                                End If
                            Next
                            objBeginTransResult.m_objBasket = arrNewItems

                        End If
                    End If
                End If
            End If
            Return objResult
        End Function

        ''' <summary>
        ''' Adds one voucher to the transaction basket and asks the host to redeem the basket
        ''' against the current points balance. The voucher item stays only when the host reports a
        ''' non-zero total discount. After an exception or a zero discount it is removed with
        ''' RemoveLastBasketItem, which works because AddBasketItem added it last. No error is
        ''' returned to the caller.
        ''' </summary>
        Public Sub UseVoucher(ByVal objBeginTransResult As cBopzyTag.cBeginTransResult, ByVal objBopzyVoucher As Voucher)
            If m_objBopzyService IsNot Nothing Then
                Dim objMyItem As Item = AddBasketItem(objBopzyVoucher.Code, objBopzyVoucher.Description, objBopzyVoucher.Group, objBopzyVoucher.ItemType, objBopzyVoucher.Price, 1, objBeginTransResult.m_objBasket)
                Dim objHostRes As BopzyHostResponse = Nothing
                Dim objResult As BopzyHostResult
                Try
                    objResult = m_objBopzyService.RedeemReward(CreateSignedTerminalIdentifier(objBeginTransResult.m_lTransNo), objBeginTransResult.m_objIdentity, objBeginTransResult.m_objBasket, objBeginTransResult.m_objBalance.PointsBalance, objHostRes)
                Catch ex As Exception
                    Call HandleException(ex)
                    objResult = Nothing
                End Try
                Dim bRemoveItem As Boolean = True
                If objResult IsNot Nothing Then
                    If objResult.Balance IsNot Nothing Then
                        objBeginTransResult.m_objBalance = objResult.Balance ' Update balance
                    End If
                    If objResult.TotalDiscount <> 0 Then
                        bRemoveItem = False
                    End If
                End If
                If bRemoveItem = True Then
                    RemoveLastBasketItem(objBeginTransResult.m_objBasket)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the host basket from the transaction's item lines, adds up their subtotal, and
        ''' forms a text key from total quantity, subtotal and time sold.
        ''' </summary>
        Private Function MakePurchases(ByVal objTrans As EposDatabase.cTransaction) As cMakePurchasesResult
            Dim objResult As New cMakePurchasesResult
            objResult.m_arrPurchases = New Basket
            Dim iQty As Integer = 0
            Dim szKey As String = String.Empty
            Dim iCounter As Int32 = 0
            Dim objBopzyItem As Item
            For Each objItem As EposDatabase.cTransItem In objTrans.TransItems.Items
                ' Only debit item lines that are not error-corrected are sent. Credits, error
                ' corrections and non-item lines are skipped.
                If objItem.ErrorCorrected = False AndAlso objItem.LineType = EposDatabase.cTransItem.eLineTypes.eItem AndAlso objItem.CreditType = EposDatabase.cTransItem.eCreditType.Debit Then
                    objBopzyItem = New Item
                    objBopzyItem.Description = objItem.Description
                    ' Unit price in minor units, so 2.50 becomes 250.
                    objBopzyItem.Price = CInt(objItem.ItemPrice * 100)
                    objBopzyItem.Code = objItem.Offset
                    objBopzyItem.Quantity = objItem.Quantity
                    objBopzyItem.Group = objItem.SalesGroup
                    objBopzyItem.ItemType = ItemType.None
                    If iCounter = 0 Then
                        ReDim objResult.m_arrPurchases.Items(iCounter)
                    Else
                        ReDim Preserve objResult.m_arrPurchases.Items(iCounter)
                    End If
                    objResult.m_arrPurchases.Items(iCounter) = objBopzyItem
                    objResult.m_dSubTotal += objItem.TotalValue
                    iQty += CInt(objItem.Quantity)
                    szKey = objItem.TimeSold
                    iCounter += 1
                End If
            Next
            ' The key joins total quantity, subtotal and the TimeSold of the last counted line
            ' with commas. Lines with quantities 1 and 2 give a key that starts with "3,".
            objResult.m_szKey = iQty & "," & objResult.m_dSubTotal & "," & szKey
            Return objResult
        End Function

        ''' <summary>
        ''' Closes the open host transaction and passes lDiscAmount. The proxy is not checked for
        ''' Nothing. After CloseHost the call throws inside the Try and comes back as an error
        ''' result.
        ''' </summary>
        Public Function EndTrans(ByVal objBeginRes As cBopzyTag.cBeginTransResult, ByVal lDiscAmount As Int64) As cEndTransResult
            Dim objResult As New cEndTransResult
            objResult.m_szError = String.Empty
            Try
                m_objBopzyService.EndTransaction(CreateSignedTerminalIdentifier(objBeginRes.m_lTransNo), 0, True, lDiscAmount, True)
                objResult.m_bError = False
            Catch ex As Exception
                Call HandleException(ex)
                objResult.m_szError = ex.Message
                objResult.m_bError = True
            End Try
            Return objResult
        End Function

        ''' <summary>
        ''' Asks the host to reverse transaction lTransNo, which is passed as an argument. The
        ''' signed identity itself carries no transaction id. The journal's current message is saved
        ''' first and written back before returning, on success or failure. The host's responses are
        ''' not examined, so success means only that no exception was thrown.
        ''' </summary>
        Public Function ReverseTransaction(ByVal objJournal As CustomControl.CustomJournal, ByVal lTransNo As Int64, ByRef objTrans As EposDatabase.cTransaction) As cReverseTransactionResult
            Dim objResult As New cReverseTransactionResult
            Dim szMessage As String
            szMessage = objJournal.Message(False)
            objResult.m_szError = String.Empty
            If m_objBopzyService IsNot Nothing Then
                Dim arrHostResponses() As BopzyHostResponse
                Try
                    arrHostResponses = m_objBopzyService.ReverseTransaction(Me.CreateSignedTerminalIdentifier(0), lTransNo, True)
                Catch ex As Exception
                    Call HandleException(ex)
                    objResult.m_szError = ex.Message
                    objResult.m_bError = True
                    arrHostResponses = Nothing
                    objJournal.Message(False) = "* Reversing Loyalty FAIL *"
                End Try
            End If
            objJournal.Message(False) = szMessage
            Return objResult
        End Function

        ''' <summary>
        ''' Opens a host transaction for the customer on objBopzyCustomer, using the sale's items.
        ''' It returns the host transaction id, the customer's balance, the basket that was sent and
        ''' its pre-discount subtotal, ready for the later calls. Without a proxy or a customer
        ''' line, the result is empty and has no error.
        ''' </summary>
        Public Function BeginTrans(ByVal objBopzyCustomer As EposDatabase.cTransItem, ByVal objTransaction As EposDatabase.cTransaction) As cBeginTransResult
            Dim objResult As New cBeginTransResult
            objResult.m_szError = String.Empty
            If m_objBopzyService IsNot Nothing AndAlso objBopzyCustomer IsNot Nothing Then
                objResult.m_objIdentity = New Identity
                ' The customer line's Offset supplies the identity type, and CardNoUsed supplies
                ' the token.
                objResult.m_objIdentity.IdentityType = objBopzyCustomer.Offset
                objResult.m_objIdentity.Token = objBopzyCustomer.CardNoUsed
                Dim objResponse As BopzyHostResult
                Dim objMakePurchasesResult As cMakePurchasesResult = MakePurchases(objTransaction)
                If objMakePurchasesResult.m_arrPurchases IsNot Nothing Then
                    Try
                        ' Signed with 0 because the host has not assigned a transaction yet. The
                        ' TransactionId in the reply signs every later call on this sale.
                        objResponse = m_objBopzyService.BeginTransaction(CreateSignedTerminalIdentifier(0), objResult.m_objIdentity, objMakePurchasesResult.m_arrPurchases)
                    Catch ex As Exception
                        Call HandleException(ex)
                        objResult.m_szError = ex.Message
                        objResult.m_bError = True
                        objResponse = Nothing
                    End Try
                    If objResponse IsNot Nothing Then
                        objResult.m_lTransNo = objResponse.TransactionId
                        objResult.m_objBasket = objMakePurchasesResult.m_arrPurchases
                        objResult.m_objBalance = objResponse.Balance
                        ' The pre-discount subtotal that EarnLoyalty later uses for points per
                        ' pound.
                        objResult.m_dBasketTotal = objMakePurchasesResult.m_dSubTotal
                    End If
                Else
                    objResult.m_bError = True
                    objResult.m_szError = "No Items"
                End If

            End If
            Return objResult
        End Function

        ''' <summary>
        ''' Looks up a card's balance outside any transaction and returns points, vouchers, stored
        ''' value and registration status. A successful reply also marks the link online. An
        ''' exception is returned as ErrorText, with IsError set.
        ''' </summary>
        Public Function GetBalances(ByVal szCardNo As String, ByVal eIDType As cBopzyTag.IdentityType) As cGetBalanceResult
            Dim sResult As New cGetBalanceResult(szCardNo)
            If m_objBopzyService Is Nothing Then
                ' Creates a proxy on demand if none exists. A proxy created here has not had
                ' InitHost's URL and timeout applied.
                m_objBopzyService = New SoapApis.SoapApis.cBopzySoapRequests
            End If
            Dim objIDentity As New Identity
            Dim objBasket As New Basket
            Dim objResult As New BopzyHostResult
            Dim objHostRes As BopzyHostResponse = Nothing
            Dim szBopzyTagNo As String = String.Empty
            objIDentity.IdentityType = eIDType
            objIDentity.Token = szCardNo
            ' A token that contains "=" is treated as track data and sent as Track2 (4), whatever
            ' eIDType says. szCardNo must not be Nothing.
            If szCardNo.IndexOf("=") > -1 Then
                objIDentity.IdentityType = 4
            End If
            Dim objBalance As Balance
            sResult.CardNo = objIDentity.Token
            sResult.IDType = objIDentity.IdentityType

            Try
                objBalance = m_objBopzyService.Balance(CreateSignedTerminalIdentifier(0), objIDentity, objHostRes)
            Catch ex As Exception
                Call HandleException(ex)
                sResult.ErrorText = ex.Message
                sResult.IsError = True
                objBalance = Nothing
            End Try

            ' Any reply proves the link works, so an offline state is cleared and
            ' ServiceBackOnline is raised without waiting for the poll thread.
            If objBalance IsNot Nothing Then
                ' Deal with balance
                Call HandleInternetOnline()
                If objBalance.PointsBalance IsNot Nothing Then
                    sResult.MinorUnits = objBalance.PointsBalance.MinorUnit
                    sResult.AvailablePoints = objBalance.PointsBalance
                    sResult.ConvFactor = sResult.AvailablePoints.ConversionRatio
                End If
                sResult.AvailableCoupons = objBalance.AvailableVouchers
                sResult.AvailableEMoney = objBalance.EMoneyBalance
                sResult.CardRegistered = objBalance.CardRegistered
                If objBalance.EMoneyBalance IsNot Nothing Then
                    ' The stored-value balance scaled by its minor unit, so 2550 with 2 gives
                    ' 25.50.
                    sResult.MoneyBalance = CalcVal(objBalance.EMoneyBalance.Value, objBalance.EMoneyBalance.MinorUnit)
                End If
            End If

            Return sResult
        End Function

        ''' <summary>
        ''' Raises ServiceBackOnline only when the state changes from offline to online, so repeated
        ''' successes raise it once. It is called both from GetBalances and from the poll thread.
        ''' </summary>
        Private Sub HandleInternetOnline()
            If m_bInternetOnline = False Then
                m_bInternetOnline = True
                RaiseEvent ServiceBackOnline(Me, New EventArgs())
            End If
        End Sub

        ''' <summary>
        ''' Builds the signed identity attached to every service call. A new SATN is taken, the
        ''' time, MID, TID and SATN are hashed, and that hash plus the shared secret is hashed again
        ''' to form the signature. The transaction id is marked as specified only when it is above
        ''' 0.
        ''' </summary>
        Private Function CreateSignedTerminalIdentifier(ByVal lTransactionID As Int64) As SignedTerminalIdentity
            Dim sTIText As New System.Text.StringBuilder()
            Dim dtNow As DateTime = DateTime.UtcNow
            Dim objSig As New SignedTerminalIdentity
            ' Every call consumes the next SATN, including calls whose request later fails.
            m_objLocalTerminalIdentity.SATN = m_rstControl.NextNumber(EposDatabase.cControl.ControlTypes.SATN)
            ' The hashed text is UTC time to the second, MID, TID and the SATN padded to 12
            ' digits, joined by dots. SATN 42 becomes 000000000042.
            sTIText.Append(dtNow.ToString("yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture))
            sTIText.Append(".")
            sTIText.Append(m_objLocalTerminalIdentity.MID)
            sTIText.Append(".")
            sTIText.Append(m_objLocalTerminalIdentity.TID)
            sTIText.Append(".")
            sTIText.Append(m_objLocalTerminalIdentity.SATN.ToString().PadLeft(12, "0"c))

            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(sTIText.ToString())
            Dim objSha1 As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
            ' Signature = SHA-1 over the uppercase hex SHA-1 of that text, a dot and the shared
            ' secret, again written as uppercase hex. TimeStamp is the same instant that was
            ' hashed.
            Dim hash As Byte() = objSha1.ComputeHash(bytes)

            sTIText = New System.Text.StringBuilder()
            sTIText.Append(byteArrayToHexString(hash))
            sTIText.Append(".")
            sTIText.Append(m_szSharedSecret)
            objSig.TerminalIdentity = m_objLocalTerminalIdentity
            objSig.TimeStamp = dtNow
            objSig.Signature = byteArrayToHexString(objSha1.ComputeHash(System.Text.Encoding.UTF8.GetBytes(sTIText.ToString())))
            objSig.TerminalIdentity.TransactionId = lTransactionID
            ' Calls signed with 0 mark the id as not specified, so it is left out of those
            ' requests.
            If lTransactionID > 0 Then
                objSig.TerminalIdentity.TransactionIdSpecified = True
            Else
                objSig.TerminalIdentity.TransactionIdSpecified = False
            End If
            Return objSig
        End Function

        ''' <summary>
        ''' Writes two uppercase hex digits per byte, so byte 10 gives "0A" and a 20-byte SHA-1 hash
        ''' becomes 40 characters.
        ''' </summary>
        Private Function byteArrayToHexString(ByVal b As Byte()) As String
            Dim sb As New System.Text.StringBuilder()
            For i As Integer = 0 To b.Length - 1
                sb.Append(b(i).ToString("X2"))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' In seconds. InitHost multiplies it by 1000 for the proxy's millisecond Timeout, so 30
        ''' becomes 30000.
        ''' </summary>
        Public Property ServiceTimeOut() As Integer
            Get
                Return m_iTimeout
            End Get
            Set(ByVal value As Integer)

                m_iTimeout = value

            End Set
        End Property
        Public Enum enumDialogType
            eNone
            eGetBalances
        End Enum

        Public Enum eBopzyCallType
            eUnknown = 0
            eEarnLoyalty = 1
            eRedeemPoints = 2
            eRedeemCoupons = 3
            eRedeemPrePay = 4
        End Enum

        ''' <summary>
        ''' The same field that InitHost sets from lPointsPerCurrency.
        ''' </summary>
        Public Property BopzyPointPerUnit() As Long
            Get
                Return m_lPointsPerCurrency
            End Get
            Set(ByVal value As Long)
                m_lPointsPerCurrency = value
            End Set
        End Property

        Public Property TerminalCode() As String
            Get
                If m_szTerminalCode Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szTerminalCode
                End If
            End Get
            Set(ByVal value As String)
                m_szTerminalCode = value
            End Set
        End Property

        Public Property MerchantID() As String
            Get
                If m_szMerchantID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szMerchantID
                End If
            End Get
            Set(ByVal value As String)
                m_szMerchantID = value
            End Set
        End Property

        Public Property SharedSecret() As String
            Get
                If m_szSharedSecret Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szSharedSecret
                End If
            End Get
            Set(ByVal value As String)
                m_szSharedSecret = value
            End Set
        End Property

        Public Property URL() As String
            Get
                If m_szURL Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szURL
                End If
            End Get
            Set(ByVal value As String)
                m_szURL = value
            End Set
        End Property

        ''' <summary>
        ''' Configures the proxy and terminal identity from the given credentials. When they differ
        ''' from the stored ones, it checks the URL is reachable and refreshes the service enable
        ''' flags from AvailableServices. Missing credentials return an error and shut the host
        ''' down.
        ''' </summary>
        Public Function InitHost(ByVal szURL As String, ByVal szTerminalCode As String, ByVal szMerchantID As String, ByVal szSharedSecret As String, ByVal iTimeOut As Int32, ByVal lPointsPerCurrency As Int64) As cInitHostResult
            Dim objResult As New cInitHostResult
            objResult.m_szError = String.Empty
            If m_objLocalTerminalIdentity Is Nothing Then
                m_objLocalTerminalIdentity = New TerminalIdentity
            End If
            If m_objBopzyService Is Nothing Then
                m_objBopzyService = New SoapApis.SoapApis.cBopzySoapRequests
            End If

            ' All four strings must be non-empty to count as credentials. None may be Nothing,
            ' because Length is read directly.
            If szTerminalCode.Length > 0 AndAlso szMerchantID.Length > 0 AndAlso szSharedSecret.Length > 0 AndAlso szURL.Length > 0 Then
                objResult.m_bHasCredentials = True
            End If
            ' Points per currency is applied on every call, even when the other settings are
            ' unchanged or missing.
            m_lPointsPerCurrency = lPointsPerCurrency
            ' The comparison goes through the properties, which turn Nothing into empty. On the
            ' first call the stored values are empty and the timeout is 0, so any complete
            ' credentials count as a change.
            If Me.TerminalCode <> szTerminalCode Then
                objResult.m_bChanges = True
            End If

            If Me.MerchantID <> szMerchantID Then
                objResult.m_bChanges = True
            End If
            If Me.SharedSecret <> szSharedSecret Then
                objResult.m_bChanges = True
            End If

            If Me.URL <> szURL Then
                objResult.m_bChanges = True
            End If
            If Me.ServiceTimeOut <> iTimeOut Then
                objResult.m_bChanges = True
            End If

            ' Only a change reconfigures the proxy, checks reachability and refreshes the service
            ' flags. A repeat call with identical settings does none of these.
            If objResult.m_bHasCredentials = True Then
                If objResult.m_bChanges = True Then
                    Me.TerminalCode = szTerminalCode
                    Me.MerchantID = szMerchantID
                    Me.SharedSecret = szSharedSecret
                    Me.URL = szURL
                    Me.ServiceTimeOut = iTimeOut
                    m_objLocalTerminalIdentity.TID = Me.TerminalCode
                    m_objLocalTerminalIdentity.MID = Me.MerchantID
                    If URL.Length > 0 Then
                        Try
                            m_objBopzyService.Url = URL
                        Catch ex As Exception
                            objResult.m_bError = True
                            objResult.m_szError = ex.Message
                        End Try
                    End If
                    m_objBopzyService.Timeout = ServiceTimeOut * 1000
                    If objResult.m_bError = False Then
                        ' A plain GET to the URL must succeed before the service list is
                        ' requested. If it fails, its error becomes the InitHost error.
                        Dim objCheckHost As cCheckHostResult = CheckHost()
                        If objCheckHost.m_bError = True Then
                            objResult.m_szError = objCheckHost.m_szError
                            objResult.m_bError = objCheckHost.m_bError
                        Else
                            Dim objResponse As AvailableServicesResponse = Nothing
                            Dim objHostRes As BopzyHostResponse = Nothing
                            Try
                                objResponse = m_objBopzyService.AvailableServices(CreateSignedTerminalIdentifier(0), objHostRes)
                            Catch ex As Exception
                                ' A failed service list is not reported as an error, and the
                                ' enable flags keep their previous values.
                                objResponse = Nothing
                            End Try
                            If objResponse IsNot Nothing Then
                                Dim objBopzyService As SoapApis.BopzyWebService2.BopzyServices
                                For Each objBopzyService In objResponse.AvailableServicesResult
                                    ' Names and statuses are compared in uppercase. Any status
                                    ' other than ENABLED disables the service, and unknown names
                                    ' are ignored.
                                    Select Case objBopzyService.ServiceName.ToUpper
                                        Case "LOYALTY"
                                            If objBopzyService.ServiceStatus.ToUpper = "ENABLED" Then
                                                m_bLoyaltyEnabled = True
                                            Else
                                                m_bLoyaltyEnabled = False
                                            End If
                                        Case "PREPAY"
                                            If objBopzyService.ServiceStatus.ToUpper = "ENABLED" Then
                                                m_bPrePayEnabled = True
                                            Else
                                                m_bPrePayEnabled = False
                                            End If
                                        Case "COUPONS"
                                            If objBopzyService.ServiceStatus.ToUpper = "ENABLED" Then
                                                m_bCouponsEnabled = True
                                            Else
                                                m_bCouponsEnabled = False
                                            End If
                                        Case "BOOKLET"
                                            If objBopzyService.ServiceStatus.ToUpper = "ENABLED" Then
                                                m_bBookletEnabled = True
                                            Else
                                                m_bBookletEnabled = False
                                            End If
                                        Case "EGIFT"
                                            If objBopzyService.ServiceStatus.ToUpper = "ENABLED" Then
                                                m_bEGiftEnabled = True
                                            Else
                                                m_bEGiftEnabled = False
                                            End If
                                    End Select
                                Next
                            End If
                        End If
                    End If
                End If
                ' Re-arms the poll loop, so that after an earlier CloseHost a later connection
                ' failure can start a new poll thread.
                m_bRunning = True
            Else
                ' Missing credentials shut the host down, which stops any poll thread and releases
                ' the proxy.
                objResult.m_bError = True
                objResult.m_szError = "No Bopzy Credentials Setup"
                CloseHost()
            End If
            Return objResult
        End Function

        ''' <summary>
        ''' Reachability test used by InitHost and the poll thread: a GET to the stored URL with a
        ''' 10-second timeout. Any error code other than eNoError counts as unreachable. It does not
        ''' use the SOAP proxy and signs nothing.
        ''' </summary>
        Private Function CheckHost() As cCheckHostResult
            Dim objResult As New cCheckHostResult
            Dim objWeb As New EposWebComms.cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
            objWeb.TimeOutSeconds = 10
            Dim objCheck As EposWebComms.cWebRequest.cWebRequestResult = objWeb.DoGETRequest(m_szURL, Nothing, String.Empty, String.Empty)
            If objCheck.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                objResult.m_bError = True
                objResult.m_szError = objCheck.m_szError
            Else
                objResult.m_bError = False
                objResult.m_szError = String.Empty
            End If
            Return objResult
        End Function

#Region " IDisposable Support "
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            ' CloseHost runs on every Dispose call, not just the first. A repeat call finds no
            ' proxy and only clears m_bRunning again.
            Me.CloseHost()
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
