Partial Public Class cTransaction

#Region "Track file"
    ' A stored sale is kept as JSON: its lines refer to each other (a condiment to its main item), and
    ' the lists of records it holds keep their types.
    Private Shared Function JsonSettings() As Newtonsoft.Json.JsonSerializerSettings
        Return New Newtonsoft.Json.JsonSerializerSettings With {
            .TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Auto,
            .PreserveReferencesHandling = Newtonsoft.Json.PreserveReferencesHandling.Objects,
            .ObjectCreationHandling = Newtonsoft.Json.ObjectCreationHandling.Replace,
            .MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore}
    End Function

    Private Function ToJson() As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(Me, JsonSettings)
    End Function

    Private Shared Function FromJson(ByVal szJson As String) As cTransaction
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of cTransaction)(szJson, JsonSettings)
    End Function

    ' Writes the sale to its track file; returns the bytes written, 0 with szError on failure.
    Public Function Serialize(ByVal szFileName As String, Optional ByRef szError As String = "") As Long
        Try
            Dim arrBytes() As Byte = Text.Encoding.UTF8.GetBytes(ToJson())
            Dim szFolder As String = IO.Path.GetDirectoryName(szFileName)
            If szFolder.Length > 0 Then IO.Directory.CreateDirectory(szFolder)
            IO.File.WriteAllBytes(szFileName, arrBytes)
            szError = String.Empty
            Return arrBytes.Length
        Catch ex As Exception
            szError = ex.Message
            Return 0
        End Try
    End Function

    ' Writes the sale to a stream as its track file holds it (a track sent to the master); the bytes written, 0 with szError on failure.
    Public Function Serialize(ByVal objStream As IO.Stream, Optional ByRef szError As String = "") As Long
        Try
            Dim arrBytes() As Byte = Text.Encoding.UTF8.GetBytes(ToJson())
            objStream.Write(arrBytes, 0, arrBytes.Length)
            szError = String.Empty
            Return arrBytes.Length
        Catch ex As Exception
            szError = ex.Message
            Return 0
        End Try
    End Function

    ' Reads a sale from its track file (removing the file when asked); Nothing with szError on failure.
    Public Shared Function Deserialize(ByVal szFileName As String, Optional ByVal bDeleteAfterReading As Boolean = False, Optional ByRef szError As String = "") As cTransaction
        Try
            Dim objTrans As cTransaction = FromJson(IO.File.ReadAllText(szFileName, Text.Encoding.UTF8))
            If bDeleteAfterReading Then IO.File.Delete(szFileName)
            szError = String.Empty
            Return objTrans
        Catch ex As Exception
            szError = ex.Message
            Return Nothing
        End Try
    End Function

    ' A separate sale with the same bills and lines.
    Public Function CreateCopy() As cTransaction
        Return FromJson(ToJson())
    End Function
#End Region

