''' <summary>
''' Holds the till-wide options as public fields and settable properties, and maps them to the
''' columns of one database row by reflection. InitFromDatabase walks every such member and derives
''' each member's column name, with arrays expanding into numbered columns. It converts each column
''' to the member's type and leaves the member as it was when the column is empty. Save walks the
''' same members the same way and writes them into row 1, adding that row when Find does not locate
''' it. Colours go out as ARGB integers so that reading can rebuild them. The read-only properties
''' and Set methods are views over stored members and take no columns of their own.
''' </summary>
Public Class cOptionsRec

    ' Each option is one column of the Options table's single row (RowNo 1), named after the member
    ' without its m_ and type prefix; an array of n options takes the columns Name1 to Namen.
    Public Property AdjustmentSavingText As String = String.Empty
    Public Property AtTableWebOrdersKPNo As Integer
    Public Property AtTableWebOrdersPrinterNo As Integer
    Public Property BarcodePriceAtPosition As Integer
    Public Property BiometricScore As Integer
    Public Property BusDayStartHour As Integer
    Public Property BusDayStartMin As Integer
    Public Property CashBackMediaNo As Integer
    Public Property CollectionsWebOrdersKPNo As Integer
    Public Property CollectionsWebOrdersPrinterNo As Integer
    Public Property CompanyCode As String = String.Empty
    ''' <summary>
    ''' Stays Arial only while the DefaultFontName column is null; any stored text, even an empty
    ''' one, replaces it.
    ''' </summary>
    Public Property DefaultFontName As String = "Arial"
    Public Property DefaultFontSize As Single = 10
    Public Property DefaultFontStyle As FontStyle
    Public Property DefaultTheme As CustomControl.fsButton.Themes
    Public Property DelayEODUntilEOSHours As Integer
    Public Property DeliveriesWebOrdersKPNo As Integer
    Public Property DeliveriesWebOrdersPrinterNo As Integer
    ''' <summary>
    ''' Stays 30 only while the column is null. FromColumn returns a stored 0 as the integer 0,
    ''' which replaces this default, unlike a colour's 0.
    ''' </summary>
    Public Property DialogTimeoutSeconds As Integer = 30
    Public Property DontUseDepositsAfterXDaysOfPartyDate As Integer
    Public Property EmailReceiptType As eEmailReceiptType
    Public Property EmbeddedBarCodeType As eEmbeddedBarCodeType
    Public Property EnabledAlternativeStore As Boolean
    Public Property EposDataImportTimeout As Integer
    Public Property FeedBackIDType As eFeedBackIDType
    Public Property FeedBackQRCode As String = String.Empty
    Public Property FileImportServiceTimeout As Integer
    Public Property FileImportServiceURL As String = String.Empty
    Public Property GiftCardDescription As String = String.Empty
    Public Property HeaderFontName As String = "Arial"
    Public Property HeaderFontSize As Integer = 10
    Public Property JournalBackGroundColour As Color = Color.White
    Public Property JournalDisplay As eJournalDisplay
    Public Property JournalFontSize As Integer = 10
    Public Property JournalHilightColour As Color = Color.LightBlue
    Public Property JournalTextColour As Color = Color.Black
    Public Property KeyGap As Integer
    Public Property KeyPadTextFontSize As Integer = 10
    Public Property KioskAdminKeyboard As Integer
    Public Property KioskJournalFontSize As Integer = 10
    Public Property KioskOrderFontColour As Color = Color.Black
    Public Property KioskOrderNoFontSize As Integer = 10
    Public Property KioskStartKeyboard As Integer
    Public Property LocationCode As String = String.Empty
    Public Property LoyaltyWebServiceTimeout As Integer
    Public Property LoyaltyWebServiceURL As String = String.Empty
    Public Property MaxBillNo As Integer
    Public Property MaxTabNo As Integer
    Public Property MaxTableNo As Integer
    Public Property MealDealModifier As Integer
    Public Property MinCookingTimeMins As Integer
    Public Property MinimumErrorCorrectSeconds As Integer
    Public Property PayPalServiceURL As String = String.Empty
    Public Property PayPalWebServiceTimeout As Integer
    Public Property PlayLinkDefaultArea As Integer
    Public Property PlayLinkEndHour As Integer
    Public Property PlayLinkEndMin As Integer
    Public Property PlayLinkMaxCapacity As Integer
    Public Property PlayLinkSlotDuration As Integer
    Public Property PlayLinkStartHour As Integer
    Public Property PlayLinkStartMin As Integer
    Public Property PlayLinkUnitDescription As String = String.Empty
    Public Property PriceLevelToUseWhenZeroValue As Integer
    Public Property PullProgramWhenOffLineDays As Integer
    Public Property SalesPostingServiceURL As String = String.Empty
    Public Property SentToKPColour As Color = Color.Blue
    Public Property ShowTableInfo As FunctionFlags.cShowTableInfo.eMode
    Public Property StatusBarTheme As CustomControl.fsButton.Themes
    Public Property StockLinkDataBasePath As String = String.Empty
    Public Property StockLinkLocationCode As String = String.Empty
    Public Property StorePostCode As String = String.Empty
    Public Property SubTotalFontSize As Integer = 10
    Public Property TALocationCode As String = String.Empty
    Public Property TrackNumberDescription As String = String.Empty
    Public Property UnknownPrinterGroup As Integer
    ''' <summary>
    ''' Holds the eNumWebOrderFlags bits in one Long column; WebOrderFlag tests them one at a time.
    ''' </summary>
    Public Property WebOrderFlag1 As Long
    Public Property WebOrderReceiptCopies As Integer
    Public Property WebOrdersAPIWebServiceTimeout As Integer
    Public Property WebOrdersPollTerminal As Integer
    Public Property WebOrdersPollType As eWebOrdersType
    Public Property WebOrdersServiceURL As String = String.Empty
    Public Property WebServicePassword As String = String.Empty
    Public Property WebServiceUserName As String = String.Empty
    ''' <summary>The weighing unit: 0 kg, 1 lb, 2 g.</summary>
    Public Property Weight As Integer
    Public Property WIFIManagementType As eWIFIManagementSystem
    Public Property YourServerIsTextLine1 As String = String.Empty
    Public Property YourServerIsTextLine2 As String = String.Empty
    ''' <summary>
    ''' Saved in column BackGround1 as its ARGB integer; LightSteelBlue survives a reload because
    ''' that integer is not 0.
    ''' </summary>
    Public m_BackGround1 As Color = Color.LightSteelBlue
    Public m_BackGround2 As Color = Color.White
    Public m_ButtonColour As Color = Color.SteelBlue
    Public m_ButtonTextColour As Color = Color.White
    Public m_HeaderBackGround1 As Color = Color.SteelBlue
    Public m_HeaderFontStyle As FontStyle
    Public m_HeaderTextColour As Color = Color.White
    Public m_JournalFontName As String = "Courier New"
    Public m_JournalFontStyle As FontStyle
    Public m_KeyPadTextFontName As String = "Arial"
    Public m_KeyPadTextFontStyle As FontStyle
    Public m_MaxMultiplyNo As Integer
    Public m_ReportFontName As String = "Courier New"
    ''' <summary>
    ''' Transparent has ARGB 0x00FFFFFF, not 0, so once saved it reads back as Transparent, while a
    ''' column of 0 leaves this default.
    ''' </summary>
    Public m_ScreenBackgroundColour As Color = Color.Transparent
    Public m_TableInactivityBill As Integer
    Public m_TableInactivityMain As Integer
    Public m_TableStatus1Colour As Color = Color.Green
    Public m_TableStatus2Colour As Color = Color.Blue
    Public m_TableStatus3Colour As Color = Color.Yellow
    Public m_TableStatus4Colour As Color = Color.Red
    Public m_TableStatus5Colour As Color = Color.Orange
    Public m_TableStatusFlashColour As Color = Color.White
    Public m_TableStatusHoldColour As Color = Color.Purple
    Public m_TextColour As Color = Color.Black
    ''' <summary>
    ''' Column SavingTextBold, since the lower-case prefix after m_ is dropped; any nonzero number
    ''' reads as True.
    ''' </summary>
    Public m_bSavingTextBold As Boolean
    Public m_bSavingTextDBLHeight As Boolean
    Public m_bSavingTextDBLWidth As Boolean
    ''' <summary>
    ''' Column RedeemToleranceForOffLineLoyalty, converted with the invariant culture, so a text
    ''' column holding 0.5 reads the same under any regional setting.
    ''' </summary>
    Public m_dRedeemToleranceForOffLineLoyalty As Double
    ''' <summary>
    ''' Kept in its column as the enum's number. The members number from 0 in declaration order, so
    ''' inserting or reordering them changes what saved rows mean.
    ''' </summary>
    Public m_eAllergenAndDietarySuitabilityMethod As eAllergenAndDietarySuitabilityMethod
    Public m_eDefaultCardType As cMagCardConfig.eNumCardTypes
    Public m_eReceiptPrintSystem As eReceiptPrintSystem
    Public m_eReceiptTaxFormat As eNumReceiptTaxFormat
    Public m_eReportTimeZone As cReportTotals.cTimeBandArray.eBandIntervals
    Public m_eTaxCalcSystem As eTaxCalcSystem
    Public m_iDefaultTaxRate As Integer
    Public m_iJournalItemGap As Integer
    Public m_iMaxCovers As Integer
    Public m_iStockQtyFlashMin As Integer
    Public m_lBatchReportToRunAtEOD As Long
    Public m_lNonRoomSalesSiteId As Long
    Public m_szStockLinkDataBaseOwner As String = String.Empty
    Public m_szStockLinkDataBasePass As String = String.Empty
    Public m_szStockLinkDataBaseUser As String = String.Empty
    ''' <summary>Two texts, 1 and 2 (0 unused).</summary>
    Public m_szCustomerMasterError() As String = {String.Empty, String.Empty, String.Empty}
    ''' <summary>The names of the custom totalizers 1 to 5 (0 unused).</summary>
    Public m_szTotalizerText() As String = {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}
    ''' <summary>The colours of PlayLink bands 1 to 10 (0 unused).</summary>
    Public m_PlayLinkBandColours(10) As Color
    Public m_bPlayLinkBandInUse(10) As Boolean

    ''' <summary>
    ''' Being read-only, this is skipped by OptionMembers, so column StockLinkDataBaseOwner comes
    ''' only from the field it returns.
    ''' </summary>
    Public ReadOnly Property StockLinkDataBaseOwner() As String
        Get
            Return m_szStockLinkDataBaseOwner
        End Get
    End Property

    ''' <summary>
    ''' Any value but 1 or 2 gives kg, so 0 or an out-of-range 5 both read as kg.
    ''' </summary>
    Public ReadOnly Property WeightString() As String
        Get
            Return If(Weight = 1, "lb", If(Weight = 2, "g", "kg"))
        End Get
    End Property

    ''' <summary>
    ''' Masks the stored Long with one flag. With WebOrderFlag1 = 65 (1 + 64),
    ''' AutoSetDeliveryCollected and PrintReceiptOnWebOrderAcceptance are True and eWebOrderKP (2)
    ''' is False.
    ''' </summary>
    Public ReadOnly Property WebOrderFlag(ByVal eFlag As eNumWebOrderFlags) As Boolean
        Get
            Return (WebOrderFlag1 And eFlag) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Valid bands are 0 to 10, and any other index raises IndexOutOfRangeException. Band 0 has no
    ''' column, so it is never loaded or saved.
    ''' </summary>
    Public ReadOnly Property PlayLinkBandColours(ByVal iBand As Integer) As Color
        Get
            Return m_PlayLinkBandColours(iBand)
        End Get
    End Property

    Public Sub SetPlayLinkBandColours(ByVal iBand As Integer, ByVal objColour As Color)
        m_PlayLinkBandColours(iBand) = objColour
    End Sub

    Public ReadOnly Property PlayLinkBandInUse(ByVal iBand As Integer) As Boolean
        Get
            Return m_bPlayLinkBandInUse(iBand)
        End Get
    End Property

    Public Sub SetPlayLinkBandInUse(ByVal iBand As Integer, ByVal bInUse As Boolean)
        m_bPlayLinkBandInUse(iBand) = bInUse
    End Sub

    ''' <summary>The column of an option member: its name without m_ and a lower-case type prefix.</summary>
    Private Shared Function ColumnName(ByVal szMember As String) As String
        ' The first branch drops m_ and any lower-case run before a capital, so m_szTotalizerText
        ' gives TotalizerText. The second branch drops a bare m_, so m_BackGround1 gives
        ' BackGround1. Property names have no m_ and pass unchanged.
        Return System.Text.RegularExpressions.Regex.Replace(szMember, "^m_[a-z]*(?=[A-Z])|^m_", String.Empty)
    End Function

    ''' <summary>The options the table keeps: the writable properties and the fields.</summary>
    Private Shared Function OptionMembers() As IEnumerable(Of Reflection.MemberInfo)
        ' GetMembers returns public members of every kind. Keeping only fields and settable
        ' properties leaves out the methods, the nested enums and read-only views such as
        ' WeightString and PlayLinkBandColours, so no column is derived from them.
        Return GetType(cOptionsRec).GetMembers().Where(Function(objMember) TypeOf objMember Is Reflection.FieldInfo OrElse (TypeOf objMember Is Reflection.PropertyInfo AndAlso CType(objMember, Reflection.PropertyInfo).CanWrite))
    End Function

    Private Function GetMember(ByVal objMember As Reflection.MemberInfo) As Object
        ' For an array member this returns the array object itself, so InitFromDatabase can fill
        ' its elements in place.
        If TypeOf objMember Is Reflection.FieldInfo Then Return CType(objMember, Reflection.FieldInfo).GetValue(Me)
        Return CType(objMember, Reflection.PropertyInfo).GetValue(Me, Nothing)
    End Function

    ''' <summary>Each column of the option and its value: an array gives a column an element, from element 1.</summary>
    Private Iterator Function Columns(ByVal objMember As Reflection.MemberInfo) As IEnumerable(Of KeyValuePair(Of String, Object))
        Dim objValue As Object = GetMember(objMember)
        If TypeOf objValue Is Array Then
            ' Starts at element 1, so m_szTotalizerText with six elements yields TotalizerText1 to
            ' TotalizerText5.
            For iLoop As Integer = 1 To CType(objValue, Array).Length - 1
                Yield New KeyValuePair(Of String, Object)(ColumnName(objMember.Name) & iLoop, CType(objValue, Array).GetValue(iLoop))
            Next
        Else
            Yield New KeyValuePair(Of String, Object)(ColumnName(objMember.Name), objValue)
        End If
    End Function

    ''' <summary>
    ''' A column's value as the type of the option, Nothing when the column is empty; a colour of 0 (a
    ''' colour column's default, where the row was added without it) is empty too, not a transparent colour.
    ''' </summary>
    Private Shared Function FromColumn(ByVal objValue As Object, ByVal objType As Type) As Object
        ' Returning Nothing here is what tells InitFromDatabase to keep the member's current
        ' value.
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return Nothing
        If objType Is GetType(Color) Then Return If(CInt(objValue) = 0, Nothing, CObj(Color.FromArgb(CInt(objValue))))
        ' Enum.ToObject does not check the number, so a stored 2 for WebOrdersPollType gives
        ' eDelivery, while a number with no named member stays as that number.
        If objType.IsEnum Then Return [Enum].ToObject(objType, CLng(objValue))
        If objType Is GetType(Boolean) Then Return CLng(objValue) <> 0
        ' Strings and numbers convert with the invariant culture. A stored 0 comes back as 0, not
        ' Nothing, so it does replace a default.
        Return Convert.ChangeType(objValue, objType, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reads the options from the current row; an empty column leaves the option's default.</summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        For Each objMember As Reflection.MemberInfo In OptionMembers()
            Dim objValue As Object = GetMember(objMember)
            ' Chooses FromColumn's conversion; an array member converts each column to its element
            ' type.
            Dim objType As Type = If(TypeOf objMember Is Reflection.FieldInfo, CType(objMember, Reflection.FieldInfo).FieldType, CType(objMember, Reflection.PropertyInfo).PropertyType)
            ' Counts the columns yielded for this member; for an array it equals the element
            ' index, since Columns starts at element 1.
            Dim iLoop As Integer = 0
            For Each objColumn As KeyValuePair(Of String, Object) In Columns(objMember)
                iLoop += 1
                Dim objRead As Object = FromColumn(objRs.GetField(objColumn.Key, Nothing), If(objType.IsArray, objType.GetElementType(), objType))
                ' An empty column leaves the member, or that array element, at whatever it held
                ' before the call, not necessarily its declared default.
                If objRead Is Nothing Then Continue For
                If objType.IsArray Then
                    ' Writes into the array GetMember returned, the member's own array, so the
                    ' field needs no SetValue.
                    CType(objValue, Array).SetValue(objRead, iLoop)
                ElseIf TypeOf objMember Is Reflection.FieldInfo Then
                    CType(objMember, Reflection.FieldInfo).SetValue(Me, objRead)
                Else
                    CType(objMember, Reflection.PropertyInfo).SetValue(Me, objRead, Nothing)
                End If
            Next
        Next
    End Sub

    ''' <summary>Writes the options to the Options table's row 1, adding the row when there is none.</summary>
    Public Function Save() As Boolean
        Dim objRs As New cGlobalOptions
        ' Row 1 is the only row the options use. An existing one is edited in place; otherwise a
        ' row is added with RowNo set, so the next Save finds it.
        If objRs.Find("RowNo = 1", False) Then
            objRs.Edit()
        Else
            objRs.AddNew()
            objRs.SetFields("RowNo", 1)
        End If
        ' Every option is written on each Save, not only the changed ones.
        For Each objMember As Reflection.MemberInfo In OptionMembers()
            For Each objColumn As KeyValuePair(Of String, Object) In Columns(objMember)
                ' Colours go out as ARGB integers, the form FromColumn rebuilds with
                ' Color.FromArgb; Color.Black is written as -16777216. Other values go to
                ' SetFields as they are.
                objRs.SetFields(objColumn.Key, If(TypeOf objColumn.Value Is Color, CType(objColumn.Value, Color).ToArgb(), objColumn.Value))
            Next
        Next
        Dim bOK As Boolean = objRs.Update()
        objRs.Close()
        Return bOK
    End Function

    Public Enum eAllergenAndDietarySuitabilityMethod
        cbCheckboxes
        cbRadio
        DietaryRequirements
        eBits
        EPOS_0
        eRequirements
    End Enum

    ''' <summary>The cashless card systems a balance check (FunctionFlags.cCheckCashLessBalance) can ask.</summary>
    Public Enum eCashLessSystem
        None
        ePayPoint
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eEmailReceiptType
        None
    End Enum

    Public Enum eEmbeddedBarCodeType
        Price
        Weight
    End Enum

    ''' <summary>
    ''' eNone is 0, so a column holding 0 reads as eNone, while Off is 4.
    ''' </summary>
    Public Enum eFeedBackIDType
        eNone
        CustomerFeedBack
        eGetFeedBackIDFromOnline
        eSystemGenerated
        Off
        TransactionRef
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eJournalDisplay
        None
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eNumReceiptTaxFormat
        None
    End Enum

    ''' <summary>
    ''' Each value is a power of two, so each flag is one bit of WebOrderFlag1 and any set of them
    ''' fits in one value.
    ''' </summary>
    <Flags> Public Enum eNumWebOrderFlags
        AutoSetDeliveryCollected = 1
        eWebOrderKP = 2
        eWebOrderKP1 = 4
        eWebOrderKP2 = 8
        eWebOrderNotKP = 16
        mContinousStock = 32
        PrintReceiptOnWebOrderAcceptance = 64
    End Enum

    Public Enum ePrintAlign
        CentreAlign
        LeftAlign
        RightAlign
    End Enum

    Public Enum eReceiptPrintSystem
        MajorGroups
        PrimaryGroups
        SalesGroups
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eTaxCalcSystem
        None
    End Enum

    Public Enum eWebOrdersType
        eNone
        eCollection
        eDelivery
    End Enum

    ''' <summary>
    ''' Its single member is 0, so a 0 column reads as eSignalChecker, while any other number stays
    ''' as that number.
    ''' </summary>
    Public Enum eWIFIManagementSystem
        eSignalChecker
    End Enum

End Class
