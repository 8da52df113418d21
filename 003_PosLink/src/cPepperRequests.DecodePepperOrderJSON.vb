' Decodes one order from a JSON string into a cPosLinkOrder: header fields, product lines,
' order-level adjustments, payments, tips, customers, loyalty cards and vouchers. Each section is
' read in turn through a single cSimpleJSONRead. Product lines with a parent reference are held
' back until every item has been read, then attached as condiments to their parent. Order-level
' adjustments are read after the items because AllocateAdjInfo copies their details onto item
' adjustments that name them as parent. The nested classes hold the decoded lines, adjustment
' totals and vouchers that later code reads back from the order.
Imports System.Security.Cryptography
Imports EposDatabase.cTransItem
Imports EposDatabase.cTransaction
Imports EposDatabase.cTransactionItems
Imports EposDatabase.cTransactionItems.cLoyaltyInfo
Imports EposDatabase.cKioskOrders.cKioskOrdersRec
Imports Newtonsoft.Json
Imports EposDatabase
Imports System.Security
Imports System.Text
Partial Public Class cPepperRequests
    Implements IDisposable

    Partial Public Class cPosLinkOrder

        ''' <summary>
        ''' Sections are decoded in a fixed order: header, items with their condiment pass, order
        ''' adjustments, payments, tips, customers, loyalty, vouchers. Decoded data lands in this
        ''' order's own fields and lists through AddItem and AddVoucherItem. The returned
        ''' cDecodePosLinkJSONResult is the object created on entry.
        ''' </summary>
        Public Function DecodePepperOrderJSON(ByVal szJSON As String) As cDecodePosLinkJSONResult

            Dim rtnValue As New cDecodePosLinkJSONResult
            Dim objFieldList As cSimpleJSONRead.cFieldRec
            Dim objPepperItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
            Dim objParent As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
            Dim objAdjList As cSimpleJSONRead.cFieldRec

            Dim szAdjType As String
            ' Every later read goes through this one reader; array elements are addressed by the
            ' key strings it returns in ArrayFields, which are passed back as the first argument
            ' of the Get calls.
            Dim objJSONR As New cSimpleJSONRead(szJSON, True)

            ' Header values are read from the top level of the document and stored straight into
            ' the order's fields, with no validation at this point.
            m_szOrderID = objJSONR.GetString("id")
            m_szibsOrderID = objJSONR.GetString("ibsid")
            m_szUserID = objJSONR.GetString("primaryUserId")
            m_szUserName = objJSONR.GetString("primaryUserName")
            m_bisOpen = objJSONR.GetBool("isOpen")
            m_szPinCode = objJSONR.GetString("pin")
            m_szPassPhrase = objJSONR.GetString("passphrase")
            m_szLocationID = objJSONR.GetString("locationId")
            m_bIsTraining = objJSONR.GetBool("istraining")
            m_bServiceChargeRemoved = objJSONR.GetBool("serviceChargeRemoved")
            m_szIntegratorID = objJSONR.GetString("integratorid")
            ''SS-54
            If objJSONR.HasField("serviceChargeRemoved") Then
                ' A Boolean alone cannot tell an absent field from false, so HasField picks
                ' between eNotSet and the two explicit choices. In this branch the field is
                ' present, and true means the service charge is removed.
                If m_bServiceChargeRemoved = True Then
                    m_eRemoveServiceChargeStatus = eRemoveServiceChargeStatus.eRemove
                Else
                    m_eRemoveServiceChargeStatus = eRemoveServiceChargeStatus.eDontRemove
                End If
            Else
                m_eRemoveServiceChargeStatus = eRemoveServiceChargeStatus.eNotSet
            End If

            m_bIsRefund = objJSONR.GetBool("isrefund")
            ' Order type and track type arrive as integers and are assigned directly to
            ' enumeration fields, so the JSON numbers must match the enumeration's values.
            m_eOrderType = objJSONR.GetInteger("ordertype")

            m_eTrackType = objJSONR.GetInteger("tracktype")
            m_lTrackOffset = objJSONR.GetLong("trackoffset")
            m_iSeatingArea = objJSONR.GetInteger("seatingarea")
            m_iTransPos = objJSONR.GetInteger("transactionpos")
            m_szDeviceID = objJSONR.GetString("deviceid")
            m_iPosLocation = objJSONR.GetInteger("poslocation")
            m_szDeliveryLocation = objJSONR.GetString("deliverylocation")

            '***************************************************************************
            'Loop through the items

            Dim lPluNo As Long
            Dim iModNO As Integer

            ' Lines that name a parent are collected here rather than added at once, so a child
            ' can appear in the array before its parent and still be attached.
            Dim objCondimentList As New ArrayList()

            ' When the items array is absent, both the item loop and the condiment pass below are
            ' skipped.
            objFieldList = objJSONR.GetValue("items")

            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then
                    For Each iDX As String In objFieldList.ArrayFields

                        Dim arrID() As String
                        Dim szID As String
                        ' iDX is the reader's key for this array element, not a numeric index.
                        szID = objJSONR.GetString(iDX, "productid")


                        ' The product id holds a PLU and an optional modifier separated by a
                        ' slash. For example, "1234/2" gives PLU 1234 and modifier 2, while "1234"
                        ' gives PLU 1234 and the default modifier 1.
                        arrID = szID.Split("/")
                        lPluNo = cUtilities.StringToLong(arrID(0))
                        iModNO = 1
                        If arrID.Length > 1 Then
                            iModNO = cUtilities.StringToLong(arrID(1))
                        End If

                        ' Elements whose PLU part is not a positive number are skipped entirely,
                        ' including their adjustments and any condiments that would name them.
                        If lPluNo > 0 Then
                            objPepperItem = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                            ' referenceId becomes the line key that child lines match through
                            ' their parentReferenceId in the condiment pass.
                            objPepperItem.m_szLineKey = objJSONR.GetString(iDX, "referenceId")
                            objPepperItem.m_szParentLineKey = objJSONR.GetString(iDX, "parentReferenceId")
                            objPepperItem.m_lOffset = lPluNo
                            objPepperItem.m_iModiferNo = iModNO
                            objPepperItem.m_lPepperLineID = objJSONR.GetLong(iDX, "id")
                            objPepperItem.m_iQuantity = objJSONR.GetInteger(iDX, "quantity")
                            objPepperItem.m_szDescription = objJSONR.GetString(iDX, "productName")

                            ' The JSON cost is per unit, so the line total is cost times quantity.
                            ' For example, cost 2.50 with quantity 3 gives 7.50.
                            objPepperItem.m_dTotalValue = objJSONR.GetDouble(iDX, "cost") * objPepperItem.m_iQuantity
                            objPepperItem.m_iPriceLevel = objJSONR.GetInteger(iDX, "pricelevel")
                            objPepperItem.m_bDeleted = objJSONR.GetBool(iDX, "deleted")

                            objPepperItem.m_szPepperReference = objJSONR.GetString(iDX, "reference")
                            objPepperItem.m_bIsOtherItem = objJSONR.GetBool(iDX, "isotheritem")
                            objPepperItem.m_eLineType = eLineTypes.ltPlu
                            objPepperItem.m_dTax = objJSONR.GetDouble(iDX, "taxAdded")
                            ' If reading otheritemtype throws, the line falls back to ltNoSale
                            ' rather than aborting the whole decode.
                            Try
                                objPepperItem.m_iOtherItemType = objJSONR.GetInteger(iDX, "otheritemtype")

                            Catch ex As Exception
                                objPepperItem.m_iOtherItemType = eLineTypes.ltNoSale

                            End Try

                            '****************************************************
                            'Loop through Adjustments
                            'Item level adjustments are via 'adjustment ID'
                            objAdjList = objJSONR.GetValue(iDX, "adjustments")


                            ' Item-level adjustments are read in two ways. REFUND entries only add
                            ' to the item's refunded quantity. CHARGE and DISCOUNT entries become
                            ' adjustment totals attached to the item.
                            If Not objAdjList Is Nothing Then
                                If objAdjList.ArrayFields.Count > 0 Then
                                    For Each iAdjK As String In objAdjList.ArrayFields

                                        ' The type is compared exactly as sent, without the
                                        ' ToUpper used for order-level adjustments, so "refund" in
                                        ' lower case would match no case here.
                                        szAdjType = objJSONR.GetString(iAdjK, "type")

                                        Select Case szAdjType
                                            Case "REFUND"
                                                ' Several REFUND entries accumulate. For example,
                                                ' refunds of 1 and 2 on an item of quantity 4 leave
                                                ' RefundQtyAvailable at 1.
                                                objPepperItem.m_iRefundQty += objJSONR.GetInteger(iAdjK, "quantity")

                                            Case "CHARGE", "DISCOUNT"

                                                Dim funAdjustment As New cPosLinkAdjustmentTotal

                                                ' externalCodeId is only the starting adjustment
                                                ' number. AllocateAdjInfo overwrites it when an
                                                ' order-level adjustment whose id equals parentId is
                                                ' decoded later.
                                                funAdjustment.AdjustMentNo = objJSONR.GetLong(iAdjK, "externalCodeId")
                                                funAdjustment.Value = objJSONR.GetDouble(iAdjK, "value")
                                                funAdjustment.Key = objJSONR.GetString(iAdjK, "linkedlinekey")
                                                ' The adjustment records the PLU of the item it
                                                ' belongs to, so it can be matched back to the
                                                ' product after the line is added.
                                                funAdjustment.PluNo = objPepperItem.m_lOffset
                                                ' parentId is the link AllocateAdjInfo uses; a value
                                                ' of zero or less never matches, so such adjustments
                                                ' keep the values read here.
                                                funAdjustment.ParentAdjustmentId = objJSONR.GetLong(iAdjK, "parentId")
                                                'odd pepper logic, uses an adjustment record, which has a linekey field
                                                'for some reason, which is actually the item linekey and not the adjustment line key!
                                                funAdjustment.PluDiscLineGUID = objJSONR.GetString(iAdjK, "linekey")
                                                objPepperItem.AddAdjustMentTotal(funAdjustment)

                                        End Select
                                    Next

                                End If
                            End If

                            '****************************************************
                            If objPepperItem.m_szParentLineKey.Length > 0 Then
                                ' A non-empty parent reference marks a condiment, which waits for
                                ' the second pass instead of becoming a top-level line.
                                objCondimentList.Add(objPepperItem)
                            Else
                                ' Top-level items are added in the order they appear in the JSON.
                                AddItem(objPepperItem)

                            End If
                        End If

                    Next

                End If

                ' Second pass: each held-back line is attached to the first top-level item whose
                ' line key equals its parent reference.
                If objCondimentList.Count > 0 Then
                    For Each objParent In objCondimentList
                        Dim boolFound As Boolean = False
                        ' Only lines already in m_arrItems are searched, so a parent must itself
                        ' be a top-level item that passed the PLU check.
                        For Each objPepperItem In m_arrItems

                            If objPepperItem.m_szLineKey = objParent.m_szParentLineKey Then
                                objPepperItem.AddCondiments(objParent)
                                boolFound = True
                                Exit For

                            End If
                        Next
                        ' A condiment whose parent is not found is not dropped; it is added as an
                        ' ordinary top-level line instead.
                        If Not boolFound Then
                            AddItem(objParent)
                        End If

                    Next
                End If


            End If

            '****************************************************************
            'Loop through the order level adjustments
            'Order level adjustments relate as a charge to the bill via pluNo
            '*****************************************************************


            objFieldList = objJSONR.GetValue("adjustments")


            ' Order-level adjustments are decoded after all items, because AllocateAdjInfo
            ' searches the items' adjustment totals, which must already be filled in.
            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then
                    For Each iDX As String In objFieldList.ArrayFields

                        szAdjType = objJSONR.GetString(iDX, "type")

                        ' The type is upper-cased before matching. REFUND is deliberately ignored,
                        ' and any other type falls through the Select without adding a line.
                        Select Case szAdjType.ToUpper
                            Case "REFUND"
                                ''ignore
                            Case "TIP"
                                ' A tip takes its offset from the "offset" field, while charges
                                ' and discounts take it from "externalCodeId".
                                objPepperItem = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                                objPepperItem.m_lPepperLineID = objJSONR.GetLong(iDX, "id")
                                objPepperItem.m_szLineKey = objJSONR.GetString(iDX, "linekey")
                                objPepperItem.m_lOffset = objJSONR.GetLong(iDX, "offset")
                                objPepperItem.m_iQuantity = objJSONR.GetInteger(iDX, "quantity")
                                objPepperItem.m_szDescription = objJSONR.GetString(iDX, "description")
                                objPepperItem.m_dTotalValue = objJSONR.GetDouble(iDX, "value")
                                objPepperItem.m_szPepperRewardID = objJSONR.GetString(iDX, "awardId")
                                objPepperItem.m_szPepperReference = objJSONR.GetString(iDX, "reference")
                                objPepperItem.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                                objPepperItem.UserId = objJSONR.GetString(iDX, "userid")
                                objPepperItem.m_iVoucherSystem = objJSONR.GetInteger(iDX, "vouchertype")
                                objPepperItem.m_szvouchercode = objJSONR.GetString(iDX, "vouchercode")
                                objPepperItem.m_iCardPointsUsed = objJSONR.GetInteger(iDX, "cardpointsused")
                                objPepperItem.m_eLineType = eLineTypes.ltTip
                                AddItem(objPepperItem)
                                ' AllocateAdjInfo runs after the line is built, so the line id,
                                ' description and offset it copies are already set.
                                AllocateAdjInfo(objPepperItem)
                            Case "CHARGE"
                                ' Order-level charges become their own lines, with the external
                                ' code stored as the offset.
                                objPepperItem = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                                objPepperItem.m_lPepperLineID = objJSONR.GetLong(iDX, "id")
                                objPepperItem.m_szLineKey = objJSONR.GetString(iDX, "linekey")
                                objPepperItem.m_lOffset = objJSONR.GetLong(iDX, "externalCodeId")
                                objPepperItem.m_iQuantity = objJSONR.GetInteger(iDX, "quantity")
                                objPepperItem.m_szDescription = objJSONR.GetString(iDX, "description")
                                objPepperItem.m_dTotalValue = objJSONR.GetDouble(iDX, "value")
                                objPepperItem.m_szPepperRewardID = objJSONR.GetString(iDX, "awardId")
                                objPepperItem.m_szPepperReference = objJSONR.GetString(iDX, "reference")
                                objPepperItem.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                                objPepperItem.UserId = objJSONR.GetString(iDX, "userid")
                                objPepperItem.m_iVoucherSystem = objJSONR.GetInteger(iDX, "vouchertype")
                                objPepperItem.m_szvouchercode = objJSONR.GetString(iDX, "vouchercode")
                                objPepperItem.m_iCardPointsUsed = objJSONR.GetInteger(iDX, "cardpointsused")
                                objPepperItem.m_eLineType = eLineTypes.ltCharges
                                AddItem(objPepperItem)
                                AllocateAdjInfo(objPepperItem)

                            Case "DISCOUNT"
                                ' A discount is read with the same fields as a charge and gets the
                                ' same ltCharges line type. Later code that branches on line type
                                ' therefore sees no difference between the two.
                                objPepperItem = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem

                                objPepperItem.m_lPepperLineID = objJSONR.GetLong(iDX, "id")
                                objPepperItem.m_szLineKey = objJSONR.GetString(iDX, "linekey")
                                objPepperItem.m_lOffset = objJSONR.GetLong(iDX, "externalCodeId")
                                objPepperItem.m_iQuantity = objJSONR.GetInteger(iDX, "quantity")
                                objPepperItem.m_szDescription = objJSONR.GetString(iDX, "description")
                                objPepperItem.m_dTotalValue = objJSONR.GetDouble(iDX, "value")
                                objPepperItem.m_szPepperRewardID = objJSONR.GetString(iDX, "awardId")
                                objPepperItem.m_szPepperReference = objJSONR.GetString(iDX, "reference")
                                objPepperItem.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                                objPepperItem.UserId = objJSONR.GetString(iDX, "userid")
                                objPepperItem.m_iVoucherSystem = objJSONR.GetInteger(iDX, "vouchertype")
                                objPepperItem.m_szvouchercode = objJSONR.GetString(iDX, "vouchercode")
                                objPepperItem.m_iCardPointsUsed = objJSONR.GetInteger(iDX, "cardpointsused")
                                objPepperItem.m_eLineType = eLineTypes.ltCharges
                                AddItem(objPepperItem)
                                AllocateAdjInfo(objPepperItem)
                        End Select
                    Next

                End If
            End If


            '***************************************************************************
            'now loop through the payments to allocate tender to the scan bill contents

            objFieldList = objJSONR.GetValue("payments")

            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then

                    For Each iDX As String In objFieldList.ArrayFields
                        ' Each payment becomes a tender line. Its line key comes from externalId
                        ' and its value from amount.
                        objPepperItem = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                        objPepperItem.m_lPepperLineID = objJSONR.GetLong(iDX, "id")
                        objPepperItem.m_szLineKey = objJSONR.GetString(iDX, "externalId")

                        objPepperItem.m_lOffset = objJSONR.GetLong(iDX, "offset")
                        objPepperItem.m_iQuantity = objJSONR.GetInteger(iDX, "quantity")
                        objPepperItem.m_szDescription = objJSONR.GetString(iDX, "description")
                        objPepperItem.m_dTotalValue = objJSONR.GetDouble(iDX, "amount")
                        objPepperItem.m_szPepperRewardID = objJSONR.GetString(iDX, "awardId")
                        objPepperItem.m_szPepperReference = objJSONR.GetString(iDX, "reference")
                        objPepperItem.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                        ' A payment flagged as change becomes a change-tender line instead of an
                        ' ordinary tender.
                        If objJSONR.GetBool(iDX, "ischange") Then
                            objPepperItem.m_eLineType = eLineTypes.ltChangeTender
                        Else
                            objPepperItem.m_eLineType = eLineTypes.ltTender
                        End If

                        AddItem(objPepperItem)

                    Next

                End If
            End If

            ' These tip lines are separate from TIP entries in the adjustments array. They read
            ' their value from "totalvalue", not from "value".
            objFieldList = objJSONR.GetValue("tips")

            'SS-2448
            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then
                    Dim itemtip As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                    For Each iDX As String In objFieldList.ArrayFields
                        itemtip = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                        itemtip.m_eLineType = eLineTypes.ltTip
                        itemtip.m_szLineKey = objJSONR.GetString(iDX, "linekey")

                        itemtip.m_iQuantity = objJSONR.GetInteger(iDX, "quantity")
                        itemtip.m_szDescription = objJSONR.GetString(iDX, "description")
                        itemtip.m_dTotalValue = objJSONR.GetDouble(iDX, "totalvalue")
                        itemtip.m_szPepperReference = objJSONR.GetString(iDX, "reference")
                        itemtip.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                        ' Unlike item and adjustment lines, tip, customer and loyalty lines go
                        ' through SetLineDefaults before AddItem.
                        SetLineDefaults(itemtip)
                        AddItem(itemtip)

                    Next

                End If
            End If

            objFieldList = objJSONR.GetValue("5loyaltycustomers")
            'not actually used again
            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then
                    Dim itemCust As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                    For Each iDX As String In objFieldList.ArrayFields
                        itemCust = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                        ' Loyalty customer entries become text lines of type ltLoyaltyInfoText,
                        ' carrying card number, order and user ids.
                        itemCust.m_eLineType = eLineTypes.ltLoyaltyInfoText
                        itemCust.m_szLineKey = objJSONR.GetString(iDX, "linekey")
                        itemCust.CardNo = objJSONR.GetString(iDX, "cardno")
                        itemCust.OrderID = objJSONR.GetString(iDX, "orderid")
                        itemCust.UserId = objJSONR.GetString(iDX, "userid")
                        itemCust.m_szDescription = objJSONR.GetString(iDX, "name")
                        itemCust.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                        SetLineDefaults(itemCust)
                        AddItem(itemCust)
                    Next
                End If
            End If
            'cut and paste from above, because we no longer know what is been loyalty customer and what is just plain old customer
            objFieldList = objJSONR.GetValue("peppercustomers")
            ' Customer entries carry account details plus a points count and a balance, which is
            ' stored in m_dTotalValue.
            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then
                    Dim itemCust As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                    For Each iDX As String In objFieldList.ArrayFields
                        itemCust = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                        itemCust.m_eLineType = eLineTypes.ltPepperCustomer
                        itemCust.m_szLineKey = objJSONR.GetString(iDX, "linekey")
                        itemCust.OrderID = objJSONR.GetString(iDX, "orderid")
                        itemCust.UserId = objJSONR.GetString(iDX, "userid")
                        itemCust.LocationId = objJSONR.GetString(iDX, "locationid")
                        itemCust.PinCode = objJSONR.GetString(iDX, "pincode")
                        itemCust.PassPhrase = objJSONR.GetString(iDX, "passphrase")
                        itemCust.PhotoBase64 = objJSONR.GetString(iDX, "photo")
                        itemCust.m_lPoints = objJSONR.GetLong(iDX, "points")
                        itemCust.m_dTotalValue = objJSONR.GetDouble(iDX, "balance")

                        itemCust.m_szDescription = objJSONR.GetString(iDX, "fullname")
                        itemCust.m_bDeleted = objJSONR.GetBool(iDX, "deleted")

                        ' When no line key is sent, the user id is used as the key.
                        If itemCust.m_szLineKey.Length = 0 Then
                            itemCust.m_szLineKey = itemCust.UserId
                        End If
                        '**************************************************************
                        'Is there a reward active
                        objFieldList = objJSONR.GetValue(iDX, "rewards")
                        ' Rewards for the customer are appended one at a time into m_arrRewards.
                        If Not objFieldList Is Nothing Then
                            If objFieldList.ArrayFields.Count > 0 Then
                                Dim lSize As Integer = 0
                                For Each jDX As String In objFieldList.ArrayFields

                                    If itemCust.m_arrRewards Is Nothing Then
                                        lSize = 0
                                    Else
                                        lSize = itemCust.m_arrRewards.Length

                                    End If
                                    ' The array grows by one slot per reward. With two rewards
                                    ' already stored, lSize is 2 and the new reward lands at index
                                    ' 2.
                                    ReDim Preserve itemCust.m_arrRewards(lSize)
                                    itemCust.m_arrRewards(lSize) = New cCounterResult
                                    itemCust.m_arrRewards(lSize).RedemptionType = objJSONR.GetString(jDX, "RedemptionType")
                                    ' The redemption token arrives as a string and is converted to
                                    ' an integer adjustment number.
                                    itemCust.m_arrRewards(lSize).m_lAdjustMentNo = cUtilities.StringToInt(objJSONR.GetString(jDX, "RedemptionToken"))
                                    itemCust.m_arrRewards(lSize).Description = objJSONR.GetString(jDX, "title")
                                    itemCust.m_arrRewards(lSize).ID = objJSONR.GetString(jDX, "id")
                                    itemCust.m_arrRewards(lSize).RewardType = objJSONR.GetString(jDX, "type")
                                    itemCust.m_arrRewards(lSize).m_bMulti = objJSONR.GetBool(jDX, "multi")
                                    itemCust.m_arrRewards(lSize).m_lQtyAllowed = objJSONR.GetInteger(jDX, "available")
                                    itemCust.m_arrRewards(lSize).m_lCost = objJSONR.GetInteger(jDX, "cost")
                                    ' m_lLongData records a 1-based position. For example, the
                                    ' third reward gets 3.
                                    itemCust.m_arrRewards(lSize).m_lLongData = lSize + 1
                                    itemCust.m_arrRewards(lSize).m_bAutoApply = objJSONR.GetBool(jDX, "autoapply")
                                    ' A multi reward has its allowed quantity forced to 1,
                                    ' whatever "available" said.
                                    If itemCust.m_arrRewards(lSize).m_bMulti Then itemCust.m_arrRewards(lSize).m_lQtyAllowed = 1

                                Next

                            End If
                        End If

                        ' Defaults are applied only after the rewards are attached, then the
                        ' customer line is added.
                        SetLineDefaults(itemCust)
                        AddItem(itemCust)
                    Next
                End If
            End If

            objFieldList = objJSONR.GetValue("pelvivioloyalty")

            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then
                    Dim itemCust As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                    For Each iDX As String In objFieldList.ArrayFields
                        itemCust = New cPepperRequests.cPosLinkOrder.cPosLinkOrderItem
                        ' Each loyalty card entry becomes an ltPelviVioLoyalty line holding the
                        ' card number and name.
                        itemCust.m_eLineType = eLineTypes.ltPelviVioLoyalty
                        itemCust.m_szLineKey = objJSONR.GetString(iDX, "linekey")
                        itemCust.CardNo = objJSONR.GetString(iDX, "cardno")

                        itemCust.m_szDescription = objJSONR.GetString(iDX, "name")
                        itemCust.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                        SetLineDefaults(itemCust)
                        AddItem(itemCust)
                    Next
                End If
            End If


            objFieldList = objJSONR.GetValue("vouchers")


            ' Vouchers are not order lines. They go through SetVoucherDefaults and into the
            ' separate voucher list through AddVoucherItem.
            If Not objFieldList Is Nothing Then
                If objFieldList.ArrayFields.Count > 0 Then
                    For Each iDX As String In objFieldList.ArrayFields
                        Dim objVoucher As New cPosLinkVoucherItem
                        objVoucher.m_szLineKey = objJSONR.GetString(iDX, "linekey")
                        objVoucher.m_bDeleted = objJSONR.GetBool(iDX, "deleted")
                        objVoucher.m_iVoucherSystem = objJSONR.GetInteger(iDX, "vouchertype")
                        objVoucher.m_szVoucherCode = objJSONR.GetString(iDX, "vouchercode")

                        ' GetDouble's result is converted to Decimal here, because the voucher's
                        ' total is a Decimal field.
                        objVoucher.m_dTotalValue = objJSONR.GetDouble(iDX, "totalvalue")
                        SetVoucherDefaults(objVoucher)
                        AddVoucherItem(objVoucher)
                    Next
                End If
            End If


            ' The result object is returned as created; callers read the decoded order through
            ' this instance's fields and lists.
            Return rtnValue
        End Function

        ''' <summary>
        ''' Links item-level adjustments to an order-level adjustment line. Each item adjustment
        ''' whose ParentAdjustmentId equals this line's id takes its description, offset and line
        ''' id. The method must run after the items are decoded and does nothing if there are no
        ''' items yet.
        ''' </summary>
        Private Sub AllocateAdjInfo(ByVal objAdjItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem)
            If objAdjItem Is Nothing Then Exit Sub
            If m_arrItems Is Nothing Then Exit Sub
            Dim iFound As Integer = 0
            For Each objItem In m_arrItems
                If Not (objItem.m_arrAdjTotals Is Nothing) Then
                    For Each objAdjusment In objItem.m_arrAdjTotals
                        ' The positive-id test stops item adjustments with no parent (id 0) from
                        ' matching an order line that also has id 0.
                        If objAdjusment.ParentAdjustmentId > 0 AndAlso objAdjusment.ParentAdjustmentId = objAdjItem.m_lPepperLineID Then

                            objAdjusment.Description = objAdjItem.m_szDescription
                            ' The item adjustment takes the parent line's offset as its adjustment
                            ' number. For a charge or discount that is the parent's
                            ' externalCodeId; for a tip it is the parent's "offset" field.
                            objAdjusment.AdjustMentNo = objAdjItem.m_lOffset
                            objAdjusment.PepperLineID = objAdjItem.m_lPepperLineID
                            iFound += 1

                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' These header properties return an empty string instead of Nothing when the field was
        ''' never set.
        ''' </summary>
        Public ReadOnly Property LocationID As String
            Get
                Return If(m_szLocationID Is Nothing, String.Empty, m_szLocationID)
            End Get
        End Property

        Public ReadOnly Property UserID As String
            Get
                Return If(m_szUserID Is Nothing, String.Empty, m_szUserID)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return If(m_szUserName Is Nothing, String.Empty, m_szUserName)
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string whatever has been decoded.
        ''' </summary>
        Public ReadOnly Property OrderJSON As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Property OrderStatus As cKioskOrders.cKioskOrdersRec.eStatusCode
            Get
                Return m_eOrderStatus
            End Get
            Set(ByVal value As cKioskOrders.cKioskOrdersRec.eStatusCode)
                m_eOrderStatus = value
            End Set
        End Property

        ''' <summary>
        ''' Holds receipt text lines. Its members start as empty strings and not deleted, and
        ''' m_arrLines stays Nothing until filled elsewhere.
        ''' </summary>
        Public Class cPosLinkReceiptTextItem
            Public m_szLineKey As String = String.Empty
            Public m_szText As String = String.Empty
            Public m_bDeleted As Boolean = False

            Public m_arrLines() As cTransaction.cPrintText
        End Class

        ''' <summary>
        ''' Holds a decoded voucher. These are kept apart from order lines and added through
        ''' AddVoucherItem.
        ''' </summary>
        Public Class cPosLinkVoucherItem
            Public m_szLineKey As String = String.Empty
            Public m_szVoucherCode As String = String.Empty
            Public m_iVoucherSystem As Integer
            Public m_bDeleted As Boolean
            Public m_dTotalValue As Decimal
        End Class

        ''' <summary>
        ''' Holds one charge or discount applied to a single product line. During decoding it is
        ''' tied to its item by PluNo and to an order-level adjustment by ParentAdjustmentId.
        ''' </summary>
        Public Class cPosLinkAdjustmentTotal

            Private m_szKey As String
            Private m_dValue As Double
            Private m_lAdjustMentNo As Long
            Private m_lPepperLineID As Long
            Private m_lPluNo As Long
            Private m_szPluDiscLineGUID As String
            Private m_lParentAdjustmentId As Long
            Private m_szDescription As String

            ''' <summary>
            ''' The string properties of this class return an empty string instead of Nothing, so
            ''' callers can compare or measure them without a null check.
            ''' </summary>
            Public Property Key As String
                Get
                    Return If(m_szKey Is Nothing, String.Empty, m_szKey)
                End Get
                Set(ByVal value As String)
                    m_szKey = value
                End Set
            End Property

            ''' <summary>
            ''' Value stays unrounded here. FindAdjustment compares it to two decimal places.
            ''' </summary>
            Public Property Value As Double
                Get
                    Return m_dValue
                End Get
                Set(ByVal value As Double)
                    m_dValue = value
                End Set
            End Property

            ''' <summary>
            ''' Stays zero unless AllocateAdjInfo finds a parent order-level adjustment and copies
            ''' its line id here.
            ''' </summary>
            Public Property PepperLineID As Long
                Get
                    Return m_lPepperLineID
                End Get
                Set(ByVal value As Long)
                    m_lPepperLineID = value
                End Set
            End Property

            Public Property AdjustMentNo As Long
                Get
                    Return m_lAdjustMentNo
                End Get
                Set(ByVal value As Long)
                    m_lAdjustMentNo = value
                End Set
            End Property

            Public Property PluNo As Long
                Get
                    Return m_lPluNo
                End Get
                Set(ByVal value As Long)
                    m_lPluNo = value

                End Set
            End Property

            Public Property PluDiscLineGUID As String
                Get
                    Return If(m_szPluDiscLineGUID Is Nothing, String.Empty, m_szPluDiscLineGUID)
                End Get
                Set(ByVal value As String)
                    m_szPluDiscLineGUID = value
                End Set
            End Property

            ''' <summary>
            ''' Matched against an order-level adjustment's line id in AllocateAdjInfo; zero means
            ''' no parent.
            ''' </summary>
            Public Property ParentAdjustmentId As Long
                Get
                    Return m_lParentAdjustmentId
                End Get
                Set(ByVal value As Long)
                    m_lParentAdjustmentId = value
                End Set
            End Property

            ''' <summary>
            ''' Filled only by AllocateAdjInfo from the parent adjustment line; otherwise it reads
            ''' as an empty string.
            ''' </summary>
            Public Property Description As String
                Get
                    Return If(m_szDescription Is Nothing, String.Empty, m_szDescription)
                End Get
                Set(ByVal value As String)
                    m_szDescription = value
                End Set
            End Property

        End Class

        Partial Public Class cPosLinkOrderItem
            ''' <summary>
            ''' One decoded order line: product, condiment, tip, charge, tender or customer.
            ''' m_eLineType tells them apart. Which fields are filled depends on the line type.
            ''' </summary>
            Public m_szLineKey As String = String.Empty
            ''' <summary>
            ''' An empty parent key marks a top-level line; a non-empty one marks a condiment during
            ''' decoding.
            ''' </summary>
            Public m_szParentLineKey As String = String.Empty
            ''' <summary>
            ''' For product lines this holds the PLU. Charge and discount lines store externalCodeId
            ''' here, while tips and payments store the "offset" field.
            ''' </summary>
            Public m_lOffset As Long
            Public m_eLineType As eLineTypes

            Public m_bItemHeld As Boolean

            Public m_dTax As Double
            Public m_szDescription As String = String.Empty
            Public m_szPepperRewardID As String = String.Empty
            Private m_szPhotoBase64 As String = String.Empty 'new, temporary, to lessen loyaly LookupCustomer response size
            Public m_iQuantity As Integer
            ''' <summary>
            ''' Sum of REFUND adjustment quantities for the line, subtracted in RefundQtyAvailable.
            ''' </summary>
            Public m_iRefundQty As Integer
            Public m_lPepperLineID As Long
            Public m_bIsOtherItem As Boolean
            Public m_bUsePosPrice As Boolean ' If Is Changed Then the price is NOT USED
            ''' <summary>
            ''' Set to ltNoSale when otheritemtype could not be read during decoding.
            ''' </summary>
            Public m_iOtherItemType As eLineTypes

            Public m_iPrintGroupNo As Integer

            Public m_lClerkId As Long

            Public m_dStockQty As Double
            Public m_iPriceLevel As Integer

            Private m_szOrderID As String
            Private m_szLocationID As String
            Public m_szPinCode As String = ""
            Public m_szPassPhrase As String = ""
            Private m_szcardNo As String = String.Empty
            Private m_szUserID As String = String.Empty
            Public m_szvouchercode As String = String.Empty
            Public m_iVoucherSystem As Integer
            Public m_iCardPointsUsed As Integer

            Public m_bSubTotalAdjustment As Boolean
            Public m_bDirectDiscount As Boolean
            Public m_bDirectSpecified As Boolean
            ''' <summary>
            ''' Defaults to 1 when the product id has no slash part.
            ''' </summary>
            Public m_iModiferNo As Integer

            ''' <summary>
            ''' Holds cost times quantity for product lines, the amount for payments, the value for
            ''' adjustments and the balance for customers.
            ''' </summary>
            Public m_dTotalValue As Double
            Public m_lPoints As Long
            ''' <summary>
            ''' Grows one element per reward during decoding; Nothing when the customer has no
            ''' rewards.
            ''' </summary>
            Public m_arrRewards() As cCounterResult

            'Payment Data
            Public m_iLookupType As Integer
            Public m_szReference As String = String.Empty
            Public m_dWeight As Double
            Public m_szPepperReference As String = String.Empty
            Public m_szTransactionRef As String = String.Empty
            Public m_szAuthCode As String = String.Empty
            Public m_dtAuthDateTime As Date
            Public m_szPaymentCardType As String = ""
            Public m_szCurrencyCode As String = ""
            Public m_szCardIssueCode As String = ""
            Public m_lSalesGroup As Long
            Public m_bDeleted As Boolean
            ''' <summary>
            ''' Condiment lines attached by AddCondiments during the second pass over the held-back
            ''' lines.
            ''' </summary>
            Public m_arrCondiments() As cPosLinkOrderItem
            ''' <summary>
            ''' Adjustment totals added by AddAdjustMentTotal; AllocateAdjInfo reads them to link
            ''' parent adjustments.
            ''' </summary>
            Public m_arrAdjTotals() As cPosLinkAdjustmentTotal

            ''' <summary>
            ''' Returns the first adjustment total with the given number and a value equal to two
            ''' decimal places, or Nothing when none match or the list is empty.
            ''' </summary>
            Public Function FindAdjustment(ByVal lAdjustmentNo As Long, ByVal dValue As Double) As cPosLinkAdjustmentTotal

                If Not m_arrAdjTotals Is Nothing Then
                    For Each objAdj In m_arrAdjTotals
                        ' Both values are rounded before comparison. For example, stored 0.999 and
                        ' requested 1.0 both become 1.00 and match.
                        If objAdj.AdjustMentNo = lAdjustmentNo AndAlso Math.Round(objAdj.Value, 2) = Math.Round(dValue, 2) Then    'SS-681
                            Return objAdj
                        End If
                    Next
                End If

                Return Nothing

            End Function

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Quantity minus what has already been refunded. For example, quantity 3 with 1
            ''' refunded gives 2. The result can be negative if refunds exceed the quantity.
            ''' </summary>
            Public ReadOnly Property RefundQtyAvailable As Integer
                Get
                    Return m_iQuantity - m_iRefundQty
                End Get
            End Property

            ''' <summary>
            ''' Only product, tip and ordinary tender lines can be refunded; change tenders, charges
            ''' and customer lines cannot.
            ''' </summary>
            Public ReadOnly Property ItemCanBeRefunded As Boolean
                Get
                    Select Case m_eLineType
                        Case eLineTypes.ltPlu, eLineTypes.ltTip, eLineTypes.ltTender
                            Return True
                        Case Else
                            Return False
                    End Select
                End Get
            End Property
            ''' <summary>
            ''' Returns an empty string instead of Nothing when no card number was set.
            ''' </summary>
            Public Property CardNo As String
                Get
                    Return If(m_szcardNo Is Nothing, String.Empty, m_szcardNo)
                End Get

                Set(ByVal value As String)
                    m_szcardNo = value
                End Set
            End Property

        End Class

    End Class


End Class