#Region "The track"
    Public Sub SetTransactionGUID(ByVal szGUID As String)
        TransactionGUID = szGUID
    End Sub

    Public Sub SetDateTimeCreated(ByVal dtTime As Date)
        TimeCreated = dtTime
    End Sub

    ' The sale's GUID as a number (its first eight bytes).
    Public ReadOnly Property LongGUID As Long
        Get
            Dim objGuid As Guid
            Return If(Guid.TryParse(TransactionGUID, objGuid), Math.Abs(BitConverter.ToInt64(objGuid.ToByteArray, 0)), 0)
        End Get
    End Property

    ' Whether the sale is the track of that kind and number.
    Public Function IsTrack(ByVal eType As eTrackType, ByVal lOffset As Long) As Boolean
        Return TrackKind(TrackType) = TrackKind(eType) AndAlso Offset = lOffset
    End Function

    ' The many names of a table, a tab and a clerk's track.
    Private Shared Function TrackKind(ByVal eType As eTrackType) As eTrackType
        Select Case eType
            Case eTrackType.Table, eTrackType._TableNo, eTrackType.eTable, eTrackType.eTables, eTrackType.eTableNumber, eTrackType.eTableTrack,
                 eTrackType.TableTrack, eTrackType.CT_TABLE, eTrackType.TRACK_TYPE_TABLE, eTrackType.trtTable, eTrackType.ekTable,
                 eTrackType.eOnTable, eTrackType.eTrackTableNo, eTrackType.RestaurantTable, eTrackType.eta_GlobalTable, eTrackType.eta_LocalTable
                Return eTrackType.Table
            Case eTrackType.Tab, eTrackType.eTab, eTrackType.eTabs, eTrackType.eTabTrack, eTrackType.TabTrack, eTrackType.CT_TAB,
                 eTrackType.TRACK_TYPE_TAB, eTrackType.ekTab, eTrackType.eBarTab, eTrackType.BarT, eTrackType.eta_NamedTab, eTrackType.UserTab
                Return eTrackType.Tab
            Case eTrackType.Clerk, eTrackType.ClerkTrack, eTrackType.eClerk, eTrackType.eClerkTrack, eTrackType.etClerkTrack, eTrackType.CT_CLERK,
                 eTrackType.TRACK_TYPE_CLERK, eTrackType.trtClerk, eTrackType.InternalCleckTrack, eTrackType.eTrackClerkSale
                Return eTrackType.Clerk
            Case Else
                Return eType
        End Select
    End Function

    ' "Table 12", "Tab 3", "Clerk 4"; a track kind without a number gives its name alone.
    Public Shared Function TrackTypeDescription(ByVal eType As eTrackType, Optional ByVal lOffset As Long = 0) As String
        Dim szType As String
        Select Case TrackKind(eType)
            Case eTrackType.Table : szType = cUsrTxt.Txt("Table")
            Case eTrackType.Tab : szType = cUsrTxt.Txt("Tab")
            Case eTrackType.Clerk : szType = cUsrTxt.Txt("Clerk")
            Case eTrackType.eNone, eTrackType.None, eTrackType.eUnknown, eTrackType.Unknown, eTrackType.not_set : szType = String.Empty
            Case Else : szType = cUsrTxt.Txt(eType.ToString.TrimStart("e"c, "_"c))
        End Select
        Return If(lOffset <> 0, (szType & " " & lOffset).Trim, szType)
    End Function

    ' The track as the till shows it: its kind and number, and its name when it has one.
    Public ReadOnly Property TrackDescription As String
        Get
            Dim szDesc As String = TrackTypeDescription(TrackType, Offset)
            Return If(TrackName.Length > 0, (szDesc & " " & TrackName).Trim, szDesc)
        End Get
    End Property

    ' The track kinds a table or tab function may be set to.
    Public Shared Sub InitTrackTypeComboTableTab(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        AddComboItem(objCombo.Items, TrackTypeDescription(eTrackType.Table), eTrackType.Table)
        AddComboItem(objCombo.Items, TrackTypeDescription(eTrackType.Tab), eTrackType.Tab)
    End Sub

    ' The track kinds, with one for all of them.
    Public Shared Sub InitTrackTypeComboWithALL(ByVal objCombo As CustomControl.ComboBoxEx2, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        AddComboItem(objCombo.Items, cUsrTxt.Txt("All"), eTrackType.eAll)
        For Each eType As eTrackType In {eTrackType.Table, eTrackType.Tab, eTrackType.Clerk}
            AddComboItem(objCombo.Items, TrackTypeDescription(eType), eType)
        Next
    End Sub

    ' The table status a course reason code stands for: codes 1 to 16 are the courses in turn.
    Public Shared Function GetCourseStatusNo(ByVal lCodeNo As Long) As eNumResStatus
        Select Case lCodeNo
            Case 1 : Return eNumResStatus.eStarters
            Case 2 : Return eNumResStatus.eMain
            Case 3 : Return eNumResStatus.eDessert
            Case 4 : Return eNumResStatus.eDrinks
            Case 5 To 16 : Return CType([Enum].Parse(GetType(eNumResStatus), "eCourse" & lCodeNo), eNumResStatus)
            Case Else : Return eNumResStatus.NotSet
        End Select
    End Function

    ' The sale's receipt reference: location, till, bill and transaction number and business day.
    Public Function ReceiptRef(ByVal szLocationCode As String, ByVal iEcrNo As Integer, ByVal iTransPos As Integer, ByVal lTransNo As Long, ByVal dtBusinessDate As Date) As String
        Return String.Concat(szLocationCode, iEcrNo.ToString("D3"), dtBusinessDate.ToString("yyMMdd"), lTransNo.ToString("D6"), iTransPos.ToString("D2"))
    End Function

    ' A new reference for the next payment of a bill: till, bill and a count of the bill's payments.
    Public Function GenerateLongMediaSeqNo(ByVal iEcrNo As Integer, Optional ByVal iTransPos As Integer = 0) As Long
        Dim objBill As cTransactionItems = If(iTransPos = 0, Transaction, GetTransactionObject(iTransPos))
        If objBill Is Nothing Then objBill = Transaction
        objBill.MediaSeqNo += 1
        MediaSeqNo += 1
        Return CLng(iEcrNo) * 10000000000L + CLng(Date.Now.ToString("yyMMdd")) * 10000L + (MediaSeqNo Mod 10000L)
    End Function

    ' The same, short enough for a terminal's integer reference; bNext takes a new one.
    Public Function GenerateIntMediaSeqNo(ByVal iEcrNo As Integer, ByVal bNext As Boolean) As Integer
        If bNext Then MediaSeqNo += 1
        Return CInt((iEcrNo Mod 100) * 1000000 + CLng(Date.Now.ToString("HHmm")) * 100 + (MediaSeqNo Mod 100))
    End Function

    Public Sub ResetMediaSeqNo()
        MediaSeqNo = 0
        For Each objBill As cTransactionItems In m_colBills.Values
            objBill.MediaSeqNo = 0
        Next
    End Sub

    ' An invoice reference for the card terminal: location, till, business day and payment count.
    Public Function GenerateVerifoneSeqNo(ByVal dtBusDate As Date, ByVal szLocation As String, ByVal iEcrNo As Integer) As String
        MediaSeqNo += 1
        Return String.Concat(szLocation, iEcrNo.ToString("D2"), dtBusDate.ToString("yyMMdd"), (MediaSeqNo Mod 1000).ToString("D3"))
    End Function

    ' The same for a terminal that takes no date in it: the till and a longer sequence.
    Public Function GenerateVerifoneSeqNo_NoDate(ByVal iEcrNo As Integer) As String
        MediaSeqNo += 1
        Return String.Concat(iEcrNo.ToString("D2"), (MediaSeqNo Mod 1000000).ToString("D6"))
    End Function

    ' The sale's transaction number: the one it has, else the next one issued (kept with the sale).
    Public Function GenerateTransactionNo() As Long
        If TransNo <= 0 Then TransNo = New cControl().NextNumber(cControl.ControlTypes.eTransactionId)
        Return TransNo
    End Function

    ' A check number for the fish bowl draw: the till and the sale's bill, or the time.
    Public Function GenerateFishBowlCheckNo(ByVal iEcrNo As Integer) As Integer
        Return CInt((iEcrNo Mod 100) * 100000 + If(BillNo > 0, BillNo Mod 100000, CLng(Date.Now.ToString("HHmmss")) Mod 100000))
    End Function

    Public Sub SetFiscalData(ByVal szQrCodeDataString As String, ByVal szPrintMessage As String)
        Transaction.FiscalQrCodeDataString = szQrCodeDataString
        Transaction.FiscalPrintMessage = szPrintMessage
    End Sub

    ' A line of text for the bottom of the receipt (bold, double height and width when asked).
    Public Sub AddExtraFooterDetails(ByVal szText As String, ByVal bBold As Boolean, ByVal bDblHeight As Boolean, ByVal bDblWidth As Boolean)
        ExtraFooterDetails.Add(New cPrintText With {.m_szText = szText, .m_bBold = bBold, .m_bDBLHeight = bDblHeight, .m_bDBLWidth = bDblWidth,
                                                    .m_eJustify = Drawing.StringAlignment.Center}.DataString)
    End Sub

    ' What a split took off this bill compared with the sale before it: lines gone, or quantities reduced.
    Public Function GetRemovedItems(ByVal objOriginal As cTransaction) As cRemovedItemsResult()
        Dim arrRet As New List(Of cRemovedItemsResult)
        For Each objOld As cTransItem In objOriginal.AllLines
            If objOld.LineType <> cTransItem.eLineTypes.eItem OrElse objOld.ErrorCorrected Then Continue For
            Dim objNow As cTransItem = FindItem(objOld.Key)
            Dim iNow As Integer = If(objNow Is Nothing OrElse objNow.ErrorCorrected, 0, objNow.Quantity)
            If iNow < objOld.Quantity Then arrRet.Add(New cRemovedItemsResult With {.m_objItem = objOld, .m_iQtyRemoved = objOld.Quantity - iNow})
        Next
        Return arrRet.ToArray
    End Function
#End Region

End Class
