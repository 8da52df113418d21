' Collects the loyalty card activity of one finished transaction and, on a background thread,
' writes it to PosLink sales files and posts stamp gains and stamp uses to the loyalty web
' service. The constructor groups the transaction's non-error-corrected loyalty lines by card
' through GetCardData, builds a header for each card from the transaction's loyalty totals, and
' flattens the sale, negative, voucher and payment lines into m_arrLines. Start must be called
' after construction; it checks the gathered data and runs DoProcess on its own thread. DoProcess
' reads the card table and m_arrLines without locking, so they must not change once Start has run.
Imports SoapApis
Imports EposDatabase
Imports System.Threading
Public Class cSendLoyaltyInfo

    ''' <summary>
    ''' Company code; Start requires it to be non-empty and it is passed to each web service client.
    ''' </summary>
    Private m_szCompany As String
    ''' <summary>
    ''' Defaults to the error log but is always replaced by the constructor's eLogType argument.
    ''' </summary>
    Private m_eLogType As cLog.eLogType = cLog.eLogType.ErrorLog
    ''' <summary>
    ''' Business date combined with the wall-clock time at construction. It is passed to every
    ''' cSalesFileWriter and supplies the date fields of each TRANHEAD record.
    ''' </summary>
    Private m_dtDateTime As DateTime
    Private m_szLocation As String
    Private m_iEcrNo As Integer
    ''' <summary>
    ''' Session number passed to every cSalesFileWriter together with the ECR number.
    ''' </summary>
    Private m_isessionNo As Integer
    ''' <summary>
    ''' Transaction number written into each TRANHEAD record.
    ''' </summary>
    Private m_lTransNo As Long
    ''' <summary>
    ''' Training and engineer flags are copied from the transaction and written into TRANHEAD as
    ''' "True" or "False".
    ''' </summary>
    Private m_bTraining As Boolean
    Private m_bEngineer As Boolean
    Private m_szAppPath As String
    Private m_bFinal As Boolean
    ''' <summary>
    ''' Supplies the business date used for the web service calls and the STG and STU records, and
    ''' is handed to the web service client.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    ''' <summary>
    ''' Credentials handed to cPosLinkLoyaltyRequests for each card's client.
    ''' </summary>
    Private m_szWebServiceUserName As String
    Private m_szWebServicePassword As String
    Private m_objLicenceInfo As cLicenceInfo
    ''' <summary>
    ''' One entry per Plu, Neg, Voucher or Pay line, grown one slot at a time with ReDim Preserve.
    ''' The array is shared by all cards, so every card's TRN file repeats the same detail lines.
    ''' </summary>
    Private m_arrLines() As SoapApis.Loyalty.TransDetails
    ''' <summary>
    ''' Keyed by the lowercased card number, with a cLoyaltyInfo as each value. GetCardData is the
    ''' only code that adds to it.
    ''' </summary>
    Private m_arrCardLoyInfo As New Hashtable

    ''' <summary>
    ''' Returns False and starts nothing unless every prerequisite holds. For example, a transaction
    ''' with loyalty lines but no Plu, Neg, Voucher or Pay line leaves m_arrLines empty, so nothing
    ''' is sent or written.
    ''' </summary>
    Public Function Start() As Boolean

        Start = False

        ' All conditions must hold: company and location non-empty, an ECR number above zero, at
        ' least one card, and at least one detail line.
        If m_szCompany.Length > 0 AndAlso m_szLocation.Length > 0 AndAlso m_iEcrNo > 0 AndAlso m_arrCardLoyInfo.Count > 0 AndAlso
                Not m_arrLines Is Nothing AndAlso m_arrLines.Length > 0 Then
            cLog.Log(m_szAppPath, m_eLogType, "In cSendLoyaltyInfo Start")
            Dim objThread As New System.Threading.Thread(AddressOf DoProcess)
            objThread.Name = "SendLoyaltyInfo"
            ' Lowest priority lets the background send give way to the till's other threads.
            objThread.Priority = ThreadPriority.Lowest
            Try
                ' If the thread cannot be started, the exception is only logged at Debug severity
                ' and Start still returns True, so the caller cannot tell that the send did not
                ' run.
                objThread.Start()
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogType, "Exception in cSendLoyaltyInfo: " & ex.Message, cLog.SeverityLevel.Debug)
            End Try
            Start = True
            cLog.Log(m_szAppPath, m_eLogType, "In cSendLoyaltyInfo End")
        End If

    End Function


    ''' <summary>
    ''' Runs on the background thread. For each card it writes one TRN file, then makes one web
    ''' service call per stamp line. Each failed call is recorded in an STG or STU file.
    ''' </summary>
    Private Sub DoProcess()

        Dim objSalesFileWriter As cSalesFileWriter
        Dim dtDateTime As DateTime
        Thread.Sleep(1000)

        Dim objLoyaltyIfno As cLoyaltyInfo
        Dim dicEntry As DictionaryEntry
        ' Hashtable enumeration order is undefined, so cards are processed in no particular order;
        ' each card is visited exactly once.
        Dim dicItem As IDictionaryEnumerator = m_arrCardLoyInfo.GetEnumerator()
        While dicItem.MoveNext()
            dicEntry = dicItem.Current
            objLoyaltyIfno = dicEntry.Value
            ' A card gets no header when the transaction had no loyalty totals for it. Such a card
            ' writes no TRN file but still goes through the stamp calls below.
            If objLoyaltyIfno.m_objHeader IsNot Nothing Then
                ' A new writer is created for each card, using the "TRN" type and the same date,
                ' ECR and session values.
                objSalesFileWriter = New cSalesFileWriter(cSalesFileWriter.eNumType.PosLink, m_szAppPath, m_dtDateTime, m_iEcrNo, m_isessionNo, "TRN")

                If objSalesFileWriter.OpenFile Then
                    Dim szTemp As String = String.Empty
                    ' Each record is a tag followed by fields, each field ending in ChrW(31), so
                    ' the line ends with a trailing separator. Booleans concatenate as "True" or
                    ' "False", and numbers use the current culture's formatting.
                    szTemp = "TRANHEAD" & ChrW(31)

                    szTemp += objLoyaltyIfno.m_objHeader.m_szCardNo & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_lClerk & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_lCustomer & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_szLocation & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_lPointsBalance & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_iPointsGained & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_iPointsUsed & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_dCashBalance & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_dCashGained & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_dCashUsed & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_dSalValue & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_iTillNo & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_bOffLineTrans & ChrW(31)

                    ' Date parts are written without padding, so day 5 of month 3 at 9:07 gives
                    ' "5", "3", then the year, "9", "7".
                    szTemp += m_dtDateTime.Day & ChrW(31)
                    szTemp += m_dtDateTime.Month & ChrW(31)
                    szTemp += m_dtDateTime.Year & ChrW(31)
                    szTemp += m_dtDateTime.Hour & ChrW(31)
                    szTemp += m_dtDateTime.Minute & ChrW(31)

                    ' The offline scheme type comes from the card's cLoyaltyInfo, not from the
                    ' header.
                    szTemp += objLoyaltyIfno.m_bOffLineSchemeType & ChrW(31)
                    szTemp += objLoyaltyIfno.m_objHeader.m_lSchemeNoUsed & ChrW(31)
                    szTemp += m_lTransNo.ToString & ChrW(31)
                    szTemp += m_bTraining & ChrW(31)
                    szTemp += m_bEngineer & ChrW(31)
                    ' The application version string is the last field of TRANHEAD.
                    szTemp += gblOptions.szVersionString & ChrW(31)

                    objSalesFileWriter.WriteLine(szTemp)

                    ' The same m_arrLines is written for every card, and null entries are skipped.
                    For Each objLine As SoapApis.Loyalty.TransDetails In m_arrLines
                        If Not objLine Is Nothing Then
                            szTemp = String.Empty
                            szTemp = "TRANDET" & ChrW(31)

                            ' The modifier and price level, which the constructor sets for Plu
                            ' lines, are not part of the TRANDET record.
                            szTemp += objLine.m_eLineType & ChrW(31)
                            szTemp += objLine.m_lOffset & ChrW(31)
                            szTemp += objLine.m_dQuantity & ChrW(31)
                            szTemp += objLine.m_dSalValue & ChrW(31)
                            ' Holds the voucher code for voucher lines and an empty string for all
                            ' other line types.
                            szTemp += objLine.m_szExInfo & ChrW(31)
                            szTemp += objLine.m_lSalesGroup & ChrW(31)
                            szTemp += objLine.m_lMajorGroup & ChrW(31)
                            szTemp += objLine.m_dDiscount & ChrW(31)
                            szTemp += objLine.m_dStockQty & ChrW(31)
                            szTemp += objLine.m_iSeatingArea & ChrW(31)

                            objSalesFileWriter.WriteLine(szTemp)
                        End If
                    Next

                    ' Bonus records are written only for cards that earned at least one bonus
                    ' reward, since the array stays Nothing until then.
                    If objLoyaltyIfno.m_arrBonusLines IsNot Nothing Then
                        For Each objBonusLine As cLoyaltyBonusOffer.cLoyaltyBonusRewardRec In objLoyaltyIfno.m_arrBonusLines
                            If objBonusLine IsNot Nothing Then
                                szTemp = String.Empty
                                szTemp = "BONUSDET" & ChrW(31)

                                szTemp += objBonusLine.m_lBonusOffset & ChrW(31)
                                szTemp += objBonusLine.m_szDescription & ChrW(31)
                                szTemp += objBonusLine.m_lBonusPoints & ChrW(31)
                                szTemp += objBonusLine.m_dCashValue & ChrW(31)
                                szTemp += objBonusLine.m_dBaseCashValue & ChrW(31)


                                objSalesFileWriter.WriteLine(szTemp)
                            End If
                        Next
                    End If
                    ' The file is closed only on the path where OpenFile succeeded.
                    objSalesFileWriter.CloseFile()
                End If
            End If

            ' A new web service client is built for every card and disposed at the end of that
            ' card's iteration.
            Dim objLoyWebservice As New cPosLinkLoyaltyRequests(m_objThisEcr, m_szAppPath, m_szCompany, m_szLocation, m_szWebServiceUserName, m_szWebServicePassword, m_objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            Dim bError As Boolean = False
            Dim objResult As SoapApis.Loyalty.AddStampsResult
            ' Each gained-stamp line is posted separately. A result of Nothing is treated the same
            ' as a result whose m_bError is set.
            If objLoyaltyIfno.m_arrStampsGained IsNot Nothing AndAlso objLoyaltyIfno.m_arrStampsGained.Count > 0 Then
                For Each objStampLine As cTransItem In objLoyaltyIfno.m_arrStampsGained
                    bError = False
                    ' The business date from the ECR record is sent, not the time-stamped
                    ' m_dtDateTime.
                    objResult = objLoyWebservice.PosLinkAddStamps(m_objThisEcr.BusinessDate.Day, m_objThisEcr.BusinessDate.Month, m_objThisEcr.BusinessDate.Year, objStampLine.CardNoUsed, objStampLine.LongData1, objStampLine.Offset, objStampLine.Quantity, objStampLine.LineKey)
                    If objResult Is Nothing Then
                        bError = True
                    Else
                        bError = objResult.m_bError
                    End If
                    If bError Then
                        ' A new "STG" writer is created for each failed line. The record holds the
                        ' business date, offset, quantity, line key, LongData1 and card number of
                        ' the failed call.
                        objSalesFileWriter = New cSalesFileWriter(cSalesFileWriter.eNumType.PosLink, m_szAppPath, m_dtDateTime, m_iEcrNo, m_isessionNo, "STG")
                        If objSalesFileWriter.OpenFile Then
                            Dim szTemp As String = String.Empty
                            szTemp += m_objThisEcr.BusinessDate.Day & ChrW(31)
                            szTemp += m_objThisEcr.BusinessDate.Month & ChrW(31)
                            szTemp += m_objThisEcr.BusinessDate.Year & ChrW(31)
                            szTemp += objStampLine.Offset & ChrW(31)
                            szTemp += objStampLine.Quantity & ChrW(31)
                            szTemp += objStampLine.LineKey & ChrW(31)
                            szTemp += objStampLine.LongData1 & ChrW(31)
                            szTemp += objStampLine.CardNoUsed & ChrW(31)

                            objSalesFileWriter.WriteLine(szTemp)
                        End If
                        objSalesFileWriter.CloseFile()
                    End If
                Next

            End If
            ' Each used-stamp line is posted with the offer number parsed from its StringData1.
            If objLoyaltyIfno.m_arrStampsUsed IsNot Nothing AndAlso objLoyaltyIfno.m_arrStampsUsed.Count > 0 Then
                Dim lUseOffer As Long = 0
                For Each objStampLine As cTransItem In objLoyaltyIfno.m_arrStampsUsed
                    Try
                        ' A non-numeric StringData1 falls back to 0. For example, "12" posts offer
                        ' 12, while "abc" gives 0 and the line is skipped with no call and no STU
                        ' record.
                        lUseOffer = CLng(objStampLine.StringData1)
                    Catch ex As Exception
                        lUseOffer = 0
                    End Try
                    bError = False
                    ' Zero or negative offer numbers are skipped in the same way.
                    If lUseOffer > 0 Then
                        Dim objUsedResult As SoapApis.Loyalty.UseStampResult = objLoyWebservice.PosLinkUsedStamps(m_objThisEcr.BusinessDate.Day, m_objThisEcr.BusinessDate.Month, m_objThisEcr.BusinessDate.Year, lUseOffer, objStampLine.Quantity)
                        If objUsedResult Is Nothing Then
                            bError = True
                        Else
                            bError = objUsedResult.m_bError
                        End If
                        If bError Then
                            ' The "STU" record carries only the business date, offer number and
                            ' quantity; unlike STG it has no card number.
                            objSalesFileWriter = New cSalesFileWriter(cSalesFileWriter.eNumType.PosLink, m_szAppPath, m_dtDateTime, m_iEcrNo, m_isessionNo, "STU")
                            If objSalesFileWriter.OpenFile Then
                                Dim szTemp As String = String.Empty
                                szTemp += m_objThisEcr.BusinessDate.Day & ChrW(31)
                                szTemp += m_objThisEcr.BusinessDate.Month & ChrW(31)
                                szTemp += m_objThisEcr.BusinessDate.Year & ChrW(31)
                                szTemp += lUseOffer & ChrW(31)
                                szTemp += objStampLine.Quantity & ChrW(31)

                                objSalesFileWriter.WriteLine(szTemp)
                            End If
                            objSalesFileWriter.CloseFile()
                        End If
                    End If
                Next

            End If
            ' Dispose is called on every iteration because a fresh client was created for this
            ' card.
            objLoyWebservice.Dispose()
            objLoyWebservice = Nothing
        End While

    End Sub

    ''' <summary>
    ''' Returns the card's existing entry or creates one. Lookup is case-insensitive because the key
    ''' is lowercased, so "AB12" and "ab12" share an entry. A new entry takes its card number,
    ''' customer, scheme, offline flags and clerk from the first line seen for that card; later
    ''' lines never change them.
    ''' </summary>
    Private Function GetCardData(ByVal objTransItem As cTransItem) As cLoyaltyInfo

        Dim lCustomerNo As Long = objTransItem.CustomerNo
        Dim iLen As Integer = objTransItem.CardNoUsed.Length

        Dim objThisLoyaltyInfo As cLoyaltyInfo

        If m_arrCardLoyInfo.ContainsKey(objTransItem.CardNoUsed.ToLower) Then
            objThisLoyaltyInfo = CType(m_arrCardLoyInfo(objTransItem.CardNoUsed.ToLower), cLoyaltyInfo)
        Else
            ' The stored m_szCardNo keeps the original casing of that first line, and that value
            ' is later used to look up the card's loyalty totals.
            objThisLoyaltyInfo = New cLoyaltyInfo
            objThisLoyaltyInfo.m_szCardNo = objTransItem.CardNoUsed
            objThisLoyaltyInfo.m_lCustomerNo = objTransItem.CustomerNo
            objThisLoyaltyInfo.m_lSchemeNoUsed = objTransItem.SchemeNoUsed
            objThisLoyaltyInfo.m_bOffLine = objTransItem.OffLine
            objThisLoyaltyInfo.m_lClerkID = objTransItem.ClerkSoldItem
            objThisLoyaltyInfo.m_bOffLineSchemeType = objTransItem.OffLineSchemeType
            m_arrCardLoyInfo.Add(objTransItem.CardNoUsed.ToLower, objThisLoyaltyInfo)
        End If

        Return objThisLoyaltyInfo
    End Function

    ''' <summary>
    ''' Captures everything DoProcess needs while the transaction is still available, so the thread
    ''' never touches objTrans. Nothing is gathered unless the transaction reports at least one
    ''' loyalty card.
    ''' </summary>
    Public Sub New(ByRef objTrans As cTransaction, ByVal iTransactionPos As Integer, ByVal lTransNo As Long, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szAppPath As String, ByVal bFinal As Boolean, ByVal objThisEcr As cECRRec, ByVal szWebServiceUserName As String, ByVal szWebServicePassword As String, ByVal objLicenceInfo As cLicenceInfo, ByVal eLogType As cLog.eLogType, ByVal iSessionNo As Integer)
        m_eLogType = eLogType
        m_szCompany = szCompanyCode
        m_szLocation = szLocation
        m_iEcrNo = iEcrNo
        m_isessionNo = iSessionNo
        m_szAppPath = szAppPath
        m_bFinal = bFinal
        m_objThisEcr = objThisEcr
        m_szWebServiceUserName = szWebServiceUserName
        m_szWebServicePassword = szWebServicePassword
        m_objLicenceInfo = objLicenceInfo
        m_lTransNo = lTransNo

        Try
            ' Combines the business date with the current time. For example, business day 28 at
            ' 14:05:09 gives day 28 at 14:05:09. If building the value throws, the current date
            ' and time are used instead.
            m_dtDateTime = New DateTime(m_objThisEcr.BusinessDate.Year, m_objThisEcr.BusinessDate.Month, m_objThisEcr.BusinessDate.Day, Date.Now.Hour, Date.Now.Minute, Date.Now.Second)
        Catch ex As Exception
            m_dtDateTime = Date.Now
        End Try

        ' A Nothing transaction leaves the card table empty, so Start later returns False.
        If objTrans IsNot Nothing Then
            m_bTraining = objTrans.TrainingTrack
            m_bEngineer = objTrans.EngineerTrack
            Dim objCardLineItems As cLoyaltyInfo
            If objTrans.GetLoyaltyCards.Count > 0 Then
                'Any Loyalty Cards used
                Dim arrCardItems As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.LoyaltyCardUsed)
                ' Card-used lines are processed first, so when a card has one, that line supplies
                ' the card's customer, scheme and clerk fields in GetCardData.
                If arrCardItems IsNot Nothing Then
                    For Each objCardLineItem As cTransItem In arrCardItems
                        If objCardLineItem.ErrorCorrected = False Then
                            objCardLineItems = GetCardData(objCardLineItem)
                        End If
                    Next
                End If

                ' Gained stamps are collected per card. Error-corrected lines are left out here
                ' and in the loops that follow.
                Dim arrLoyStampGained As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.LoyaltyStampGained)
                If arrLoyStampGained IsNot Nothing Then
                    For Each objItem As cTransItem In arrLoyStampGained
                        If objItem.ErrorCorrected = False Then
                            objCardLineItems = GetCardData(objItem)
                            objCardLineItems.m_arrStampsGained.Add(objItem)
                        End If
                    Next
                End If

                ' Used stamps are collected per card in the same way.
                Dim arrLoyStampUsed As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.LoyaltyStampUsed)
                If arrLoyStampUsed IsNot Nothing Then
                    For Each objItem As cTransItem In arrLoyStampUsed
                        If objItem.ErrorCorrected = False Then
                            objCardLineItems = GetCardData(objItem)
                            objCardLineItems.m_arrStampsUsed.Add(objItem)
                        End If
                    Next
                End If

                ' Any Loyalty Bonus Offers Earned
                Dim arrBonusItems As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.LoyaltyBonusReward)
                ' Each bonus line adds one slot to its card's array. For example, two bonus lines
                ' on one card give length 1, then 2. The cash value comes from ItemPrice, the base
                ' cash value from PluWeight and the points from TotalValue.
                Dim iBonusArrayPos As Integer
                If arrBonusItems IsNot Nothing Then
                    iBonusArrayPos = 0
                    For Each objBonusLine As cTransItem In arrBonusItems
                        If objBonusLine.ErrorCorrected = False Then
                            objCardLineItems = GetCardData(objBonusLine)
                            If objCardLineItems.m_arrBonusLines Is Nothing Then
                                iBonusArrayPos = 0
                            Else
                                iBonusArrayPos = objCardLineItems.m_arrBonusLines.Length
                            End If
                            ReDim Preserve objCardLineItems.m_arrBonusLines(iBonusArrayPos)
                            objCardLineItems.m_arrBonusLines(iBonusArrayPos) = New cLoyaltyBonusOffer.cLoyaltyBonusRewardRec
                            objCardLineItems.m_arrBonusLines(iBonusArrayPos).m_szDescription = objBonusLine.Description
                            objCardLineItems.m_arrBonusLines(iBonusArrayPos).m_lBonusPoints = objBonusLine.TotalValue
                            objCardLineItems.m_arrBonusLines(iBonusArrayPos).m_lBonusOffset = objBonusLine.Offset
                            objCardLineItems.m_arrBonusLines(iBonusArrayPos).m_dCashValue = objBonusLine.ItemPrice
                            objCardLineItems.m_arrBonusLines(iBonusArrayPos).m_dBaseCashValue = objBonusLine.PluWeight
                        End If
                    Next
                End If
                ' Headers and detail lines are built only when at least one card was found by the
                ' loops above.
                If m_arrCardLoyInfo.Count > 0 Then
                    Dim dicEntry As DictionaryEntry
                    Dim dicItem As IDictionaryEnumerator = m_arrCardLoyInfo.GetEnumerator()
                    While dicItem.MoveNext()
                        dicEntry = dicItem.Current
                        objCardLineItems = CType(dicEntry.Value, cLoyaltyInfo)
                        cLog.Log(m_szAppPath, m_eLogType, "In cSendLoyaltyInfo NEW Step 1 Card: " & objCardLineItems.m_szCardNo)
                        ' If the transaction has no loyalty totals for this card, m_objHeader
                        ' stays Nothing and DoProcess writes no TRN file for it.
                        Dim objLoyaltyTransDEts As cTransactionItems.cLoyaltyInfo = objTrans.GetLoyaltyInfo(objCardLineItems.m_szCardNo, False)
                        If objLoyaltyTransDEts IsNot Nothing Then
                            objCardLineItems.m_objHeader = New SoapApis.Loyalty.TransHeader
                            objCardLineItems.m_objHeader.m_szCardNo = objCardLineItems.m_szCardNo
                            objCardLineItems.m_objHeader.m_lClerk = objCardLineItems.m_lClerkID
                            objCardLineItems.m_objHeader.m_lCustomer = objCardLineItems.m_lCustomerNo
                            objCardLineItems.m_objHeader.m_szLocation = m_szLocation
                            ' Bonus points are taken out of the available points. For example, 500
                            ' available with 50 bonus points gives a balance of 450.
                            objCardLineItems.m_objHeader.m_lPointsBalance = objLoyaltyTransDEts.PointsAvailable - objLoyaltyTransDEts.m_lBonusPoints
                            objCardLineItems.m_objHeader.m_iPointsGained = objLoyaltyTransDEts.m_lAwardedPoints
                            objCardLineItems.m_objHeader.m_iPointsUsed = objLoyaltyTransDEts.m_lUsedPoints
                            objCardLineItems.m_objHeader.m_dCashBalance = objLoyaltyTransDEts.CashAvailable
                            objCardLineItems.m_objHeader.m_dCashGained = objLoyaltyTransDEts.m_dAwardedCash
                            objCardLineItems.m_objHeader.m_dCashUsed = objLoyaltyTransDEts.m_dUsedCash
                            ' The same sale total is used for every card's header.
                            objCardLineItems.m_objHeader.m_dSalValue = objTrans.SaleTotal(False, True)
                            objCardLineItems.m_objHeader.m_iTillNo = m_iEcrNo
                            objCardLineItems.m_objHeader.m_lSchemeNoUsed = objCardLineItems.m_lSchemeNoUsed
                            objCardLineItems.m_objHeader.m_bOffLineTrans = objCardLineItems.m_bOffLine
                        End If
                        cLog.Log(m_szAppPath, m_eLogType, "In cSendLoyaltyInfo NEW Step 2 Card: " & objCardLineItems.m_szCardNo)
                    End While

                    ' Detail lines come from the transaction's cloned item list. Unlike the
                    ' loyalty lines above, they are not filtered on ErrorCorrected, and line types
                    ' other than the four cases are ignored.
                    Dim arrItems As ArrayList = objTrans.ClonedItemsArray
                    Dim iLinePos As Integer
                    If arrItems IsNot Nothing AndAlso arrItems.Count > 0 Then
                        iLinePos = 0
                        cLog.Log(m_szAppPath, m_eLogType, "In cSendLoyaltyInfo NEW Step 3a " & arrItems.Count & " items")

                        For Each objLine As cTransItem In arrItems
                            If Not objLine Is Nothing Then
                                Select Case objLine.LineType
                                    Case cTransItem.eLineTypes.Plu
                                        ' Each case grows the array by one slot. An array of
                                        ' length n is redimensioned to upper bound n, which gives
                                        ' length n+1, and the new line is stored at index n.
                                        If m_arrLines Is Nothing Then
                                            iLinePos = 0
                                        Else
                                            iLinePos = m_arrLines.Length
                                        End If
                                        ReDim Preserve m_arrLines(iLinePos)
                                        Dim objNewLine As New SoapApis.Loyalty.TransDetails
                                        objNewLine.m_eLineType = SoapApis.PosLinkLoyaltyWebService.eNumTransLineTypes.ltlPlu
                                        objNewLine.m_lOffset = objLine.Offset
                                        objNewLine.m_dQuantity = objLine.Quantity
                                        objNewLine.m_dSalValue = objLine.TotalValue
                                        objNewLine.m_lSalesGroup = objLine.SalesGroup
                                        objNewLine.m_lMajorGroup = objLine.MajorGroup
                                        objNewLine.m_dStockQty = objLine.StockQuantity
                                        objNewLine.m_iSeatingArea = objLine.SeatingArea
                                        objNewLine.m_dDiscount = objLine.Discount(True)
                                        objNewLine.m_szExInfo = String.Empty
                                        ' Only Plu lines carry the modifier number, price level
                                        ' and seating area.
                                        objNewLine.m_iModifier = objLine.ModifierNo
                                        objNewLine.m_iPriceLevel = objLine.PriceLevel
                                        m_arrLines(iLinePos) = objNewLine

                                    ' Negative lines are copied like Plu lines but without seating
                                    ' area, modifier or price level.
                                    Case cTransItem.eLineTypes.Neg

                                        If m_arrLines Is Nothing Then
                                            iLinePos = 0
                                        Else
                                            iLinePos = m_arrLines.Length
                                        End If
                                        ReDim Preserve m_arrLines(iLinePos)
                                        Dim objNewLine As New SoapApis.Loyalty.TransDetails
                                        objNewLine.m_eLineType = SoapApis.PosLinkLoyaltyWebService.eNumTransLineTypes.ltlNeg
                                        objNewLine.m_lOffset = objLine.Offset
                                        objNewLine.m_dQuantity = objLine.Quantity
                                        objNewLine.m_dSalValue = objLine.TotalValue
                                        objNewLine.m_lSalesGroup = objLine.SalesGroup
                                        objNewLine.m_lMajorGroup = objLine.MajorGroup
                                        objNewLine.m_dStockQty = objLine.StockQuantity
                                        objNewLine.m_dDiscount = objLine.Discount(True)
                                        objNewLine.m_szExInfo = String.Empty
                                        m_arrLines(iLinePos) = objNewLine

                                    Case cTransItem.eLineTypes.Voucher
                                        If m_arrLines Is Nothing Then
                                            iLinePos = 0
                                        Else
                                            iLinePos = m_arrLines.Length
                                        End If
                                        ReDim Preserve m_arrLines(iLinePos)
                                        Dim objNewLine As New SoapApis.Loyalty.TransDetails
                                        objNewLine.m_eLineType = SoapApis.PosLinkLoyaltyWebService.eNumTransLineTypes.ltlVoucher
                                        objNewLine.m_lOffset = objLine.Offset
                                        objNewLine.m_dQuantity = objLine.Quantity
                                        objNewLine.m_dSalValue = objLine.TotalValue
                                        objNewLine.m_lSalesGroup = objLine.SalesGroup
                                        objNewLine.m_lMajorGroup = objLine.MajorGroup
                                        ' Voucher lines put the voucher code used into the
                                        ' extra-information field.
                                        objNewLine.m_szExInfo = objLine.VoucherCodeUsed
                                        objNewLine.m_dStockQty = objLine.StockQuantity
                                        objNewLine.m_dDiscount = objLine.Discount(True)
                                        m_arrLines(iLinePos) = objNewLine
                                    ' Payment lines are copied with the payment line type and an
                                    ' empty extra-information field.
                                    Case cTransItem.eLineTypes.Pay
                                        If m_arrLines Is Nothing Then
                                            iLinePos = 0
                                        Else
                                            iLinePos = m_arrLines.Length
                                        End If
                                        ReDim Preserve m_arrLines(iLinePos)
                                        Dim objNewLine As New SoapApis.Loyalty.TransDetails
                                        objNewLine.m_eLineType = SoapApis.PosLinkLoyaltyWebService.eNumTransLineTypes.ltlPayment
                                        objNewLine.m_lOffset = objLine.Offset
                                        objNewLine.m_dQuantity = objLine.Quantity
                                        objNewLine.m_dSalValue = objLine.TotalValue
                                        objNewLine.m_lSalesGroup = objLine.SalesGroup
                                        objNewLine.m_lMajorGroup = objLine.MajorGroup
                                        objNewLine.m_dStockQty = objLine.StockQuantity
                                        objNewLine.m_dDiscount = objLine.Discount(True)
                                        objNewLine.m_szExInfo = String.Empty
                                        m_arrLines(iLinePos) = objNewLine
                                End Select
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Per-card accumulator filled by GetCardData and the constructor and read by DoProcess. The
    ''' stamp lists start as empty ArrayLists so items can be added without a Nothing check, while
    ''' the bonus array and the header stay Nothing until they are needed.
    ''' </summary>
    Private Class cLoyaltyInfo

        Public m_szCardNo As String
        Public m_lClerkID As Long
        Public m_lCustomerNo As Long
        Public m_lSchemeNoUsed As Long
        Public m_bOffLine As Boolean
        Public m_arrBonusLines() As cLoyaltyBonusOffer.cLoyaltyBonusRewardRec
        Public m_objHeader As SoapApis.Loyalty.TransHeader = Nothing
        Public m_arrStampsGained As New ArrayList
        Public m_arrStampsUsed As New ArrayList
        Public m_bOffLineSchemeType As Boolean
    End Class

End Class
