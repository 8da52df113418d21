' Defines the Givex request kinds: a base class holding the card, transaction type and code, and
' the answer fields every reply shares, plus one subclass per eTransactionMessages member that
' fixes its type in its constructor. MakeRequest reads RequestValue as the amount or points param
' of the call. After a reply it passes the reply's "result" object to TakeReply and then
' serialises the whole request into ReplyData. Every TakeReply override calls the base first, so
' ResultCode and the shared fields are set before a kind reads its own extra fields.
Imports Newtonsoft.Json.Linq

Partial Public Class cGivexComms

    ''' <summary>One Givex transaction: what is asked (card, amount or points) and what the host answered.</summary>
    Partial Public Class cGivexBase
        ''' <summary>
        ''' MakeRequest sends a copy stripped to digits unless GivexAlphaNumeric is set; this
        ''' property itself keeps what was typed, e.g. "6034 12" is sent as "603412".
        ''' </summary>
        Public Property CardNo As String = String.Empty
        Public Property TransType As eTransactionMessages
        ''' <summary>
        ''' Set by MakeRequest from a shared counter just before sending, and used both as a param
        ''' and as the JSON-RPC id.
        ''' </summary>
        Public Property TransCode As String = String.Empty
        ''' <summary>
        ''' MakeRequest treats only "0" as success; it stays empty until a reply is taken, and
        ''' becomes "-1" when the reply carried no result object.
        ''' </summary>
        Public Property ResultCode As String = String.Empty
        Public Property GivexTransactionReference As String = String.Empty
        ''' <summary>
        ''' The balance the host reports after the transaction, read from CertificateBalance in the
        ''' reply.
        ''' </summary>
        Public Property CertificateBalance As Double
        Public Property ExpiryDate As String = String.Empty
        ''' <summary>This request with the host's reply, as kept on the transaction line for reprints.</summary>
        Public Property ReplyData As String = String.Empty

        ''' <summary>
        ''' Protected, so only a subclass's parameterless constructor can create a request, and it
        ''' fixes the TransType that MakeRequest sends as the method.
        ''' </summary>
        Protected Sub New(ByVal eType As eTransactionMessages)
            TransType = eType
        End Sub

        ''' <summary>
        ''' True for the three Points_ kinds only; AmountDescription uses it to label amounts as
        ''' points.
        ''' </summary>
        Public ReadOnly Property IsLoyalty As Boolean
            Get
                Return TransType = eTransactionMessages.Points_Issuance OrElse TransType = eTransactionMessages.Points_Redemption OrElse TransType = eTransactionMessages.Points_Cancel
            End Get
        End Property

        ''' <summary>What the amounts are: "Points" for loyalty, "Value" for a gift card.</summary>
        Public ReadOnly Property AmountDescription As String
            Get
                Return cUsrTxt.Txt(If(IsLoyalty, "Points", "Value"))
            End Get
        End Property

        ''' <summary>The transaction's name: "Points_Issuance" gives "Points Issuance".</summary>
        Public ReadOnly Property TypeDescription As String
            Get
                Return cUsrTxt.Txt(TransType.ToString().Replace("_", " "))
            End Get
        End Property

        ''' <summary>The amount or points the request sends (0 for none).</summary>
        Friend Overridable ReadOnly Property RequestValue As Double
            Get
                ' Kinds that don't override this send 0; cBalanceEnquiry is one of them.
                Return 0
            End Get
        End Property

        ''' <summary>Takes the host's answer: result code, reference, balance and expiry, then what the kind of request reads.</summary>
        Friend Overridable Sub TakeReply(ByVal objResult As JObject)
            ' With no result object, ResultCode becomes "-1" so MakeRequest reports an error; the
            ' other fields keep whatever values they held.
            If objResult Is Nothing Then ResultCode = "-1" : Return
            ResultCode = cJSONDecoderEx.TokenText(objResult("ResultCode"))
            GivexTransactionReference = cJSONDecoderEx.TokenText(objResult("TransactionReference"))
            CertificateBalance = cUtilities.StringToDouble(cJSONDecoderEx.TokenText(objResult("CertificateBalance")))
            ExpiryDate = cJSONDecoderEx.TokenText(objResult("ExpiryDate"))
        End Sub

        ''' <summary>
        ''' A helper for the subclasses' extra numeric reply fields: it takes the named token's text
        ''' and converts it to Double, the same way CertificateBalance is read.
        ''' </summary>
        Protected Shared Function Field(ByVal objResult As JObject, ByVal szName As String) As Double
            Return cUtilities.StringToDouble(cJSONDecoderEx.TokenText(objResult(szName)))
        End Function
    End Class

    Partial Public Class cActivationRequest
        Public Property Amount As Double
        Public Sub New()
            MyBase.New(eTransactionMessages.Activation)
        End Sub
        Friend Overrides ReadOnly Property RequestValue As Double
            Get
                ' An activation sends Amount as its value.
                Return Amount
            End Get
        End Property
    End Class

    Partial Public Class cIncrementBalance
        Public Property Amount As Double
        Public Sub New()
            MyBase.New(eTransactionMessages.Increment)
        End Sub
        Friend Overrides ReadOnly Property RequestValue As Double
            Get
                ' An increment sends Amount as its value.
                Return Amount
            End Get
        End Property
    End Class

    Partial Public Class cGiftCardCancelRequest
        Public Property Amount As Double
        ''' <summary>The host's authorisation code of the transaction to cancel.</summary>
        Public Property GivexAuthCode As String = String.Empty
        Public Sub New()
            MyBase.New(eTransactionMessages.Gift_Cancel)
        End Sub
        Friend Overrides ReadOnly Property RequestValue As Double
            Get
                ' A gift cancel sends Amount as its value.
                Return Amount
            End Get
        End Property
    End Class

    Partial Public Class cBalanceEnquiry
        Public Property PointsBalance As Double
        Public Sub New()
            MyBase.New(eTransactionMessages.Balance)
        End Sub
        ''' <summary>
        ''' Besides the shared fields, a balance enquiry also reads PointsBalance, but only when a
        ''' result object came back.
        ''' </summary>
        Friend Overrides Sub TakeReply(ByVal objResult As JObject)
            MyBase.TakeReply(objResult)
            If objResult IsNot Nothing Then PointsBalance = Field(objResult, "PointsBalance")
        End Sub

        ''' <summary>The balance slip's lines (card, balance, points, expiry) as the till's print lines.</summary>
        Public Function PrintDocLines() As ArrayList
            Dim arrRet As New ArrayList
            Dim objLineType As Type = Nothing
            ' Searches every assembly loaded in the process for PosLink.cPrintDocLine and keeps
            ' the first match. The If keeps an earlier find from being overwritten by a later
            ' assembly's Nothing.
            For Each objAssembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                objLineType = If(objLineType, objAssembly.GetType("PosLink.cPrintDocLine"))
            Next
            ' When no loaded assembly has the type, the slip is returned with no lines.
            If objLineType Is Nothing Then Return arrRet
            ' Four lines: the card masked by MaskCardShowLast4, the balance formatted by
            ' FormatVal, the points, and the expiry text as received.
            For Each szText As String In New String() {cUsrTxt.Txt("Card") & ": " & cUtilities.MaskCardShowLast4(CardNo), cUsrTxt.Txt("Balance") & ": " & cUtilities.FormatVal(CertificateBalance),
                                                         cUsrTxt.Txt("Points") & ": " & PointsBalance, cUsrTxt.Txt("Expiry Date") & ": " & ExpiryDate}
                Dim objLine As Object = Activator.CreateInstance(objLineType)
                ' objLine is typed Object, so AddLine is bound by name when it runs, and each
                ' print line gets one text line with fixed remaining arguments.
                objLine.AddLine(szText, 0, False, False, False, False, False, 0)
                arrRet.Add(objLine)
            Next
            Return arrRet
        End Function
    End Class

    Partial Public Class cForcedRedemptionRequest
        Public Property Amount As Double
        Public Property AmountRedeemed As Double
        Public Sub New()
            MyBase.New(eTransactionMessages.Forced_Redemption)
        End Sub
        Friend Overrides ReadOnly Property RequestValue As Double
            Get
                Return Amount
            End Get
        End Property
        Friend Overrides Sub TakeReply(ByVal objResult As JObject)
            MyBase.TakeReply(objResult)
            ' AmountRedeemed is what the host reports as redeemed, kept apart from the Amount that
            ' was asked for.
            If objResult IsNot Nothing Then AmountRedeemed = Field(objResult, "AmountRedeemed")
        End Sub
        ''' <summary>What the transaction line keeps of the redemption: card, reference and amount.</summary>
        Public ReadOnly Property TransItemData As String
            Get
                ' Invariant culture keeps the decimal point "." whatever the till's locale. For
                ' example, card "123", reference "R9" and 12.5 redeemed give "123|R9|12.5".
                Return CardNo & "|" & GivexTransactionReference & "|" & AmountRedeemed.ToString(Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property
    End Class

    Partial Public Class cIssuePointsRequest
        Public Property Amount As Double
        Public Property ItemQty As Integer
        Public Property PromoCode As String = String.Empty
        Public Property PointsAdded As Double
        Public Property PointsBalance As Double
        Public Sub New()
            MyBase.New(eTransactionMessages.Points_Issuance)
        End Sub
        Friend Overrides ReadOnly Property RequestValue As Double
            Get
                ' Points issuance sends Amount, the spend, as its value, not a number of points.
                Return Amount
            End Get
        End Property
        Friend Overrides Sub TakeReply(ByVal objResult As JObject)
            MyBase.TakeReply(objResult)
            If objResult Is Nothing Then Return
            ' PointsAdded and PointsBalance are read only when the result object exists, after the
            ' base has set ResultCode.
            PointsAdded = Field(objResult, "PointsAdded")
            PointsBalance = Field(objResult, "PointsBalance")
        End Sub
    End Class

    Partial Public Class cLoyaltyCancelRequest
        Public Property Amount As Double
        Public Property Points As Double
        Public Property GivexAuthCode As String = String.Empty
        Public Sub New()
            MyBase.New(eTransactionMessages.Points_Cancel)
        End Sub
        Friend Overrides ReadOnly Property RequestValue As Double
            Get
                ' A loyalty cancel sends Points, not Amount, as its value.
                Return Points
            End Get
        End Property
    End Class

    Partial Public Class cRedeemLoyaltyRequest
        Public Property PointsRedeem As Integer
        Public Property PointsBalance As Double
        Public Sub New()
            MyBase.New(eTransactionMessages.Points_Redemption)
        End Sub
        Friend Overrides ReadOnly Property RequestValue As Double
            Get
                ' The Integer points count is widened to Double for the params.
                Return PointsRedeem
            End Get
        End Property
        Friend Overrides Sub TakeReply(ByVal objResult As JObject)
            MyBase.TakeReply(objResult)
            If objResult IsNot Nothing Then PointsBalance = Field(objResult, "PointsBalance")
        End Sub
        Public ReadOnly Property TransItemData As String
            Get
                ' The Integer takes no decimal part, so card "123", reference "R9" and 50 points
                ' give "123|R9|50".
                Return CardNo & "|" & GivexTransactionReference & "|" & PointsRedeem
            End Get
        End Property
    End Class

End Class
