Partial Public Class cTransaction

    ' A receipt the sale must print (an item was weighed on the scale).
    <Newtonsoft.Json.JsonProperty> Private m_bCompulsoryPrintReceipt As Boolean

#Region "Media, drawers and receipts"
    ' The media change is given in for a tender: the media's change media, else the media itself.
    Public Function ChangeMedia(ByVal objMediaRec As cMediaRec) As cMediaRec
        If objMediaRec Is Nothing OrElse objMediaRec.m_lChangeMediaNo <= 0 Then Return objMediaRec
        Dim objChange As cMediaRec = New cMedia().FindCache(objMediaRec.m_lChangeMediaNo)
        Return If(objChange, objMediaRec)
    End Function

    ' The payments that open a cash drawer, and which drawers: a media opens drawer 1 or 2 as it
    ' names them, and the clerk's own drawers when it is a cash (till) media.
    Public Function OpensDrawer(ByRef bDrawer1 As Boolean, ByRef bDrawer2 As Boolean, ByVal objClerk As cClerkRec) As ArrayList
        Return DrawerLines(bDrawer1, bDrawer2, objClerk, False)
    End Function

    ' The same for the prepaid media taken when the sale is stored.
    Public Sub OpensDrawerPrePay(ByRef bDrawer1 As Boolean, ByRef bDrawer2 As Boolean, ByVal objClerk As cClerkRec)
        DrawerLines(bDrawer1, bDrawer2, objClerk, True)
    End Sub

    Private Function DrawerLines(ByRef bDrawer1 As Boolean, ByRef bDrawer2 As Boolean, ByVal objClerk As cClerkRec, ByVal bPrePayOnly As Boolean) As ArrayList
        Dim arrRet As New ArrayList
        Dim objMedia As New cMedia
        bDrawer1 = False
        bDrawer2 = False
        For Each objLine As cTransItem In Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected AndAlso Not o.DrawerFired)
            Dim objRec As cMediaRec = objMedia.FindCache(objLine.Offset)
            If objRec Is Nothing OrElse (bPrePayOnly AndAlso Not objRec.PrePayMedia) Then Continue For
            Dim eFlags As FunctionFlags.cBaseFunctionFlags.DrawerFlags = objRec.m_eOpensDrawer
            Dim bOne As Boolean = (eFlags And FunctionFlags.cBaseFunctionFlags.DrawerFlags.eDrawer1) <> 0
            Dim bTwo As Boolean = (eFlags And FunctionFlags.cBaseFunctionFlags.DrawerFlags.eDrawer2) <> 0
            If (eFlags And FunctionFlags.cBaseFunctionFlags.DrawerFlags.CashOrTill) <> 0 AndAlso objClerk IsNot Nothing Then
                bOne = bOne OrElse objClerk.FiresDrawer(1)
                bTwo = bTwo OrElse objClerk.FiresDrawer(2)
            End If
            If Not (bOne OrElse bTwo) Then Continue For
            bDrawer1 = bDrawer1 OrElse bOne
            bDrawer2 = bDrawer2 OrElse bTwo
            arrRet.Add(objLine)
        Next
        Return arrRet
    End Function

    ' The extra receipt copies the sale's media ask for (the receipt prints them as duplicates);
    ' bExtra when one of them prints a second copy to sign.
    Public Function ReceiptsNeeded(ByRef bExtra As Boolean) As Integer
        Dim iCopies As Integer = 0
        Dim objMedia As New cMedia
        For Each objLine As cTransItem In Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected)
            Dim objRec As cMediaRec = objMedia.FindCache(objLine.Offset)
            If objRec Is Nothing Then Continue For
            iCopies = Math.Max(iCopies, CInt(objRec.m_lReceiptCopies))
            If objRec.m_bPrintExtraWithSigStrip Then bExtra = True
        Next
        Return iCopies
    End Function

    ' A receipt is due when the option makes every receipt compulsory, or when an item was
    ' weighed over the scale and that option asks for one.
    Public Function GetCompulsoryPrintReceipt(ByVal bCompulsoryReceipt As Boolean, ByVal bOverScaleCompulsoryReceipt As Boolean) As Boolean
        Return bCompulsoryReceipt OrElse (bOverScaleCompulsoryReceipt AndAlso m_bCompulsoryPrintReceipt)
    End Function

    Public Sub SetCompulsoryPrintReceipt(ByVal bCompulsory As Boolean)
        m_bCompulsoryPrintReceipt = bCompulsory
    End Sub
