' Holds the order-level properties of a PosLink order and the helpers that fill in defaults for
' its lines. Most properties are thin wrappers over private fields, and most string getters turn a
' Nothing field into String.Empty. InitFromTrans serializes a transaction to order JSON and passes
' it to DecodeOrderJSON with the ECR and clerk. The private Set…Defaults helpers give each line a
' GUID key when it has none, and SetPLUDefaults also fills price level, modifier and total value
' from ECR settings, a global price level timed event and the PLU price engine.
Option Strict Off
Option Explicit On

Imports EposComms
Imports EposDatabase
Imports System.Collections.Concurrent
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.ServiceProcess

Partial Public Class cPepperRequests : Implements IDisposable

    Partial Public Class cPosLinkOrder

        ''' <summary>
        ''' Appends one item to the KP text array, growing it by exactly one slot per call. A
        ''' Nothing array counts as empty, so the first call creates a one-element array. Example:
        ''' with 2 existing items the length is 2, the array is resized to upper bound 2 (3 slots),
        ''' and the new item lands at index 2.
        ''' </summary>
        Public Sub AddKPText(ByVal objItem As cPosLinkReceiptTextItem)
            Dim iTotalOldItems As Integer
            If m_arrKPTextItems Is Nothing Then
                iTotalOldItems = 0
            Else
                iTotalOldItems = m_arrKPTextItems.Length
            End If

            ' The upper bound given to ReDim is the old length, so the new length is old length
            ' plus one. Preserve copies the whole array on every call, so the cost of each append
            ' grows with the item count.
            ReDim Preserve m_arrKPTextItems(iTotalOldItems)

            m_arrKPTextItems(iTotalOldItems) = objItem
        End Sub

        Public Property TrackType() As cTransaction.eTrackType
            Get
                Return m_eTrackType
            End Get
            Set(ByVal value As cTransaction.eTrackType)
                m_eTrackType = value
            End Set
        End Property

        Public Property TrackOffset() As Long
            Get
                Return m_lTrackOffset
            End Get
            Set(ByVal value As Long)
                m_lTrackOffset = value
            End Set
        End Property

        Public ReadOnly Property SeatingArea() As Integer
            Get
                Return m_iSeatingArea
            End Get
        End Property

        Public ReadOnly Property TransPos() As Integer
            Get
                Return m_iTransPos
            End Get
        End Property

        Public Property CalcSubTotalAdjustmentsFieldSpecified() As Boolean
            Get
                Return m_bCalcSubTotalAdjustmentsFieldSpecified
            End Get
            Set(value As Boolean)
                m_bCalcSubTotalAdjustmentsFieldSpecified = value
            End Set
        End Property

        Public Property CalcSubTotalAdjustments() As Boolean
            Get
                Return m_bCalcSubTotalAdjustments
            End Get
            Set(ByVal value As Boolean)
                m_bCalcSubTotalAdjustments = value
            End Set
        End Property

        Public ReadOnly Property ConfirmOnPos() As Boolean
            Get
                Return m_bConfirmOnPos
            End Get
        End Property

        Public ReadOnly Property Covers() As Integer
            Get
                Return m_iCovers
            End Get
        End Property

        ''' <summary>
        ''' Like most string properties here, a Nothing field is reported as String.Empty, so
        ''' callers can test Length without a null check. The field itself stays Nothing.
        ''' </summary>
        Public ReadOnly Property DeliveryLocation() As String
            Get
                If m_szDeliveryLocation Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szDeliveryLocation
                End If
            End Get
        End Property

        Public ReadOnly Property MinCookingTimeMins() As Double
            Get
                Return m_dMinCookingTimeMins
            End Get
        End Property

        Public ReadOnly Property WebOrderCollectionTimeTo() As Date
            Get
                Return m_dtWebOrderCollectionTimeTo
            End Get
        End Property

        Public ReadOnly Property WebOrderCollectionTimeFrom() As Date
            Get
                Return m_dtWebOrderCollectionTimeFrom
            End Get
        End Property

        Public ReadOnly Property HasWebOrderType() As Boolean
            Get
                Return m_bHasWebOrderType
            End Get
        End Property

        Public Property WebOrderType() As cTransaction.eNumWebOrderType
            Get
                Return m_eWebOrderType
            End Get
            Set(ByVal value As cTransaction.eNumWebOrderType)
                m_eWebOrderType = value
            End Set
        End Property

        Public ReadOnly Property WebOrderPhone() As String
            Get
                If m_szWebOrderPhone Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szWebOrderPhone
                End If
            End Get
        End Property

        Public ReadOnly Property WebOrderName() As String
            Get
                If m_szWebOrderName Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szWebOrderName
                End If
            End Get
        End Property

        Public ReadOnly Property WebOrderDisplayNo() As String
            Get
                If m_szWebOrderDisplayNo Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szWebOrderDisplayNo
                End If
            End Get
        End Property

        Public Property PosLocation() As Integer
            Get
                Return m_iPosLocation
            End Get
            Set(ByVal value As Integer)
                m_iPosLocation = value
            End Set
        End Property

        Public Property DeviceID() As String
            Get
                If m_szDeviceID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szDeviceID
                End If
            End Get
            Set(ByVal value As String)
                m_szDeviceID = value
            End Set
        End Property

        Public Property PrinterNo() As Integer
            Get
                Return m_iPrinterNo
            End Get
            Set(ByVal value As Integer)
                m_iPrinterNo = value
            End Set
        End Property

        Public Property PrintOption() As ePrintOption
            Get
                Return m_ePrintOption
            End Get
            Set(ByVal value As ePrintOption)
                m_ePrintOption = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other string properties in this file, PrintText returns the field unchanged,
        ''' so it can return Nothing.
        ''' </summary>
        Public Property PrintText() As String
            Get
                Return m_szPrintText
            End Get
            Set(ByVal value As String)
                m_szPrintText = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the value as given, so assigning Nothing reads back as String.Empty
        ''' through the getter.
        ''' </summary>
        Public Property OrderID() As String
            Get
                If m_szOrderID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szOrderID
                End If
            End Get
            Set(ByVal value As String)
                m_szOrderID = value
            End Set
        End Property

        Public Property TableBookingId() As String
            Get
                If m_szTableBookingid Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szTableBookingid
                End If
            End Get
            Set(ByVal value As String)
                m_szTableBookingid = value
            End Set
        End Property

        Public Property TableRef() As String
            Get
                If m_szTableRef Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szTableRef
                End If
            End Get
            Set(ByVal value As String)
                m_szTableRef = value
            End Set
        End Property

        Public Property PinCode() As String
            Get
                If m_szPinCode Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szPinCode
                End If
            End Get
            Set(ByVal value As String)
                m_szPinCode = value
            End Set
        End Property

        Public Property PassPhrase() As String
            Get
                If m_szPassPhrase Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szPassPhrase
                End If
            End Get
            Set(ByVal value As String)
                m_szPassPhrase = value
            End Set
        End Property

        Public Property ibsOrderID() As String
            Get
                If m_szibsOrderID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szibsOrderID
                End If
            End Get
            Set(ByVal value As String)
                m_szibsOrderID = value
            End Set
        End Property

        ''' <summary>
        ''' Always returns a result whose m_szError starts as String.Empty, so callers can read it
        ''' without a null check. The result reflects only the missing-transaction check. Whatever
        ''' DecodeOrderJSON reports is not copied into it.
        ''' </summary>
        Public Function InitFromTrans(objTrans As cTransaction, iTransPOS As Integer, eOrderType As cStockNetConnection.enumOrderType, objThisEcr As cECRRec, ByVal szPosVersion As String, ByVal objAppClerk As cClerkRec) As cDecodePosLinkJSONResult
            Dim objRet As New cDecodePosLinkJSONResult
            objRet.m_szError = String.Empty

            If objTrans Is Nothing = False Then
                Dim szOrderJSON As String
                ' Track type and offset are taken from the transaction itself, the status is
                ' pending and the POS version is passed through. The remaining empty strings and
                ' Nothing values are passed as they stand.
                szOrderJSON = objTrans.CreateOrderJSON(String.Empty, String.Empty, iTransPOS, String.Empty, String.Empty, String.Empty, Nothing, True, False, Nothing, eOrderType, objTrans.TrackType, objTrans.Offset, String.Empty, cKioskOrders.cKioskOrdersRec.eStatusCode.pending, szPosVersion, String.Empty, Nothing)
                DecodeOrderJSON(szOrderJSON, objThisEcr, objAppClerk)
            Else
                ' A Nothing transaction skips JSON creation entirely and reports the error text
                ' below.
                objRet.m_bError = True
                objRet.m_szError = "No Transaction"
            End If

            Return objRet
        End Function

        Public ReadOnly Property TrackInfoInJSON() As Boolean
            Get
                Return m_bTrackInfoInJSON
            End Get
        End Property


        ''' <summary>
        ''' Guarantees a non-empty line key. Both a Nothing key and an empty key are replaced by a
        ''' fresh GUID string.
        ''' </summary>
        Private Sub SetLineDefaults(ByRef objItem As cPosLinkOrderItem)
            If objItem.m_szLineKey Is Nothing Then
                objItem.m_szLineKey = Guid.NewGuid.ToString
            End If
            ' The Nothing case was handled first, so reading Length here cannot fail.
            If objItem.m_szLineKey.Length = 0 Then
                objItem.m_szLineKey = Guid.NewGuid.ToString
            End If
        End Sub

        ''' <summary>
        ''' Unlike SetLineDefaults, only the empty case is handled. Length is read directly, so the
        ''' key must not be Nothing on entry.
        ''' </summary>
        Private Sub SetVoucherDefaults(ByRef objItem As cPosLinkVoucherItem)
            If objItem.m_szLineKey.Length = 0 Then
                objItem.m_szLineKey = Guid.NewGuid.ToString
            End If
        End Sub

        ''' <summary>
        ''' Items flagged as other items get only a line key. All other items also get a price
        ''' level, a modifier number and, when no total was supplied, a computed total. szTotalValue
        ''' is ByVal, so clearing it below does not change the caller's string. Both the line key
        ''' and szTotalValue must be non-Nothing, because their Length is read.
        ''' </summary>
        Private Sub SetPLUDefaults(ByRef objItem As cPosLinkOrderItem, ByRef objRet As cDecodePosLinkJSONResult, ByVal szTotalValue As String, bCondiment As Boolean, ByVal objThisEcr As cECRRec)
            If objItem.m_szLineKey.Length = 0 Then
                objItem.m_szLineKey = Guid.NewGuid.ToString
            End If

            If objItem.m_bIsOtherItem = False Then
                ' A price level below 1 is treated as unset. When an ECR is given, its default
                ' level applies first. An active global price level event with a positive Offset1
                ' then overrides it. Example: default 2 and Offset1 3 give 3, while Offset1 0
                ' leaves 2. With no ECR the level becomes 1.
                If objItem.m_iPriceLevel < 1 Then
                    If objThisEcr Is Nothing = False Then
                        objItem.m_iPriceLevel = objThisEcr.DefaultPriceLevel

                        Dim objTimedEvent As cTimedEventRec
                        ' The event is looked up for the ECR's location and business date. When
                        ' this returns Nothing, the ECR default stays in place.
                        objTimedEvent = New cTimedEvent().InEvent(cTimedEventRec.eEventTypes.GlobalPriceLevel, objThisEcr.EcrLocation, objThisEcr.BusinessDate)
                        If objTimedEvent Is Nothing = False Then
                            If objTimedEvent.m_Offset1 > 0 Then
                                objItem.m_iPriceLevel = CInt(objTimedEvent.m_Offset1)
                            End If
                        End If
                    Else
                        objItem.m_iPriceLevel = 1
                    End If
                End If

                ' A modifier number below 1 is forced to 1, so the price lookup always receives at
                ' least 1.
                If objItem.m_iModiferNo < 1 Then
                    objItem.m_iModiferNo = 1
                End If

                ' Items set to use the POS price discard any supplied total, which forces the
                ' recalculation below.
                If objItem.m_bUsePosPrice = True Then
                    szTotalValue = ""
                End If

                ' A total is computed only when none was supplied. A non-empty szTotalValue leaves
                ' m_dTotalValue untouched here.
                If szTotalValue.Length = 0 Then
                    Dim objPLURec As cPluRec
                    ' The PLU is looked up by the line's offset through FindCache.
                    objPLURec = New cPlu().FindCache(objItem.m_lOffset)
                    If objPLURec Is Nothing = False Then
                        Dim objPriceResult As cGetPluValueResult
                        ' The price is looked up with the resolved price level and modifier, and
                        ' the condiment flag is passed through.
                        objPriceResult = cPriceEngine.GetPluValueProc(Nothing, bCondiment, objPLURec, objItem.m_iPriceLevel, objItem.m_iModiferNo, Nothing)
                        ' The total is the unit price times the quantity, converted to Double.
                        ' Example: a price of 2.50 and a quantity of 3 give 7.5.
                        objItem.m_dTotalValue = Convert.ToDouble(objPriceResult.m_dPrice * CDec(objItem.m_iQuantity))
                    Else
                        ' A line whose PLU is not found in the cache gets a zero total rather than
                        ' failing.
                        objItem.m_dTotalValue = 0
                    End If
                End If
            End If


        End Sub

    End Class

End Class
