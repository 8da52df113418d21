''' <summary>
''' The till's client of the Logic Group loyalty host: members, sales, rewards and vouchers, through
''' the host's SOAP service (LogicGroupLoyaltyService.LoyaltyService), whose XML answers it reads.
''' </summary>
Public Class cLogicGroupLoyalty

    Public Class cInitHostResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>A member looked up by card: the name, the host's data kept on the sale line and its transaction number.</summary>
    Public Class cGetMemberV1Result
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public ErrorCode As String = String.Empty
        Public Name As String = String.Empty
        Public TransNo As String = String.Empty
        Friend m_szStringData As String = String.Empty

        ''' <summary>The host's member data as kept on the customer line.</summary>
        Public Function StringData() As String
            Return m_szStringData
        End Function
    End Class

    ''' <summary>The host's totals for a sale, printed on the receipt.</summary>
    Public Class cSaleTotals
        Public Property TransactionType As String = String.Empty
        Public Property TransactionDateTime As String = String.Empty
        Public Property TransactionID As String = String.Empty
        Public Property TransactionNumber As String = String.Empty
        Public Property DiscountAmount As Double
    End Class

    ''' <summary>
    ''' The host's answer to a sale: its promotions (on items and on the basket) and totals. The
    ''' answer travels on the sale line as StringData and is read back by DecodeString.
    ''' </summary>
    Public Class cOnSaleResult
        Public m_bError As Boolean
        Public m_bException As Boolean
        Public ErrorString As String = String.Empty
        Public m_arrItemPromos As New ArrayList
        Public m_arrBasketPromos As New ArrayList
        Public m_objTotals As cSaleTotals

        ''' <summary>The result as kept on the sale line (its totals, as JSON).</summary>
        Public ReadOnly Property StringData As String
            Get
                If m_objTotals Is Nothing Then Return String.Empty
                Return Newtonsoft.Json.JsonConvert.SerializeObject(m_objTotals)
            End Get
        End Property

        ''' <summary>Reads back what StringData kept; anything else leaves no totals.</summary>
        Public Sub DecodeString(ByVal szData As String)
            m_objTotals = Nothing
            If String.IsNullOrEmpty(szData) Then Exit Sub
            Try
                m_objTotals = Newtonsoft.Json.JsonConvert.DeserializeObject(Of cSaleTotals)(szData)
            Catch ex As Exception
                m_objTotals = Nothing
            End Try
        End Sub
    End Class

    Public Class cCancelSaleResult
        Public m_bError As Boolean
    End Class

    Public Class cRedeemVoucherResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objValidVoucher As Reward
    End Class

    ''' <summary>A member's reward or voucher: its code, text and the host's data for the sale line.</summary>
    Public Class Reward
        Public Property Identifier As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property StringData As String = String.Empty
    End Class

    ''' <summary>A promotion the host gave a sale: its amount, on one item line (m_lLineKey) or on the basket (0).</summary>
    Public Class cPromotion
        Public m_lLineKey As Long
        Public m_dAmount As Double
        Public m_szDescription As String = String.Empty
    End Class

    Private m_objService As LogicGroupLoyaltyService.LoyaltyService
    Private m_szScheme As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_szLocation As String = String.Empty
    Private m_iEcrNo As Integer
    Private m_bInternetOnline As Boolean

    ''' <summary>The host answered the last call (a refusal counts as online, no answer does not).</summary>
    Public ReadOnly Property InternetOnline As Boolean
        Get
            Return m_bInternetOnline
        End Get
    End Property

    ''' <summary>
    ''' One call of the host. The answer, or Nothing with szErrorCode and szError (the host's
    ''' ErrorCode and ErrorMessage, or why it gave no answer).
    ''' </summary>
    Private Function CallHost(ByVal objCall As Func(Of LogicGroupLoyaltyService.LoyaltyService, Xml.XmlNode), ByRef szErrorCode As String, ByRef szError As String) As Xml.XmlNode
        If m_objService Is Nothing Then
            szError = cUsrTxt.Txt("LogicGroup Service Not Initialized")
            Return Nothing
        End If
        Dim objReply As Xml.XmlNode
        Try
            objReply = objCall(m_objService)
            m_bInternetOnline = True
        Catch ex As Exception
            m_bInternetOnline = False
            szError = ex.Message
            Return Nothing
        End Try
        If objReply Is Nothing Then
            szError = cUsrTxt.Txt("Invalid Reply")
            Return Nothing
        End If
        szErrorCode = NodeText(objReply, "ErrorCode")
        If szErrorCode.Length > 0 AndAlso szErrorCode <> "0" Then
            szError = NodeText(objReply, "ErrorMessage")
            Return Nothing
        End If
        Return objReply
    End Function

    Private Shared Function NodeText(ByVal objNode As Xml.XmlNode, ByVal szName As String) As String
        Dim objChild As Xml.XmlNode = objNode.SelectSingleNode(".//" & szName)
        Return If(objChild Is Nothing, String.Empty, objChild.InnerText)
    End Function

    ''' <summary>Connects to the host at szURL and logs this terminal on to the scheme.</summary>
    Public Function InitHost(ByVal iEcrNo As Integer, ByVal szURL As String, ByVal szPassword As String, ByVal szScheme As String, ByVal iTimeOutSeconds As Integer, ByVal szLocation As String) As cInitHostResult
        Dim objResult As New cInitHostResult
        m_iEcrNo = iEcrNo
        m_szPassword = szPassword
        m_szScheme = szScheme
        m_szLocation = szLocation
        If m_objService Is Nothing Then m_objService = New LogicGroupLoyaltyService.LoyaltyService
        m_objService.Url = szURL
        m_objService.Timeout = Math.Max(iTimeOutSeconds, 1) * 1000
        objResult.m_bError = CallHost(Function(s) s.LoginV1(m_szScheme, m_szPassword, m_szLocation, m_iEcrNo), String.Empty, objResult.m_szError) Is Nothing
        Return objResult
    End Function

    Public Sub CloseHost()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
        m_bInternetOnline = False
    End Sub

    ''' <summary>The member holding szCardNo: name, the host's transaction number and its member data.</summary>
    Public Function GetMember(ByVal szCardNo As String) As cGetMemberV1Result
        Dim objResult As New cGetMemberV1Result
        Dim objReply As Xml.XmlNode = CallHost(Function(s) s.GetMemberV1(m_szScheme, m_szPassword, szCardNo), objResult.ErrorCode, objResult.m_szError)
        If objReply Is Nothing Then
            objResult.m_bError = True
        Else
            objResult.Name = NodeText(objReply, "Name")
            objResult.TransNo = NodeText(objReply, "TransNo")
            objResult.m_szStringData = objReply.OuterXml
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Sends the sale's items to the host for the card of objLoyaltyLine and reads its promotions
    ''' and totals back. m_bException marks a host that gave no answer.
    ''' </summary>
    Public Function OnSale(ByVal objLoyaltyLine As cTransItem, ByVal objTrans As cTransaction, ByVal objClerk As cClerkRec) As cOnSaleResult
        Dim objResult As New cOnSaleResult
        Dim objSale As New XElement("Sale", New XAttribute("Terminal", m_iEcrNo), New XAttribute("Clerk", If(objClerk Is Nothing, 0, objClerk.ClerkID)),
            objTrans.TransItems.Items.Cast(Of cTransItem).Where(Function(o) o.LineType = cTransItem.eLineTypes.ePlu AndAlso Not o.ErrorCorrected).Select(Function(o) _
                New XElement("Item", New XAttribute("LineKey", o.LineKey), New XAttribute("Plu", o.Offset), New XAttribute("Description", o.Description),
                             New XAttribute("Quantity", o.Quantity), New XAttribute("Value", o.TotalValue))))
        Dim objReply As Xml.XmlNode = CallHost(Function(s) s.ProcessSaleV1(m_szScheme, m_szPassword, objLoyaltyLine.CardNoUsed, objSale.ToString), String.Empty, objResult.ErrorString)
        If objReply Is Nothing Then
            objResult.m_bError = True
            objResult.m_bException = Not m_bInternetOnline
            Return objResult
        End If
        objResult.m_objTotals = New cSaleTotals With {.TransactionType = NodeText(objReply, "TransactionType"), .TransactionDateTime = NodeText(objReply, "TransactionDateTime"),
                                                      .TransactionID = NodeText(objReply, "TransactionID"), .TransactionNumber = NodeText(objReply, "TransactionNumber"),
                                                      .DiscountAmount = cUtilities.StringToDouble(NodeText(objReply, "DiscountAmount"))}
        For Each objPromo As Xml.XmlNode In objReply.SelectNodes(".//ItemPromotion|.//BasketPromotion")
            Dim objPromotion As New cPromotion With {.m_lLineKey = cUtilities.StringToLong(NodeText(objPromo, "LineKey")), .m_dAmount = cUtilities.StringToDouble(NodeText(objPromo, "Amount")),
                                                     .m_szDescription = NodeText(objPromo, "Description")}
            If objPromo.Name = "ItemPromotion" Then objResult.m_arrItemPromos.Add(objPromotion) Else objResult.m_arrBasketPromos.Add(objPromotion)
        Next
        Return objResult
    End Function

    ''' <summary>
    ''' Puts the sale's promotions on the bill as discounts (an item promotion on its item, a basket
    ''' promotion over all items), each marked with the host's transaction number so a correction
    ''' can take them off again.
    ''' </summary>
    Public Sub PortionDiscount(ByVal objJournal As CustomControl.CustomJournal, ByVal objLoyaltyLine As cTransItem, ByVal objTrans As cTransaction, ByVal arrBasketPromos As ArrayList,
                               ByVal arrItemPromos As ArrayList, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objClerk As cClerkRec, ByVal szCurrencySymbol As String,
                               ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal szAppPath As String)
        Dim objTotals As New cOnSaleResult
        objTotals.DecodeString(objLoyaltyLine.StringData1)
        Dim lTransID As Long = If(objTotals.m_objTotals Is Nothing, 0, cUtilities.StringToLong(objTotals.m_objTotals.TransactionNumber))
        objLoyaltyLine.LoyaltyTransID = lTransID
        For Each objPromo As cPromotion In arrItemPromos
            Dim objLine As cTransItem = objTrans.AddDiscount2(objJournal, objClerk, 0, objPromo.m_szDescription, -Math.Abs(objPromo.m_dAmount), gblOptions.cThisECR, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast,
                                                              New cTransaction.cApplyDiscItem() {New cTransaction.cApplyDiscItem With {.m_lLineKey = objPromo.m_lLineKey, .m_dItemDisc = -Math.Abs(objPromo.m_dAmount)}},
                                                              0, cTransItem.eAddSource.eNone, szCurrencySymbol, szAppPath:=szAppPath, szFrom:="LogicGroup")
            If objLine IsNot Nothing Then objLine.LoyaltyTransID = lTransID
        Next
        For Each objPromo As cPromotion In arrBasketPromos
            Dim objAdd As cTransaction.AddDiscountResult = objTrans.AddDiscount(objJournal, objClerk, 0, objPromo.m_szDescription, objPromo.m_dAmount, gblOptions.cThisECR, objRearForm, objRearDisplay, objCCTVDevice,
                                                                                 objSalesBroadcast, szCurrencySymbol:=szCurrencySymbol, szAppPath:=szAppPath, szFrom:="LogicGroup")
            If Not objAdd.m_bError Then objAdd.m_objDiscitem.LoyaltyTransID = lTransID
        Next
    End Sub

    ''' <summary>Cancels an earlier sale at the host and takes its discounts off the bill.</summary>
    Public Function ReverseTransaction(ByVal szAppPath As String, ByVal objJournal As CustomControl.CustomJournal, ByVal objOnSaleResult As cOnSaleResult, ByVal objTrans As cTransaction,
                                       ByVal objLoyaltyLine As cTransItem, ByVal objClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                                       ByVal objCCTVDevice As cCCTVDevice, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long) As cCancelSaleResult
        Dim objResult As New cCancelSaleResult
        If objOnSaleResult.m_objTotals IsNot Nothing Then
            Dim szError As String = String.Empty
            objResult.m_bError = CallHost(Function(s) s.CancelSaleV1(m_szScheme, m_szPassword, objOnSaleResult.m_objTotals.TransactionID), String.Empty, szError) Is Nothing
            If objResult.m_bError Then cLog.Log(szAppPath, cLog.eLogType.eIntegrations, "LogicGroup Cancel Sale: " & szError)
        End If
        If Not objResult.m_bError Then
            objTrans.RemoveLogicGroupItems(szAppPath, cLog.eLogType.eIntegrations, objJournal, objLoyaltyLine.LoyaltyTransID, objClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, lSecurityClerkOverride)
        End If
        Return objResult
    End Function

    ''' <summary>Confirms to the host the sale kept on the line, now that the bill is paid.</summary>
    Public Sub CommitSale(ByVal objLine As cTransItem)
        Dim objSale As New cOnSaleResult
        objSale.DecodeString(objLine.StringData1)
        If objSale.m_objTotals Is Nothing Then Exit Sub
        Dim szError As String = String.Empty
        If CallHost(Function(s) s.CommitPendingSaleV1(m_szScheme, m_szPassword, objSale.m_objTotals.TransactionID), String.Empty, szError) Is Nothing Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eIntegrations, "LogicGroup Commit Sale: " & szError)
        End If
    End Sub

    ''' <summary>The rewards the member of objLoyalty's card may redeem; Nothing when the host gave none.</summary>
    Public Function GetVouchers(ByVal objLoyalty As cTransItem) As Reward()
        Dim objReply As Xml.XmlNode = CallHost(Function(s) s.RequestRewardV1(m_szScheme, m_szPassword, objLoyalty.CardNoUsed), String.Empty, String.Empty)
        If objReply Is Nothing Then Return Nothing
        Return objReply.SelectNodes(".//Reward").Cast(Of Xml.XmlNode).Select(Function(n) New Reward With {.Identifier = NodeText(n, "Identifier"), .Description = NodeText(n, "Description"),
                                                                                                          .StringData = n.OuterXml}).ToArray
    End Function

    Public Function VoucherValid(ByVal objLoyalty As cTransItem, ByVal szVoucherNo As String) As Boolean
        Dim arrVouchers() As Reward = GetVouchers(objLoyalty)
        Return arrVouchers IsNot Nothing AndAlso arrVouchers.Any(Function(r) r.Identifier = szVoucherNo)
    End Function

    ''' <summary>Redeems the member's reward szVoucherNo; m_objValidVoucher is the reward the host took.</summary>
    Public Function RedeemVoucher(ByVal objLoyalty As cTransItem, ByVal objTrans As cTransaction, ByVal szVoucherNo As String, ByVal objClerk As cClerkRec) As cRedeemVoucherResult
        Dim objResult As New cRedeemVoucherResult
        Dim objReply As Xml.XmlNode = CallHost(Function(s) s.RedeemRewardV1(m_szScheme, m_szPassword, objLoyalty.CardNoUsed, szVoucherNo), String.Empty, objResult.m_szError)
        If objReply Is Nothing Then
            objResult.m_bError = True
        Else
            objResult.m_objValidVoucher = New Reward With {.Identifier = szVoucherNo, .Description = NodeText(objReply, "Description"), .StringData = objReply.OuterXml}
        End If
        Return objResult
    End Function


End Class