#End Region

#Region "Cards"
    ' The lines of a card (of its kind) the sale holds, corrected ones left out.
    Public Function GetGiftCardsLines(ByVal szCardNo As String, ByVal eCardType As cTransItem.eCardType) As ArrayList
        Return New ArrayList(CardLines(szCardNo, eCardType).ToList)
    End Function

    ' The balance and expiry date the card gave at its last line.
    Public Function GetCardBalance(ByVal szCardNo As String, ByVal eCardType As cTransItem.eCardType) As Double
        Dim objLast As cTransItem = CardLines(szCardNo, eCardType).LastOrDefault
        Return If(objLast Is Nothing, 0, objLast.CardBalance)
    End Function

    Public Function GetCardExpireDate(ByVal szCardNo As String, ByVal eCardType As cTransItem.eCardType) As Date
        Dim objLast As cTransItem = CardLines(szCardNo, eCardType).LastOrDefault
        Return If(objLast Is Nothing, Date.MinValue, objLast.CardExpireDate)
    End Function

    Private Function CardLines(ByVal szCardNo As String, ByVal eCardType As cTransItem.eCardType) As IEnumerable(Of cTransItem)
        Return Lines.Where(Function(o) Not o.ErrorCorrected AndAlso o.CardNoUsed = szCardNo AndAlso o.CardTypeUsed = eCardType)
    End Function
#End Region

#Region "Loyalty"
    ' The bonus points the sale gained (welcome points and the like): points in the value, cash in the price.
    Public Function GetBonusItems() As ArrayList
        Return GetLineItemsNotCorrected(cTransItem.eLineTypes.LoyaltyBonusReward)
    End Function

    ' What the sale spent that earns loyalty: its items after their discounts, less what was paid
    ' with points unless the scheme gives points on what is redeemed too.
    Public Function LoyaltyQualifyBalance(ByVal bAddPointsOnRedeem As Boolean) As cLoyaltyPointsResult
        Dim objRet As New cLoyaltyPointsResult
        For Each objLine As cTransItem In ItemLines(False)
            objRet.m_dQualBalance += If(objLine.Refunded, -1, 1) * objLine.AdjustedValue(False)
            objRet.m_iItemQty += objLine.Quantity
        Next
        If Not bAddPointsOnRedeem Then
            objRet.m_dQualBalance -= Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected AndAlso o.CardPointsUsed > 0).Sum(Function(o) o.TotalValue)
        End If
        objRet.m_iBonusPoints = CInt(Lines.Where(Function(o) Not o.ErrorCorrected).Sum(Function(o) o.BonusPoints))
        objRet.m_dQualBalance = Math.Round(objRet.m_dQualBalance, 2)
        objRet.HasMovement = objRet.m_dQualBalance <> 0 OrElse objRet.m_iBonusPoints <> 0
        Return objRet
    End Function
#End Region

