' Turns the sale into the formats other systems read. These are a JSON order for the order
' services, a JSON item fragment for Zapper bills, an XML bill split into lines for transaction
' senders, and an XML receipt for table bookings. ItemJson and MediaJson shape the item and
' payment lines used by CreateOrderJSON, while each XML builder shapes its own elements. GetOrders
' searches the bills for a live line carrying an order ID and reports which bill holds it.
Partial Public Class cTransaction

#Region "The sale for other systems"
    ' An item line as the order and bill exports give it.
    Private Shared Function ItemJson(ByVal objLine As cTransItem) As Newtonsoft.Json.Linq.JObject
        ' A refunded line exports a negative quantity, so a refunded quantity of 2 gives -2. Price
        ' and Value are passed as the line holds them. MainLineKey is empty when the line has no
        ' main PLU; otherwise it is that main line's Key.
        Return New Newtonsoft.Json.Linq.JObject From {{"LineKey", objLine.Key}, {"PluNo", objLine.Offset}, {"Description", objLine.Description},
                                 {"Quantity", If(objLine.Refunded, -1, 1) * objLine.Quantity}, {"Price", objLine.ItemPrice}, {"Value", objLine.SaleValue},
                                 {"ModifierNo", objLine.ModifierNo}, {"Condiment", objLine.SoldAsCondiment},
                                 {"MainLineKey", If(objLine.MainPlu Is Nothing, String.Empty, objLine.MainPlu.Key)}, {"Discount", objLine.Discount(True)}}
    End Function

    Private Shared Function MediaJson(ByVal objLine As cTransItem) As Newtonsoft.Json.Linq.JObject
        ' A payment keyed by its media number (Offset). CardNo takes the line's CardNoHash.
        Return New Newtonsoft.Json.Linq.JObject From {{"MediaNo", objLine.Offset}, {"Description", objLine.Description}, {"Value", objLine.TotalValue},
                                 {"Reference", objLine.Reference}, {"CardNo", objLine.CardNoHash}}
    End Function

    ' An order (a bill of the sale) for the order services: who and where it is for, its state, its
    ' items and payments (those given, else the bill's), its totals and any errors to report.
    Public Function CreateOrderJSON(ByVal szOrderID As String, ByVal szUserID As String, ByVal iTransPos As Integer, ByVal szReference As String, ByVal szLocationID As String,
                                    ByVal szNotes As String, ByVal arrMedias As ArrayList, ByVal bIsOpen As Boolean, ByVal bTraining As Boolean, ByVal objExtra As Object,
                                    ByVal iOrderType As Integer, ByVal eTrackType As eTrackType, ByVal lOffset As Long, ByVal szDeviceID As String,
                                    ByVal eStatusCode As cKioskOrders.cKioskOrdersRec.eStatusCode, ByVal szVersion As String, ByVal szPrintData As String,
                                    ByVal arrErrors As List(Of JsonErrorsItem)) As String
        ' A position above 0 picks that bill. Zero or less means the current bill, TransactionPos,
        ' and the lines and totals read the same position.
        Dim arrLines As List(Of cTransItem) = LinesOf(If(iTransPos > 0, iTransPos, TransactionPos))
        Dim objTotals As cGetTotalsResult = GetTotalsByTransPOS(If(iTransPos > 0, iTransPos, TransactionPos))
        ' Given medias are used as they are, with no error-correction filter; Cast throws if an
        ' entry is not a cTransItem. Without them, the bill's live media lines are used.
        Dim arrPaid As IEnumerable(Of cTransItem) = If(arrMedias IsNot Nothing, arrMedias.Cast(Of cTransItem),
                                                     arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected))
        ' Null strings become empty strings. Training is true if it is asked for or the track is a
        ' training track. TransPos is written as passed, so 0 stays 0 even when the current bill
        ' was read.
        Dim objOrder As New Newtonsoft.Json.Linq.JObject From {
            {"OrderID", If(szOrderID, String.Empty)}, {"UserID", If(szUserID, String.Empty)}, {"Reference", If(szReference, String.Empty)},
            {"LocationID", If(szLocationID, String.Empty)}, {"DeviceID", If(szDeviceID, String.Empty)}, {"TransactionGUID", TransactionGUID},
            {"TransPos", iTransPos}, {"TransNo", TransNo}, {"BillNo", BillNo}, {"OrderType", iOrderType}, {"TrackType", CInt(eTrackType)},
            {"TrackOffset", lOffset}, {"Status", CInt(eStatusCode)}, {"IsOpen", bIsOpen}, {"Training", bTraining OrElse TrainingTrack},
            {"Covers", Covers(False)}, {"Notes", If(szNotes, String.Empty)}, {"Version", If(szVersion, String.Empty)}, {"PrintData", If(szPrintData, String.Empty)},
            {"SaleTotal", objTotals.m_dSaleTotal}, {"TotalToPay", objTotals.m_dTotalToPay},
            {"Items", New Newtonsoft.Json.Linq.JArray(arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso Not o.ErrorCorrected).Select(AddressOf ItemJson))},
            {"Payments", New Newtonsoft.Json.Linq.JArray(arrPaid.Select(AddressOf MediaJson))},
            {"Errors", If(arrErrors Is Nothing, New Newtonsoft.Json.Linq.JArray, Newtonsoft.Json.Linq.JArray.FromObject(arrErrors))}}
        ' Formatting.None yields one line with no indentation.
        Return objOrder.ToString(Newtonsoft.Json.Formatting.None)
    End Function

    ' The bill's items for a Zapper bill: JSON members to go inside the bill's object (no braces,
    ' no trailing comma).
    Public ReadOnly Property GetZapperJSONItems As String
        Get
            ' Each item line from ItemLines(False) gives its name, quantity and adjusted value.
            Dim objItems As New Newtonsoft.Json.Linq.JArray(ItemLines(False).Select(Function(o) New Newtonsoft.Json.Linq.JObject From {{"Name", o.Description}, {"Quantity", o.Quantity},
                                                                                          {"Amount", o.AdjustedValue(False)}}))
            ' Returns a member fragment such as "Items": [...] for the caller to splice into its
            ' own object. The member name is joined on as text.
            Return """Items"": " & objItems.ToString(Newtonsoft.Json.Formatting.None)
        End Get
    End Property

    ' The sale's bill as XML for the transaction senders, a line each ending with szLineEnd.
    Public Function CreateTransactionXML(ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal objThisEcr As cECRRec,
                                         ByVal lTransNo As Long, ByVal iTransPos As Integer, ByVal szLineEnd As String) As ArrayList
        ' Error-corrected lines are dropped once here, so the items, the payments and the total
        ' all use only live lines.
        Dim arrLines As List(Of cTransItem) = LinesOf(If(iTransPos > 0, iTransPos, TransactionPos)).Where(Function(o) Not o.ErrorCorrected).ToList
        ' Terminal is 0 without an ECR record. Date is the export time in sortable form, not the
        ' sale time. TransPos is written as passed.
        Dim objXml As New XElement("Transaction",
            New XAttribute("Company", If(szCompanyCode, String.Empty)), New XAttribute("Location", If(szLocationCode, String.Empty)),
            New XAttribute("Terminal", If(objThisEcr Is Nothing, 0, objThisEcr.EcrNo)), New XAttribute("TransNo", lTransNo), New XAttribute("TransPos", iTransPos),
            New XAttribute("GUID", TransactionGUID), New XAttribute("Date", Date.Now.ToString("s")), New XAttribute("Track", TrackDescription),
            New XElement("Items", arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem).Select(Function(o) New XElement("Item",
                New XAttribute("PluNo", o.Offset), New XAttribute("Description", o.Description), New XAttribute("Quantity", If(o.Refunded, -1, 1) * o.Quantity),
                New XAttribute("Value", o.SaleValue), New XAttribute("Discount", o.Discount(True))))),
            New XElement("Payments", arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia).Select(Function(o) New XElement("Payment",
                New XAttribute("MediaNo", o.Offset), New XAttribute("Description", o.Description), New XAttribute("Value", o.TotalValue)))),
            New XElement("Total", SaleValue(arrLines)))
        Dim arrRet As New ArrayList
        ' The indented XML is split into its non-empty lines, and each line gets szLineEnd, so the
        ' caller chooses the line ending. For example, passing vbCrLf gives one list entry per XML
        ' line, ready to write.
        For Each szLine As String In objXml.ToString.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            arrRet.Add(szLine & szLineEnd)
        Next
        Return arrRet
    End Function

    ' The bill as a receipt for the table booking system: its items and payments, and what is left to pay.
    Public Function ResDiaryReceiptXML(ByVal eInterface As cInterfaces.cTableResInterface.enumReservationInterface) As String
        ' Reads Lines rather than a chosen bill position, and skips error-corrected lines.
        Dim arrLines As List(Of cTransItem) = Lines.Where(Function(o) Not o.ErrorCorrected).ToList
        ' Quantities are not negated for refunds here, unlike the order and transaction exports.
        ' DisableFormatting returns the receipt as a single line.
        Return New XElement("Receipt", New XAttribute("Interface", eInterface.ToString), New XAttribute("CheckID", ResCheckID),
            New XAttribute("Covers", Covers(True)),
            New XElement("Items", arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem).Select(Function(o) New XElement("Item",
                New XAttribute("Description", o.Description), New XAttribute("Quantity", o.Quantity), New XAttribute("Value", o.SaleValue)))),
            New XElement("Payments", arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia).Select(Function(o) New XElement("Payment",
                New XAttribute("Description", o.Description), New XAttribute("Value", o.TotalValue)))),
            New XElement("Total", SaleValue(arrLines)), New XElement("ToPay", TotalToPay())).ToString(SaveOptions.DisableFormatting)
    End Function

    ' The bill (of every bill) holding an order's line of the kind, with the sale.
    Public Function GetOrders(ByVal szOrderID As String, ByVal eLineType As cTransItem.eLineTypes) As cGetPepperOrderJsonResult
        ' Starts as not found, with an empty user ID and this transaction attached, so the caller
        ' always gets a result.
        Dim objRet As New cGetPepperOrderJsonResult With {.m_objTrans = Me, .m_szUserID = String.Empty}
        ' Bills are searched in the dictionary's order. The first bill with a live line of the
        ' given kind and order ID wins, and the loop stops there.
        For Each objBill As cTransactionItems In m_colBills.Values
            Dim objLine As cTransItem = objBill.m_arrLines.FirstOrDefault(Function(o) o.LineType = eLineType AndAlso Not o.ErrorCorrected AndAlso o.OrderID = szOrderID)
            If objLine Is Nothing Then Continue For
            objRet.m_bFound = True
            objRet.m_iTransPos = objBill.TransPos
            objRet.m_bCashedOff = objBill.CashedOff
            objRet.m_szUserID = objLine.UserID
            ' m_szibsOrderID takes the matching line's Reference.
            objRet.m_szibsOrderID = objLine.Reference
            ' The lock state comes from the transaction's LockedToClerk, not from the bill found.
            objRet.m_bLocked = LockedToClerk > 0
            Exit For
        Next
        Return objRet
    End Function
#End Region

End Class
