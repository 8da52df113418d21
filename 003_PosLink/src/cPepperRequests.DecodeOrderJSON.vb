' Decodes an order sent as JSON text into the current order object. Header fields are copied into
' its members first. Then each known array becomes line objects handed to AddItem, AddVoucherItem,
' AddReceiptText or AddKPText; the arrays cover sold items with their condiments and adjustments,
' order adjustments, payments, tips, age checks, several kinds of customer, table codes, vouchers,
' receipt and kitchen text, and charity donations. A single cSimpleJSONRead instance serves every
' lookup, and nested values are reached by passing element keys back into it. A failed check is
' recorded in the returned result but does not stop the decode, so every section is still read and
' added. The caller's terminal and clerk records may be changed along the way.
Imports Newtonsoft.Json
Imports EposWebComms.cWSWebClient
Imports System.Web
Imports System.Text
Imports EposDatabase.cSimpleJSONRead

Partial Public Class cPepperRequests
    Implements IDisposable


    Partial Public Class cPosLinkOrder

        ''' <summary>
        ''' Callers must test m_bError on the returned result, because a failed check does not end
        ''' the decode and the order's members and lines are filled in either way. objThisEcr may be
        ''' Nothing, and its EcrNo can be overwritten from the order. objAppClerk is ByRef and may
        ''' be replaced with a record taken from the clerk cache. The same objThisEcr reaches
        ''' SetPLUDefaults for every sold item and condiment.
        ''' </summary>
        Public Function DecodeOrderJSON(ByVal szJSON As String, ByRef objThisEcr As EposDatabase.cECRRec, ByRef objAppClerk As EposDatabase.cClerkRec) As cDecodePosLinkJSONResult
            ' The result starts with no error. The checks below can only set an error, never clear
            ' one, so a single failure anywhere leaves the whole decode flagged.
            Dim objResult As New cDecodePosLinkJSONResult
            ' Every later lookup goes through this one reader. The array loops pass each element
            ' key from ArrayFields back into it along with a field name, so nested objects are
            ' read without creating further readers.
            Dim objJSON As New EposDatabase.cSimpleJSONRead(szJSON, True)

            ' Header fields are copied straight into members. Only the keys tested with HasField
            ' below let the code tell an absent key apart from a sent default.
            m_szOrderID = objJSON.GetString("id")
            m_szibsOrderID = objJSON.GetString("ibsid")
            m_szUserID = objJSON.GetString("primaryUserId")
            m_szUserName = objJSON.GetString("primaryUserName")
            m_bisOpen = objJSON.GetBool("isOpen")
            m_szPinCode = objJSON.GetString("pin")
            m_iPrinterNo = objJSON.GetInteger("printerno")
            m_szPrintText = objJSON.GetString("printtext")
            m_szPassPhrase = objJSON.GetString("passphrase")
            m_szLocationID = objJSON.GetString("locationId")
            m_bIsTraining = objJSON.GetBool("istraining")
            m_bServiceChargeRemoved = objJSON.GetBool("serviceChargeRemoved")
            m_szIntegratorID = objJSON.GetString("integratorid")
            ' These two values use dotted key names. They drive the terminal and clerk updates
            ' further down, so both must be read before those blocks run.
            m_iTerminalNo = objJSON.GetInteger("saleprops.terminalid")
            m_lClerkId = objJSON.GetInteger("saleprops.clerkid")
            m_szTableRef = objJSON.GetString("TableRef")
            m_szTableBookingid = objJSON.GetString("TableBookingid")
            m_bForceSubTotal = objJSON.GetBool("ForceSubTotal")
            m_bAddWalkInBooking = objJSON.GetBool("AddWalkInBooking")

            ' The field handles and line objects are declared once and reused by every section.
            ' Each loop pass assigns a fresh New object, so no line carries values over from the
            ' previous one.
            Dim objField, objSubField, objSubSubField As EposDatabase.cSimpleJSONRead.cFieldRec
            Dim objItem, objCondiment As cPosLinkOrderItem
            ' Holds the raw text of "totalvalue" so that SetPLUDefaults gets the value as sent,
            ' alongside the double already parsed into m_dTotalValue.
            Dim szTotalValue As String

            ' If reading or converting printoption throws, the order falls back to eNone instead
            ' of the exception ending the decode.
            Try
                m_ePrintOption = CType(objJSON.GetInteger("printoption"), ePrintOption)
            Catch ex As Exception
                m_ePrintOption = ePrintOption.eNone
            End Try

            ' The order's terminal number replaces the caller's ECR number only when it lies
            ' between 1 and 253, an ECR record was passed, and the numbers differ. For example,
            ' terminalid 12 with EcrNo 5 sets EcrNo to 12, while 0 or 254 leave it unchanged. The
            ' change is made on the caller's record object.
            If m_iTerminalNo > 0 And m_iTerminalNo < 254 AndAlso objThisEcr IsNot Nothing AndAlso objThisEcr.EcrNo <> m_iTerminalNo Then
                objThisEcr.EcrNo = m_iTerminalNo
            End If

            ' Clerk resolution runs only for a positive clerk id. A lookup is needed when no clerk
            ' was passed in or when the passed clerk has a different id. For example, clerkid 7
            ' against a passed clerk 3 searches the cache for 7; if the cache has no clerk 7, the
            ' caller keeps clerk 3.
            Dim bFindClerk As Boolean
            Dim objClerk As EposDatabase.cClerkRec
            If m_lClerkId > 0 Then
                bFindClerk = False
                If objAppClerk IsNot Nothing Then
                    If objAppClerk.ClerkID <> m_lClerkId Then
                        bFindClerk = True
                    End If
                Else
                    bFindClerk = True
                End If
                If bFindClerk Then
                    objClerk = New EposDatabase.cClerk().FindCache(m_lClerkId)
                    If objClerk IsNot Nothing Then
                        ' The ByRef parameter is pointed at the Clone result, not at the object
                        ' FindCache returned.
                        objAppClerk = CType(objClerk.Clone(), EposDatabase.cClerkRec)
                    End If
                End If
            End If

            ' Service charge removal has three states. When the key is present, the boolean picks
            ' eRemove or eDontRemove. When the key is missing, the status is eNotSet, so later
            ' code can tell an explicit false apart from a value that was never sent.
            If objJSON.HasField("serviceChargeRemoved") Then
                If m_bServiceChargeRemoved Then
                    m_eRemoveServiceChargeStatus = eRemoveServiceChargeStatus.eRemove
                Else
                    m_eRemoveServiceChargeStatus = eRemoveServiceChargeStatus.eDontRemove
                End If
            Else
                m_eRemoveServiceChargeStatus = eRemoveServiceChargeStatus.eNotSet
            End If

            m_bIsRefund = objJSON.GetBool("isrefund")
            ' These integer codes are cast straight to their enums. Unlike printoption, the casts
            ' are not wrapped in Try.
            m_eOrderType = CType(objJSON.GetInteger("ordertype"), cStockNetConnection.enumOrderType)
            m_eTrackType = CType(objJSON.GetInteger("tracktype"), EposDatabase.cTransaction.eTrackType)
            m_lTrackOffset = objJSON.GetLong("trackoffset")
            m_iSeatingArea = objJSON.GetInteger("seatingarea")
            m_iTransPos = objJSON.GetInteger("transactionpos")
            m_szDeviceID = objJSON.GetString("deviceid")
            m_iPosLocation = objJSON.GetInteger("poslocation")
            m_szDeliveryLocation = objJSON.GetString("deliverylocation")
            m_dMinCookingTimeMins = objJSON.GetDouble("mincookingtimemins")
            m_bConfirmOnPos = objJSON.GetBool("confirmonpos")
            m_iCovers = objJSON.GetInteger("covers")
            ' The Specified flag comes from HasField, separately from the boolean value, so a
            ' caller can tell an absent key from one sent as false.
            m_bCalcSubTotalAdjustmentsFieldSpecified = objJSON.HasField("calcsubtotaladjustments")
            m_bCalcSubTotalAdjustments = objJSON.GetBool("calcsubtotaladjustments")
            m_eOrderStatus = CType(objJSON.GetInteger("orderstatus"), EposDatabase.cKioskOrders.cKioskOrdersRec.eStatusCode)
            m_szWebOrderDisplayNo = objJSON.GetString("weborderdisplayno")
            m_szWebOrderName = objJSON.GetString("webordername")
            m_szWebOrderPhone = objJSON.GetString("weborderphone")
            m_dtWebOrderCollectionTimeFrom = objJSON.GetDate("webordertimefrom")
            m_dtWebOrderCollectionTimeTo = objJSON.GetDate("webordertimeto")
            m_eWebOrderType = CType(objJSON.GetInteger("webordertype"), EposDatabase.cTransaction.eNumWebOrderType)
            ' Plays the same role for webordertype: it records whether the key was present,
            ' independent of the cast value above.
            m_bHasWebOrderType = objJSON.HasField("webordertype")
            ' Track info counts as supplied only when trackoffset and tracktype both come back as
            ' non-empty text. The text form is tested here, separately from the numeric reads
            ' above.
            m_bTrackInfoInJSON = False

            If objJSON.GetString("trackoffset").Length > 0 AndAlso objJSON.GetString("tracktype").Length > 0 Then
                m_bTrackInfoInJSON = True
            End If

            'sold items
            objField = objJSON.GetValue("transactionitems")
            ' Each sold item becomes a PLU line. Its own adjustments are attached before AddItem.
            ' Its condiments are read after AddItem and attached to the item through
            ' AddCondiments, not added to the order as lines of their own.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szItemKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_szLineKey = objJSON.GetString(szItemKey, "linekey")
                    objItem.m_lOffset = objJSON.GetLong(szItemKey, "offset")
                    objItem.m_iQuantity = objJSON.GetInteger(szItemKey, "quantity")
                    objItem.m_dStockQty = objJSON.GetDouble(szItemKey, "stockquantity")
                    objItem.m_szDescription = objJSON.GetString(szItemKey, "description")
                    objItem.m_iModiferNo = objJSON.GetInteger(szItemKey, "modifierno")
                    objItem.m_dTotalValue = objJSON.GetDouble(szItemKey, "totalvalue")
                    objItem.m_iPriceLevel = objJSON.GetInteger(szItemKey, "pricelevel")
                    objItem.m_bDeleted = objJSON.GetBool(szItemKey, "deleted")
                    objItem.m_szPepperReference = objJSON.GetString(szItemKey, "reference")
                    objItem.m_bIsOtherItem = objJSON.GetBool(szItemKey, "isotheritem")
                    objItem.m_bUsePosPrice = objJSON.GetBool(szItemKey, "useposprice")
                    objItem.m_iPrintGroupNo = objJSON.GetInteger(szItemKey, "printgroupno")
                    ' The line type is always ePlu, even for an "other item". The separate kind of
                    ' an "other item" is kept in m_iOtherItemType below.
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.ePlu
                    objItem.m_bItemHeld = objJSON.GetBool(szItemKey, "itemheld")
                    ' An otheritemtype that cannot be read or converted falls back to eNone, so
                    ' one bad value does not abort the item.
                    Try
                        objItem.m_iOtherItemType = CType(objJSON.GetInteger(szItemKey, "otheritemtype"), EposDatabase.cTransItem.eLineTypes)
                    Catch ex As Exception
                        objItem.m_iOtherItemType = EposDatabase.cTransItem.eLineTypes.eNone
                    End Try
                    szTotalValue = objJSON.GetString(szItemKey, "totalvalue")
                    ' SetPLUDefaults gets the item, the shared result (which it may mark in
                    ' error), the raw total text, False for a top-level item, and the terminal
                    ' record. It runs before the checks below, so any error it records takes
                    ' precedence over theirs.
                    SetPLUDefaults(objItem, objResult, szTotalValue, False, objThisEcr)
                    ' The guarded checks here and in later sections run only while no error is
                    ' recorded. Among them, the first failure keeps its message and later ones are
                    ' skipped.
                    If Not objResult.m_bError AndAlso Not EposDatabase.cUtilities.ValueCorrectDP(objItem.m_dTotalValue, 2) Then
                        objResult.m_bError = True
                        objResult.m_szError = "Invalid Item Value " & objItem.m_dTotalValue
                    End If
                    ' A top-level item needs an offset of at least 1 unless it is flagged
                    ' isotheritem. For example, offset 0 with isotheritem false gives "No Offset
                    ' Supplied For LineKey" followed by the line key. An "other item" may have
                    ' offset 0.
                    If Not objResult.m_bError AndAlso objItem.m_lOffset < 1 AndAlso Not objItem.m_bIsOtherItem Then
                        objResult.m_bError = True
                        objResult.m_szError = "No Offset Supplied For LineKey " & objItem.m_szLineKey
                    End If

                    ' Item adjustments are tied to their item by PluNo, which is set to the item's
                    ' offset. They point to another line through linkedlinekey, and their own
                    ' linekey goes into PluDiscLineGUID.
                    objSubField = objJSON.GetValue(szItemKey, "adjustmentitems")
                    If objSubField IsNot Nothing AndAlso objSubField.ArrayFields.Count > 0 Then
                        For Each szAdjKey As String In objSubField.ArrayFields
                            Dim objAdj As New cPosLinkAdjustmentTotal
                            objAdj.AdjustMentNo = objJSON.GetLong(szAdjKey, "offset")
                            objAdj.Value = objJSON.GetDouble(szAdjKey, "totalvalue")
                            objAdj.Key = objJSON.GetString(szAdjKey, "linkedlinekey")
                            objAdj.PluNo = objItem.m_lOffset
                            objAdj.PluDiscLineGUID = objJSON.GetString(szAdjKey, "linekey")
                            ' These two key checks are not guarded by m_bError, so when one fires
                            ' its message replaces any earlier one. If both keys are empty, "No
                            ' LineKey Supplied" is what remains. The adjustment is attached to the
                            ' item even when a key is missing.
                            If objAdj.Key.Length = 0 Then
                                objResult.m_bError = True
                                objResult.m_szError = "No LinkedLineKey Supplied"
                            End If
                            If objAdj.PluDiscLineGUID.Length = 0 Then
                                objResult.m_bError = True
                                objResult.m_szError = "No LineKey Supplied"
                            End If
                            objItem.AddAdjustMentTotal(objAdj)
                        Next
                    End If
                    ' The item goes to AddItem before its condiments are decoded; the condiments
                    ' are attached to this same objItem afterwards.
                    AddItem(objItem)

                    ' Condiments repeat the sold-item fields and can carry their own adjustment
                    ' lists.
                    objSubField = objJSON.GetValue(szItemKey, "condiments")
                    If objSubField IsNot Nothing AndAlso objSubField.ArrayFields.Count > 0 Then
                        For Each szCondKey As String In objSubField.ArrayFields
                            objCondiment = New cPosLinkOrderItem
                            objCondiment.m_szLineKey = objJSON.GetString(szCondKey, "linekey")
                            objCondiment.m_lOffset = objJSON.GetLong(szCondKey, "offset")
                            objCondiment.m_iQuantity = objJSON.GetInteger(szCondKey, "quantity")
                            objCondiment.m_dStockQty = objJSON.GetDouble(szCondKey, "stockquantity")
                            objCondiment.m_szDescription = objJSON.GetString(szCondKey, "description")
                            objCondiment.m_iModiferNo = objJSON.GetInteger(szCondKey, "modifierno")
                            objCondiment.m_dTotalValue = objJSON.GetDouble(szCondKey, "totalvalue")
                            objCondiment.m_iPriceLevel = objJSON.GetInteger(szCondKey, "pricelevel")
                            objCondiment.m_eLineType = EposDatabase.cTransItem.eLineTypes.ePlu
                            objCondiment.m_bDeleted = objJSON.GetBool(szCondKey, "deleted")
                            objCondiment.m_szPepperReference = objJSON.GetString(szCondKey, "reference")
                            objCondiment.m_bIsOtherItem = objJSON.GetBool(szCondKey, "isotheritem")
                            objCondiment.m_iPrintGroupNo = objJSON.GetInteger(szCondKey, "printgroupno")
                            objCondiment.m_bItemHeld = objJSON.GetBool(szCondKey, "itemheld")
                            objCondiment.m_bUsePosPrice = objJSON.GetBool(szCondKey, "useposprice")
                            Try
                                objCondiment.m_iOtherItemType = CType(objJSON.GetInteger(szCondKey, "otheritemtype"), EposDatabase.cTransItem.eLineTypes)
                            Catch ex As Exception
                                objCondiment.m_iOtherItemType = EposDatabase.cTransItem.eLineTypes.eNone
                            End Try
                            szTotalValue = objJSON.GetString(szCondKey, "totalvalue")
                            ' True tells SetPLUDefaults that this line is a condiment rather than
                            ' a top-level item.
                            SetPLUDefaults(objCondiment, objResult, szTotalValue, True, objThisEcr)
                            ' A condiment always needs an offset of at least 1, with no
                            ' isotheritem exemption. Here the offset check runs before the value
                            ' check, the reverse of the top-level order, so a condiment that fails
                            ' both reports the missing offset.
                            If Not objResult.m_bError AndAlso objCondiment.m_lOffset < 1 Then
                                objResult.m_bError = True
                                objResult.m_szError = "No Offset Supplied For LineKey " & objCondiment.m_szLineKey
                            End If
                            If Not objResult.m_bError AndAlso Not EposDatabase.cUtilities.ValueCorrectDP(objCondiment.m_dTotalValue, 2) Then
                                objResult.m_bError = True
                                objResult.m_szError = "Invalid Condiment Item Value " & objCondiment.m_dTotalValue
                            End If

                            ' Condiment adjustments follow the same rules as item adjustments, but
                            ' their PluNo is the condiment's own offset, not the parent item's.
                            objSubSubField = objJSON.GetValue(szCondKey, "adjustmentitems")
                            If objSubSubField IsNot Nothing AndAlso objSubSubField.ArrayFields.Count > 0 Then
                                For Each szCondAdjKey As String In objSubSubField.ArrayFields
                                    Dim objCondAdj As New cPosLinkAdjustmentTotal
                                    objCondAdj.AdjustMentNo = objJSON.GetLong(szCondAdjKey, "offset")
                                    objCondAdj.Value = objJSON.GetDouble(szCondAdjKey, "totalvalue")
                                    objCondAdj.Key = objJSON.GetString(szCondAdjKey, "linkedlinekey")
                                    objCondAdj.PluNo = objCondiment.m_lOffset
                                    objCondAdj.PluDiscLineGUID = objJSON.GetString(szCondAdjKey, "linekey")
                                    If objCondAdj.Key.Length = 0 Then
                                        objResult.m_bError = True
                                        objResult.m_szError = "No LinkedLineKey Supplied"
                                    End If
                                    If objCondAdj.PluDiscLineGUID.Length = 0 Then
                                        objResult.m_bError = True
                                        objResult.m_szError = "No LineKey Supplied"
                                    End If
                                    objCondiment.AddAdjustMentTotal(objCondAdj)
                                Next
                            End If
                            ' The condiment is attached after its adjustments, so the item
                            ' receives it fully built.
                            objItem.AddCondiments(objCondiment)
                        Next
                    End If
                Next
            End If

            'order adjustments
            objField = objJSON.GetValue("adjustmentitems")
            ' Order-level adjustments become eAdjustment lines. Besides the value, they carry
            ' reward id, voucher type and code, points used, the user id and the subtotal flag.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.m_lOffset = objJSON.GetLong(szKey, "offset")
                    objItem.m_iQuantity = objJSON.GetInteger(szKey, "quantity")
                    objItem.m_szDescription = objJSON.GetString(szKey, "description")
                    objItem.m_dTotalValue = objJSON.GetDouble(szKey, "totalvalue")
                    objItem.m_szPepperRewardID = objJSON.GetString(szKey, "awardId")
                    objItem.m_szPepperReference = objJSON.GetString(szKey, "reference")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    objItem.UserId = objJSON.GetString(szKey, "userid")
                    objItem.m_iVoucherSystem = objJSON.GetInteger(szKey, "vouchertype")
                    objItem.m_szvouchercode = objJSON.GetString(szKey, "vouchercode")
                    objItem.m_iCardPointsUsed = objJSON.GetInteger(szKey, "cardpointsused")
                    objItem.m_bSubTotalAdjustment = objJSON.GetBool(szKey, "subtotaladjustment")
                    ' m_bDirectSpecified is set only when directdiscount comes back as non-empty
                    ' text, which separates a missing key from an explicit false.
                    ' m_bDirectDiscount holds the parsed boolean either way.
                    If objJSON.GetString(szKey, "directdiscount").Length > 0 Then
                        objItem.m_bDirectSpecified = True
                    End If
                    objItem.m_bDirectDiscount = objJSON.GetBool(szKey, "directdiscount")
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eAdjustment
                    ' Every adjustment needs an offset of at least 1. The offset is checked before
                    ' the value.
                    If Not objResult.m_bError AndAlso objItem.m_lOffset < 1 Then
                        objResult.m_bError = True
                        objResult.m_szError = "No Offset Supplied For LineKey " & objItem.m_szLineKey
                    End If
                    If Not objResult.m_bError AndAlso Not EposDatabase.cUtilities.ValueCorrectDP(objItem.m_dTotalValue, 2) Then
                        objResult.m_bError = True
                        objResult.m_szError = "Invalid Adjustment Value " & objItem.m_dTotalValue
                    End If
                    ' For this and every later non-PLU line, SetLineDefaults runs after validation
                    ' and before AddItem.
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'track spend limit
            objField = objJSON.GetValue("trackspendlimit")
            ' The spend limit is a single object, not an array, so its fields are read by passing
            ' its own key name as the element key. When present it adds exactly one
            ' eTrackSpendLimit line, with quantity fixed at 1 and blank description and reference.
            If objField IsNot Nothing Then
                objItem = New cPosLinkOrderItem
                objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eTrackSpendLimit
                objItem.m_szLineKey = objJSON.GetString("trackspendlimit", "linekey")
                objItem.m_iQuantity = 1
                objItem.m_szDescription = ""
                objItem.m_dTotalValue = objJSON.GetDouble("trackspendlimit", "totalvalue")
                objItem.m_szPepperReference = ""
                ' The warn-at percentage is carried in m_lSalesGroup, because this line type has
                ' no field of its own for it.
                objItem.m_lSalesGroup = objJSON.GetLong("trackspendlimit", "warnatpercent")
                objItem.m_bDeleted = objJSON.GetBool("trackspendlimit", "deleted")
                If Not objResult.m_bError AndAlso Not EposDatabase.cUtilities.ValueCorrectDP(objItem.m_dTotalValue, 2) Then
                    objResult.m_bError = True
                    objResult.m_szError = "Invalid TrackSpend Value " & objItem.m_dTotalValue
                End If
                SetLineDefaults(objItem)
                AddItem(objItem)
            End If

            'payments
            objField = objJSON.GetValue("paymentitems")
            ' Each payment becomes either a change line or a media line, with card, authorisation,
            ' currency and reference details copied across.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.m_lOffset = objJSON.GetLong(szKey, "offset")
                    objItem.m_iQuantity = objJSON.GetInteger(szKey, "quantity")
                    objItem.m_szDescription = objJSON.GetString(szKey, "description")
                    objItem.m_dTotalValue = objJSON.GetDouble(szKey, "totalvalue")
                    objItem.m_szPepperRewardID = objJSON.GetString(szKey, "awardId")
                    objItem.m_szPepperReference = objJSON.GetString(szKey, "reference")
                    objItem.m_szTransactionRef = objJSON.GetString(szKey, "transactionref")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    objItem.m_szAuthCode = objJSON.GetString(szKey, "authcode")
                    objItem.m_dtAuthDateTime = objJSON.GetDate(szKey, "authdatetime")
                    objItem.m_szPaymentCardType = objJSON.GetString(szKey, "cardscheme")
                    objItem.CardNo = objJSON.GetString(szKey, "cardno")
                    objItem.m_szCurrencyCode = objJSON.GetString(szKey, "currencycode")
                    objItem.m_szCardIssueCode = objJSON.GetString(szKey, "cardissuecode")
                    objItem.m_iLookupType = objJSON.GetInteger(szKey, "lookuptype")
                    objItem.m_szReference = objJSON.GetString(szKey, "posreference")
                    ' The ischange flag picks the line type, and that choice decides whether a
                    ' negative value is accepted. For example, -5.00 with ischange false fails
                    ' with "Media Cannot Have Negative Value", while the same value with ischange
                    ' true passes this check.
                    If objJSON.GetBool(szKey, "ischange") Then
                        objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eChange
                    Else
                        objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eMedia
                    End If
                    If Not objResult.m_bError AndAlso objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eMedia AndAlso objItem.m_dTotalValue < 0 Then
                        objResult.m_bError = True
                        objResult.m_szError = "Media Cannot Have Negative Value"
                    End If
                    ' The value check is skipped when the negative-media check has already failed,
                    ' so its message does not replace that one.
                    If Not objResult.m_bError AndAlso Not EposDatabase.cUtilities.ValueCorrectDP(objItem.m_dTotalValue, 2) Then
                        objResult.m_bError = True
                        objResult.m_szError = "Invalid Payment Value " & objItem.m_dTotalValue
                    End If
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'tips
            objField = objJSON.GetValue("tips")
            ' Tips only get the value check. Unlike items and adjustments, they need no offset.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eTip
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.m_iQuantity = objJSON.GetInteger(szKey, "quantity")
                    objItem.m_szDescription = objJSON.GetString(szKey, "description")
                    objItem.m_dTotalValue = objJSON.GetDouble(szKey, "totalvalue")
                    objItem.m_szPepperReference = objJSON.GetString(szKey, "reference")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    If Not objResult.m_bError AndAlso Not EposDatabase.cUtilities.ValueCorrectDP(objItem.m_dTotalValue, 2) Then
                        objResult.m_bError = True
                        objResult.m_szError = "Invalid Tip Value " & objItem.m_dTotalValue
                    End If
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'age verification
            objField = objJSON.GetValue("ageVerification")
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    ' A checkType of 1 gives eAgeCheck, and any other number gives
                    ' eAgeVerification. The age is held in m_lOffset and the check time in
                    ' m_dtAuthDateTime, reusing fields of the general line object.
                    If objJSON.GetInteger(szKey, "checkType") = 1 Then
                        objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eAgeCheck
                    Else
                        objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eAgeVerification
                    End If
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.m_lOffset = objJSON.GetLong(szKey, "age")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    objItem.m_dtAuthDateTime = objJSON.GetDate(szKey, "dateTime")
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'loyalty customers
            objField = objJSON.GetValue("5loyaltycustomers")
            ' These customer lines carry only identifiers, a display name and the deleted flag, so
            ' no value checks apply.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eLoyaltyCustomer
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.CardNo = objJSON.GetString(szKey, "cardno")
                    objItem.OrderID = objJSON.GetString(szKey, "orderid")
                    objItem.UserId = objJSON.GetString(szKey, "userid")
                    objItem.m_szDescription = objJSON.GetString(szKey, "name")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'pepper customers
            objField = objJSON.GetValue("peppercustomers")
            Dim iReward As Integer
            ' Each customer in this list becomes a customer line that carries points, balance,
            ' photo and a list of available rewards.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.ePepperCustomer
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.OrderID = objJSON.GetString(szKey, "orderid")
                    objItem.UserId = objJSON.GetString(szKey, "userid")
                    objItem.LocationId = objJSON.GetString(szKey, "locationid")
                    objItem.PinCode = objJSON.GetString(szKey, "pincode")
                    objItem.PassPhrase = objJSON.GetString(szKey, "passphrase")
                    objItem.PhotoBase64 = objJSON.GetString(szKey, "photo")
                    objItem.m_lPoints = objJSON.GetLong(szKey, "points")
                    objItem.m_dTotalValue = objJSON.GetDouble(szKey, "balance")
                    objItem.m_szDescription = objJSON.GetString(szKey, "fullname")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    ' An empty linekey falls back to the user id, so a customer sent without a key
                    ' can still be identified.
                    If objItem.m_szLineKey.Length = 0 Then
                        objItem.m_szLineKey = objItem.UserId
                    End If
                    objSubField = objJSON.GetValue(szKey, "rewards")
                    If objSubField IsNot Nothing AndAlso objSubField.ArrayFields.Count > 0 Then
                        ' The reward array grows by one slot per reward through ReDim Preserve.
                        ' The index is taken from the current length on each pass, so the reset
                        ' before the loop is overwritten every time, and rewards end up in the
                        ' order they were sent.
                        iReward = 0
                        For Each szRewardKey As String In objSubField.ArrayFields
                            If objItem.m_arrRewards Is Nothing Then
                                iReward = 0
                            Else
                                iReward = objItem.m_arrRewards.Length
                            End If
                            ReDim Preserve objItem.m_arrRewards(iReward)
                            objItem.m_arrRewards(iReward) = New EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult
                            objItem.m_arrRewards(iReward).RedemptionType = objJSON.GetString(szRewardKey, "RedemptionType")
                            ' The redemption token arrives as text and is converted with
                            ' StringToInt before it is stored as the adjustment number.
                            objItem.m_arrRewards(iReward).m_lAdjustMentNo = EposDatabase.cUtilities.StringToInt(objJSON.GetString(szRewardKey, "RedemptionToken"))
                            objItem.m_arrRewards(iReward).Description = objJSON.GetString(szRewardKey, "title")
                            objItem.m_arrRewards(iReward).ID = objJSON.GetString(szRewardKey, "id")
                            objItem.m_arrRewards(iReward).RewardType = objJSON.GetString(szRewardKey, "type")
                            objItem.m_arrRewards(iReward).m_bMulti = objJSON.GetBool(szRewardKey, "multi")
                            objItem.m_arrRewards(iReward).m_lQtyAllowed = objJSON.GetInteger(szRewardKey, "available")
                            objItem.m_arrRewards(iReward).m_lCost = objJSON.GetInteger(szRewardKey, "cost")
                            ' Stores the reward's 1-based position in the list. For example, the
                            ' third reward gets index 2 and m_lLongData 3.
                            objItem.m_arrRewards(iReward).m_lLongData = iReward + 1
                            objItem.m_arrRewards(iReward).m_bAutoApply = objJSON.GetBool(szRewardKey, "autoapply")
                            ' A multi reward always has its allowed quantity forced to 1. For
                            ' example, multi true with available 5 leaves m_lQtyAllowed at 1.
                            If objItem.m_arrRewards(iReward).m_bMulti Then
                                objItem.m_arrRewards(iReward).m_lQtyAllowed = 1
                            End If
                        Next
                    End If
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'atreemo customers
            objField = objJSON.GetValue("atreemocustomers")
            ' Customer lines identified by card number and customer id. No value checks apply, and
            ' the linekey is not given a fallback.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eAtreemoCustomer
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.CardNo = objJSON.GetString(szKey, "cardno")
                    objItem.UserId = objJSON.GetString(szKey, "customerid")
                    objItem.m_szDescription = objJSON.GetString(szKey, "description")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'eagle eye stamp customers
            objField = objJSON.GetValue("eagleEyeStampCustomers")
            ' Customer lines identified by card number only. Like the list below, they differ in
            ' line type alone.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eEagleEyeStampCustomer
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.CardNo = objJSON.GetString(szKey, "cardno")
                    objItem.m_szDescription = objJSON.GetString(szKey, "description")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'eagle eye reward customers
            objField = objJSON.GetValue("eagleEyeRewardCustomers")
            ' Same shape as the list above but with a different line type, so they must be kept
            ' separate.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eEagleEyeRewardCustomer
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.CardNo = objJSON.GetString(szKey, "cardno")
                    objItem.m_szDescription = objJSON.GetString(szKey, "description")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'table codes
            objField = objJSON.GetValue("tablecodes")
            ' Table codes reuse the customer-line fields: card number, order id, user id and name.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eTableCode
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.CardNo = objJSON.GetString(szKey, "cardno")
                    objItem.OrderID = objJSON.GetString(szKey, "orderid")
                    objItem.UserId = objJSON.GetString(szKey, "userid")
                    objItem.m_szDescription = objJSON.GetString(szKey, "name")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'stocklink loyalty
            objField = objJSON.GetValue("stocklinkloyalty")
            ' These loyalty lines carry a card number and a name, and become eLoyalty lines.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eLoyalty
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.CardNo = objJSON.GetString(szKey, "cardno")
                    objItem.m_szDescription = objJSON.GetString(szKey, "name")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            'vouchers
            objField = objJSON.GetValue("vouchers")
            Dim objVoucher As cPosLinkVoucherItem
            ' Vouchers go to their own list through AddVoucherItem, not to the order lines. An
            ' empty linekey is replaced by a new GUID, so two vouchers sent without keys still get
            ' different keys. The total is read as a double and converted with CDec, and no value
            ' check is applied.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objVoucher = New cPosLinkVoucherItem
                    objVoucher.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    If objVoucher.m_szLineKey.Length = 0 Then
                        objVoucher.m_szLineKey = Guid.NewGuid().ToString()
                    End If
                    objVoucher.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    objVoucher.m_iVoucherSystem = objJSON.GetInteger(szKey, "vouchertype")
                    objVoucher.m_szVoucherCode = objJSON.GetString(szKey, "vouchercode")
                    objVoucher.m_dTotalValue = CDec(objJSON.GetDouble(szKey, "totalvalue"))
                    AddVoucherItem(objVoucher)
                Next
            End If

            'receipt text
            objField = objJSON.GetValue("receipttext")
            Dim objReceiptText As cPosLinkReceiptTextItem
            Dim iLine As Integer
            ' Each receipt text entry holds a list of formatted lines. An entry without a linekey
            ' gets a new GUID, the same way vouchers do.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objReceiptText = New cPosLinkReceiptTextItem
                    objReceiptText.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objReceiptText.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    If objReceiptText.m_szLineKey.Length = 0 Then
                        objReceiptText.m_szLineKey = Guid.NewGuid().ToString()
                    End If
                    objSubField = objJSON.GetValue(szKey, "textlines")
                    If objSubField IsNot Nothing AndAlso objSubField.ArrayFields.Count > 0 Then
                        For Each szLineKey As String In objSubField.ArrayFields
                            If objReceiptText.m_arrLines Is Nothing Then
                                iLine = 0
                            Else
                                iLine = objReceiptText.m_arrLines.Length
                            End If
                            ' Lines are appended one slot at a time, taking the index from the
                            ' current array length, so they keep the order they were sent in.
                            ReDim Preserve objReceiptText.m_arrLines(iLine)
                            objReceiptText.m_arrLines(iLine) = New EposDatabase.cTransaction.cPrintText
                            objReceiptText.m_arrLines(iLine).m_szText = objJSON.GetString(szLineKey, "text")
                            ' The integer is cast to System.Drawing.StringAlignment, where 0 is
                            ' Near, 1 is Center and 2 is Far.
                            objReceiptText.m_arrLines(iLine).m_eJustify = CType(objJSON.GetInteger(szLineKey, "justify"), StringAlignment)
                            objReceiptText.m_arrLines(iLine).m_bBold = objJSON.GetBool(szLineKey, "bold")
                            objReceiptText.m_arrLines(iLine).m_bDBLHeight = objJSON.GetBool(szLineKey, "dblheight")
                            objReceiptText.m_arrLines(iLine).m_bDBLWidth = objJSON.GetBool(szLineKey, "dblwidth")
                        Next
                    End If
                    ' The entry is added even when it has no text lines, in which case m_arrLines
                    ' stays Nothing.
                    AddReceiptText(objReceiptText)
                Next
            End If

            'kitchen printer text
            objField = objJSON.GetValue("kptext")
            Dim objKPText As cPosLinkReceiptTextItem
            Dim iKPLine As Integer
            ' Kitchen printer text has the same shape as receipt text. It uses its own line
            ' counter and is passed to AddKPText instead of AddReceiptText.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objKPText = New cPosLinkReceiptTextItem
                    objKPText.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objKPText.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    If objKPText.m_szLineKey.Length = 0 Then
                        objKPText.m_szLineKey = Guid.NewGuid().ToString()
                    End If
                    objSubField = objJSON.GetValue(szKey, "textlines")
                    If objSubField IsNot Nothing AndAlso objSubField.ArrayFields.Count > 0 Then
                        For Each szLineKey As String In objSubField.ArrayFields
                            If objKPText.m_arrLines Is Nothing Then
                                iKPLine = 0
                            Else
                                iKPLine = objKPText.m_arrLines.Length
                            End If
                            ReDim Preserve objKPText.m_arrLines(iKPLine)
                            objKPText.m_arrLines(iKPLine) = New EposDatabase.cTransaction.cPrintText
                            objKPText.m_arrLines(iKPLine).m_szText = objJSON.GetString(szLineKey, "text")
                            objKPText.m_arrLines(iKPLine).m_eJustify = CType(objJSON.GetInteger(szLineKey, "justify"), StringAlignment)
                            objKPText.m_arrLines(iKPLine).m_bBold = objJSON.GetBool(szLineKey, "bold")
                            objKPText.m_arrLines(iKPLine).m_bDBLHeight = objJSON.GetBool(szLineKey, "dblheight")
                            objKPText.m_arrLines(iKPLine).m_bDBLWidth = objJSON.GetBool(szLineKey, "dblwidth")
                        Next
                    End If
                    AddKPText(objKPText)
                Next
            End If

            'charity donations
            objField = objJSON.GetValue("charitydonations")
            ' Charity donations become eCharityDonation lines. Like tips, they get the value check
            ' but no offset check.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each szKey As String In objField.ArrayFields
                    objItem = New cPosLinkOrderItem
                    objItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.eCharityDonation
                    objItem.m_szLineKey = objJSON.GetString(szKey, "linekey")
                    objItem.m_iQuantity = objJSON.GetInteger(szKey, "quantity")
                    objItem.m_szDescription = objJSON.GetString(szKey, "description")
                    objItem.m_dTotalValue = objJSON.GetDouble(szKey, "totalvalue")
                    objItem.m_szPepperReference = objJSON.GetString(szKey, "reference")
                    objItem.m_bDeleted = objJSON.GetBool(szKey, "deleted")
                    If Not objResult.m_bError AndAlso Not EposDatabase.cUtilities.ValueCorrectDP(objItem.m_dTotalValue, 2) Then
                        objResult.m_bError = True
                        objResult.m_szError = "Invalid Charity Donation Value " & objItem.m_dTotalValue
                    End If
                    SetLineDefaults(objItem)
                    AddItem(objItem)
                Next
            End If

            ' The result is returned whether or not a check failed. By this point the order's
            ' members and lines have already been filled in from the JSON.
            Return objResult
        End Function

    End Class


End Class