#Region "Clerks and terminals"
    ' The clerk who sold last, on the bill being worked on or on every bill.
    Public Function GetClerkUsage(ByVal bAllBills As Boolean) As cClerkUsageResut
        Return ClerkUsage(If(bAllBills, AllLines, Lines))
    End Function

    Public Function GetClerkUsagebyTransPos(ByVal iTransPos As Integer) As cClerkUsageResut
        Return ClerkUsage(LinesOf(iTransPos))
    End Function

    Private Shared Function ClerkUsage(ByVal arrLines As IEnumerable(Of cTransItem)) As cClerkUsageResut
        Dim objLast As cTransItem = arrLines.Where(Function(o) o.ClerkSoldItem > 0).LastOrDefault
        Return New cClerkUsageResut With {.m_lLastClerkID = If(objLast Is Nothing, 0, objLast.ClerkSoldItem)}
    End Function

    ' The clerk who sold the most lines of the sale.
    Public ReadOnly Property MostUsedClerk As cClerkRec
        Get
            Dim objTop = AllLines.Where(Function(o) o.ClerkSoldItem > 0).GroupBy(Function(o) o.ClerkSoldItem).OrderByDescending(Function(g) g.Count).FirstOrDefault
            Return If(objTop Is Nothing, Nothing, New cClerk().FindCache(objTop.Key))
        End Get
    End Property

    ' The location of the terminal that added the last line, else this terminal's.
    Public Function GetLastEcrLocationUsed(ByVal objThisEcr As cECRRec) As Long
        Dim objLast As cTransItem = AllLines.Where(Function(o) o.EcrLocationSoldAt <> 0).LastOrDefault
        If objLast IsNot Nothing Then Return objLast.EcrLocationSoldAt
        Return If(objThisEcr Is Nothing, 0, objThisEcr.EcrLocation)
    End Function

    ' Covers must be entered when the clerk's security asks for them and none are on the sale.
    Public Function NeedCovers(ByVal bCompulsoryCovers As Boolean, ByVal objCurrentPlu As cPluRec, ByVal objThisEcr As cECRRec) As Boolean
        Return bCompulsoryCovers AndAlso Covers(False) < 1
    End Function

    ' The entries the terminal makes compulsory that the sale still lacks: a bill number (asked for at
    ' once); a track number, pager or mobile number (asked for when the sale is stored or paid, and
    ' already at an item sold when always prompted for); a table for its items.
    Public Function CompulsoryBills(ByVal objClerkSecurity As cClerkSecurityRec, ByVal objCurrentPlu As cPluRec, ByVal objThisEcr As cECRRec) As Boolean
        Return Compulsory(objThisEcr, cECRRec.eFlags3.CompulsoryBillNo, Nothing, False) AndAlso BillNo < 1
    End Function

    Public Function CompulsoryTrackNumber(ByVal objClerkSecurity As cClerkSecurityRec, ByVal objCurrentPlu As cPluRec, ByVal bAlwaysPrompt As Boolean, ByVal objThisEcr As cECRRec) As Boolean
        Return Compulsory(objThisEcr, cECRRec.eFlags3.CompulsoryTrackNumber, objCurrentPlu, bAlwaysPrompt) AndAlso TrackNumber < 1
    End Function

    Public Function CompulsoryPagerNo(ByVal objClerkSecurity As cClerkSecurityRec, ByVal objCurrentPlu As cPluRec, ByVal bAlwaysPrompt As Boolean, ByVal objThisEcr As cECRRec) As Boolean
        Return Compulsory(objThisEcr, cECRRec.eFlags3.CompulsoryPagerNo, objCurrentPlu, bAlwaysPrompt) AndAlso Not HasLine(cTransItem.eLineTypes.ePagerNumber)
    End Function

    Public Function CompulsoryMobileNo(ByVal objClerkSecurity As cClerkSecurityRec, ByVal objCurrentPlu As cPluRec, ByVal bAlwaysPrompt As Boolean, ByVal objThisEcr As cECRRec) As Boolean
        Return Compulsory(objThisEcr, cECRRec.eFlags3.CompulsoryMobileNo, objCurrentPlu, bAlwaysPrompt) AndAlso Not HasLine(cTransItem.eLineTypes.eMobileNumber)
    End Function

    Public Function CompulsoryTables(ByVal objClerkSecurity As cClerkSecurityRec, ByVal objCurrentPlu As cPluRec, ByVal objThisEcr As cECRRec) As Boolean
        Return objThisEcr IsNot Nothing AndAlso objThisEcr.CompulsoryTables = cTerminalConfig.eCompulsoryTables.eCompulsory
    End Function

    Private Shared Function Compulsory(ByVal objThisEcr As cECRRec, ByVal eFlag As cECRRec.eFlags3, ByVal objCurrentPlu As cPluRec, ByVal bAlwaysPrompt As Boolean) As Boolean
        Return objThisEcr IsNot Nothing AndAlso objThisEcr.GetFlag3(eFlag) AndAlso (objCurrentPlu Is Nothing OrElse bAlwaysPrompt)
    End Function
#End Region

#Region "The track's lines and file"
    ' The items of the order (not corrected).
    Public ReadOnly Property TrackLines As Integer
        Get
            Return ItemLines(False).Count
        End Get
    End Property

    Public Function TrackFileName(ByVal szAppPath As String) As String
        Return TrackPath(szAppPath, TransactionGUID)
    End Function

    ' Where a track's file is kept.
    Friend Shared Function TrackPath(ByVal szAppPath As String, ByVal szGUID As String) As String
        Return szAppPath & "TRACKS\" & szGUID & ".Bin"
    End Function
#End Region

End Class
