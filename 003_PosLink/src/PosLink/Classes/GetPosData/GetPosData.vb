' Each formatter class reads one set of point-of-sale lookup data, or the currency settings, and
' writes it into a three-slot response: slot 1 is an error flag, slot 2 an error message, and slot
' 3 a JSON object that wraps the result under a fixed key. Each class is both the formatter and
' the row shape it serializes. Its GetPosData builds a list of new instances of its own class, so
' the public fields or properties become the JSON property names. Table plans are nested: each
' level row triggers a second query for that level's tables. Every recordset is closed after its
' read loop, whether or not it opened.
Imports Newtonsoft.Json
Imports PosLink.Classes

Namespace Classes.GetPosData

    ''' <summary>
    ''' Each serialized level carries the fields below, including the nested tables list.
    ''' GetTablesForLevel is a method, so Newtonsoft.Json does not emit it.
    ''' </summary>
    Public Class PosDataTables
        Implements IPosDataFormatter

        Public levelNo As Long = 0
        Public description As String = ""
        Public screenWidth As Long = 0
        Public screenHeight As Long = 0
        Public ignoreTableReservations As Boolean = False
        ''' <summary>
        ''' Stays Nothing on the formatter instance itself. Only the level instances built in
        ''' GetPosData fill it, and they always do.
        ''' </summary>
        Public tables As List(Of PosDataTable)

        ''' <summary>
        ''' Reads every level ordered by LevelNo and fetches that level's tables while the outer
        ''' recordset is still open. That costs one extra query per level. A failed table query does
        ''' not fail this call; that level simply gets an empty tables list.
        ''' </summary>
        Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse) Implements IPosDataFormatter.GetPosData
            Dim oRs As New EposDatabase.cRecordset
            Dim levels As New List(Of PosDataTables)

            ' The order of the levels in the JSON array follows the ORDER BY here, because the
            ' list is filled in read order.
            If oRs.Open("SELECT LevelNo, Description, ScreenWidth, ScreenHeight, IgnoreTableReservations FROM TablePlanHead ORDER BY LevelNo", True) Then
                Do While Not oRs.EOF
                    ' IIf evaluates both arms, so both fields are always read. A blank description
                    ' becomes "Level " plus the number, for example level 3 becomes "Level 3".
                    ' IgnoreTableReservations is true only when the stored text is exactly "1";
                    ' any other value, such as "True", gives false.
                    levels.Add(New PosDataTables With {
                               .levelNo = oRs.LongValue("LevelNo"),
                               .description = IIf(oRs.StringValue("Description").Length = 0, "Level " & oRs.LongValue("LevelNo"), oRs.StringValue("Description")),
                               .screenWidth = oRs.LongValue("ScreenWidth"),
                               .screenHeight = oRs.LongValue("ScreenHeight"),
                               .ignoreTableReservations = IIf(oRs.StringValue("IgnoreTableReservations") = "1", True, False),
                               .tables = GetTablesForLevel(oRs.LongValue("LevelNo"))
                        })
                    ' MoveNext must run on every pass, or the loop never reaches EOF.
                    oRs.MoveNext()
                Loop
                ' On success the slots are False, an empty string, then the JSON.
                objResponse.AddResponseData(1, False)
                objResponse.AddResponseData(2, "")
                ' The JSON envelope is built by concatenation, and Chr(34) is the double quote.
                ' Zero levels still gives a valid body: {"levels":[]}.
                objResponse.AddResponseData(3, "{" + Chr(34) + "levels" + Chr(34) + ":" + JsonConvert.SerializeObject(levels) + "}")
                ' Writes the outcome to the log under the application path, so each request leaves
                ' one OK or Error line.
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataTables Return: OK")
            Else
                ' On failure slot 1 is True, slot 2 holds the recordset's last error text, and
                ' slot 3 is empty, so the caller gets no JSON.
                objResponse.AddResponseData(1, True)
                objResponse.AddResponseData(2, oRs.GetLastError.Description)
                objResponse.AddResponseData(3, "")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataTables Return: Error: " & oRs.GetLastError.Description)
            End If
            ' Runs on both branches, so the recordset is closed even when Open failed.
            oRs.Close()
        End Sub

        ''' <summary>
        ''' Returns the enabled tables of one level, ordered by TableNo. If the query fails, it
        ''' returns an empty list and reports no error, so the caller cannot tell a failure from a
        ''' level with no tables. levelNo is a Long, so it is inserted into the SQL as its decimal
        ''' text.
        ''' </summary>
        Public Function GetTablesForLevel(ByVal levelNo As Long) As List(Of PosDataTable)
            Dim oRs As New EposDatabase.cRecordset
            Dim tables As New List(Of PosDataTable)

            ' Get tables for level
            If oRs.Open("SELECT TableNo, xPos, yPos, Height, Width, TableType, Description, SeatsAccross, SeatsDown, AutoSizeTable, TableJoinNo, TableDisabled " &
                        "FROM TablePlanDet " &
                        "WHERE LevelNo = " & CStr(levelNo) & " " &
                        "ORDER BY TableNo", True) Then
                Do While Not oRs.EOF
                    ' Disabled tables are left out of the list entirely, not sent with a flag, so
                    ' the client never sees them.
                    If Not oRs.BoolValue("TableDisabled") Then
                        ' A blank description falls back to the table number. IIf yields an Object
                        ' that becomes text on assignment, so table 12 shows as "12". The column
                        ' SeatsAccross keeps its spelling in SQL, but the JSON property is
                        ' seatsAcross. autoSizeTable is true only when the stored text is "1".
                        tables.Add(New PosDataTable With {
                                    .tableNo = oRs.LongValue("TableNo"),
                                    .xPos = oRs.LongValue("xPos"),
                                    .yPos = oRs.LongValue("yPos"),
                                    .height = oRs.LongValue("Height"),
                                    .width = oRs.LongValue("Width"),
                                    .tableType = oRs.LongValue("TableType"),
                                    .description = IIf(oRs.StringValue("Description").Length = 0, oRs.LongValue("TableNo"), oRs.StringValue("Description")),
                                    .seatsAcross = oRs.LongValue("SeatsAccross"),
                                    .seatsDown = oRs.LongValue("SeatsDown"),
                                    .autoSizeTable = IIf(oRs.StringValue("AutoSizeTable") = "1", True, False),
                                    .tableJoinNo = oRs.LongValue("TableJoinNo")
                            })
                    End If
                    ' Advances for disabled rows too, so skipping a row cannot stall the loop.
                    oRs.MoveNext()
                Loop
            End If
            oRs.Close()

            Return tables
        End Function

    End Class

    ''' <summary>
    ''' Holds data only and has no formatter. Its field names are the JSON property names for each
    ''' table inside a level.
    ''' </summary>
    Public Class PosDataTable

        Public tableNo As Long = 0
        Public xPos As Long = 0
        Public yPos As Long = 0
        Public height As Long = 0
        Public width As Long = 0
        Public tableType As Long = 0
        Public description As String = ""
        Public seatsAcross As Long = 0
        Public seatsDown As Long = 0
        Public autoSizeTable As Boolean = False
        Public tableJoinNo As Long = 0
    End Class

    ''' <summary>
    ''' Each allergen's number comes from the Offset column of the Allergens table.
    ''' </summary>
    Public Class PosDataAllergen
        Implements IPosDataFormatter

        Public allergenNo As Long = 0
        Public allergenName As String = ""

        ''' <summary>
        ''' Lists all allergens ordered by Offset under the key "allergenData". Names are passed
        ''' through unchanged, with no fallback for blanks. Failure follows the same slot pattern as
        ''' the table plan.
        ''' </summary>
        Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse) Implements IPosDataFormatter.GetPosData
            Dim oRs As New EposDatabase.cRecordset
            Dim allergens As New List(Of PosDataAllergen)

            If oRs.Open("SELECT Offset,Description FROM Allergens ORDER BY Offset", True) Then
                Do While Not oRs.EOF
                    allergens.Add(New PosDataAllergen With {
                               .allergenNo = oRs.LongValue("Offset"),
                               .allergenName = oRs.StringValue("Description")
                        })
                    oRs.MoveNext()
                Loop
                objResponse.AddResponseData(1, False)
                objResponse.AddResponseData(2, "")
                objResponse.AddResponseData(3, "{" + Chr(34) + "allergenData" + Chr(34) + ":" + JsonConvert.SerializeObject(allergens) + "}")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataAllergen Return: OK")
            Else
                objResponse.AddResponseData(1, True)
                objResponse.AddResponseData(2, oRs.GetLastError.Description)
                objResponse.AddResponseData(3, "")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataAllergen Return: Error: " & oRs.GetLastError.Description)
            End If
            oRs.Close()
        End Sub

    End Class

    ''' <summary>
    ''' Uses auto-properties rather than fields. Newtonsoft.Json serializes both, so the JSON names
    ''' keep their capitalised form, such as MainCurrency.
    ''' </summary>
    Public Class PosDataConfiguration
        Implements IPosDataFormatter

        Public Property MainCurrency As String = ""
        Public Property MainCurrencySymbol As String = ""

        ''' <summary>
        ''' Builds a separate instance instead of filling Me, and serializes that. It reads the
        ''' currency settings by casting the settings interface to its currency type. This method
        ''' has no error branch and always writes the success flag.
        ''' </summary>
        Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse) Implements IPosDataFormatter.GetPosData
            Dim oSettings As New EposDatabase.cGlobalSettings
            Dim configs As New PosDataConfiguration
            Dim oCurrencies = CType(oSettings.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eGlobalSettingsType_CurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)

            configs.MainCurrency = oCurrencies.BaseCurrency
            configs.MainCurrencySymbol = oCurrencies.CurrencySymbol

            objResponse.AddResponseData(1, False)
            objResponse.AddResponseData(2, "")
            ' Unlike the other formatters, this wraps a single object, not an array:
            ' {"configuration":{"MainCurrency":...,"MainCurrencySymbol":...}}.
            objResponse.AddResponseData(3, "{" + Chr(34) + "configuration" + Chr(34) + ":" + JsonConvert.SerializeObject(configs) + "}")
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataConfiguration Return: OK")
        End Sub

    End Class

    ''' <summary>
    ''' Same shape as the allergens, filled from the DietarySuitability table's Offset and
    ''' Description columns.
    ''' </summary>
    Public Class PosDataDietarySuitability
        Implements IPosDataFormatter

        Public dietarySuitabilityNo As Long = 0
        Public dietarySuitabilityName As String = ""

        ''' <summary>
        ''' Lists all dietary suitability rows ordered by Offset under the key
        ''' "dietarySuitabilityData". It uses the same three-slot success and failure pattern.
        ''' </summary>
        Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse) Implements IPosDataFormatter.GetPosData
            Dim oRs As New EposDatabase.cRecordset
            Dim dietarySuitabilities As New List(Of PosDataDietarySuitability)

            If oRs.Open("SELECT Offset,Description FROM DietarySuitability ORDER BY Offset", True) Then
                Do While Not oRs.EOF
                    dietarySuitabilities.Add(New PosDataDietarySuitability With {
                               .dietarySuitabilityNo = oRs.LongValue("Offset"),
                               .dietarySuitabilityName = oRs.StringValue("Description")
                        })
                    oRs.MoveNext()
                Loop
                objResponse.AddResponseData(1, False)
                objResponse.AddResponseData(2, "")
                objResponse.AddResponseData(3, "{" + Chr(34) + "dietarySuitabilityData" + Chr(34) + ":" + JsonConvert.SerializeObject(dietarySuitabilities) + "}")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataDietarySuitability Return: OK")
            Else
                objResponse.AddResponseData(1, True)
                objResponse.AddResponseData(2, oRs.GetLastError.Description)
                objResponse.AddResponseData(3, "")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataDietarySuitability Return: Error: " & oRs.GetLastError.Description)
            End If
            oRs.Close()
        End Sub

    End Class

    ''' <summary>
    ''' Describes one tender medium. The three inhibit and enforce flags pass the database booleans
    ''' through unchanged.
    ''' </summary>
    Public Class PosDataMedia
        Implements IPosDataFormatter

        Public mediaNo As Long = 0
        Public description As String = ""
        Public mediaType As Long = 0
        Public otherCurrency As Boolean = False
        Public otherCurrencyType As String = ""
        Public maxTenderValue As Double = 0
        Public enforceAmountTendered As Boolean = False
        Public inhibitOverTender As Boolean = False
        Public inhibitPartialTender As Boolean = False

        ''' <summary>
        ''' Lists all media ordered by MediaNo under the key "medias". It uses the same three-slot
        ''' success and failure pattern.
        ''' </summary>
        Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse) Implements IPosDataFormatter.GetPosData
            Dim oRs As New EposDatabase.cRecordset
            Dim medias As New List(Of PosDataMedia)

            If oRs.Open("SELECT MediaNo,Description,MediaType,OtherCurrency,OtherCurrencyType,MaxTenderValue,EnforceAmountTendered,InhibitOverTendering,InhibitPartialTender FROM Medias ORDER BY MediaNo", True) Then
                Do While Not oRs.EOF
                    ' A blank description becomes "Media " plus the number, for example "Media 4".
                    ' otherCurrencyType is blanked unless OtherCurrency is set, so a stale code on
                    ' a non-foreign medium is not sent. A negative MaxTenderValue is sent as 0, so
                    ' -1 becomes 0 while 250.5 is kept. The column InhibitOverTendering maps to
                    ' the property inhibitOverTender.
                    medias.Add(New PosDataMedia With {
                               .mediaNo = oRs.LongValue("MediaNo"),
                               .description = IIf(oRs.StringValue("Description").Length = 0, "Media " & oRs.LongValue("MediaNo"), oRs.StringValue("Description")),
                               .mediaType = oRs.LongValue("MediaType"),
                               .otherCurrency = oRs.BoolValue("OtherCurrency"),
                               .otherCurrencyType = IIf(oRs.BoolValue("OtherCurrency"), oRs.StringValue("OtherCurrencyType"), ""),
                               .maxTenderValue = IIf(oRs.DoubleValue("MaxTenderValue") < 0, 0, oRs.DoubleValue("MaxTenderValue")),
                               .enforceAmountTendered = oRs.BoolValue("EnforceAmountTendered"),
                               .inhibitOverTender = oRs.BoolValue("InhibitOverTendering"),
                               .inhibitPartialTender = oRs.BoolValue("InhibitPartialTender")
                        })
                    ' MoveNext must run on every pass, or the loop never reaches EOF.
                    oRs.MoveNext()
                Loop
                objResponse.AddResponseData(1, False)
                objResponse.AddResponseData(2, "")
                objResponse.AddResponseData(3, "{" + Chr(34) + "medias" + Chr(34) + ":" + JsonConvert.SerializeObject(medias) + "}")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataMedia Return: OK")
            Else
                objResponse.AddResponseData(1, True)
                objResponse.AddResponseData(2, oRs.GetLastError.Description)
                objResponse.AddResponseData(3, "")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataMedia Return: Error: " & oRs.GetLastError.Description)
            End If
            oRs.Close()
        End Sub

    End Class

    ''' <summary>
    ''' Pairs each price level number with its description, passed through without a fallback for
    ''' blanks.
    ''' </summary>
    Public Class PosDataPriceLevel
        Implements IPosDataFormatter

        Public priceLevelNo As Long = 0
        Public priceLevelName As String = ""

        ''' <summary>
        ''' Lists all price levels ordered by PriceLevelNo under the key "priceLevels". It uses the
        ''' same three-slot success and failure pattern.
        ''' </summary>
        Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse) Implements IPosDataFormatter.GetPosData
            Dim oRs As New EposDatabase.cRecordset
            Dim priceLevels As New List(Of PosDataPriceLevel)

            If oRs.Open("SELECT PriceLevelNo,Description FROM PriceLevels ORDER BY PriceLevelNo", True) Then
                Do While Not oRs.EOF
                    priceLevels.Add(New PosDataPriceLevel With {
                               .priceLevelNo = oRs.LongValue("PriceLevelNo"),
                               .priceLevelName = oRs.StringValue("Description")
                        })
                    oRs.MoveNext()
                Loop
                objResponse.AddResponseData(1, False)
                objResponse.AddResponseData(2, "")
                objResponse.AddResponseData(3, "{" + Chr(34) + "priceLevels" + Chr(34) + ":" + JsonConvert.SerializeObject(priceLevels) + "}")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataPriceLevel Return: OK")
            Else
                objResponse.AddResponseData(1, True)
                objResponse.AddResponseData(2, oRs.GetLastError.Description)
                objResponse.AddResponseData(3, "")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataPriceLevel Return: Error: " & oRs.GetLastError.Description)
            End If
            oRs.Close()
        End Sub

    End Class

    ''' <summary>
    ''' Carries a modifier's number, name, numeric factor, and the prefix and suffix text, exactly
    ''' as stored.
    ''' </summary>
    Public Class PosDataModifier
        Implements IPosDataFormatter

        Public modifierNo As Long = 0
        Public modifierName As String = ""
        Public modifierFactor As Double = 0
        Public itemPrefix As String = ""
        Public itemSuffix As String = ""

        ''' <summary>
        ''' Lists all modifiers ordered by ModifierNo under the key "modifiers". Factor is read as a
        ''' Double and sent unchanged, so 0.5 stays 0.5.
        ''' </summary>
        Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse) Implements IPosDataFormatter.GetPosData
            Dim oRs As New EposDatabase.cRecordset
            Dim modifiers As New List(Of PosDataModifier)

            If oRs.Open("SELECT ModifierNo,Description,Factor,ItemPrefix,ItemSuffix FROM Modifiers ORDER BY ModifierNo", True) Then
                Do While Not oRs.EOF
                    modifiers.Add(New PosDataModifier With {
                               .modifierNo = oRs.LongValue("ModifierNo"),
                               .modifierName = oRs.StringValue("Description"),
                               .modifierFactor = oRs.DoubleValue("Factor"),
                               .itemPrefix = oRs.StringValue("ItemPrefix"),
                               .itemSuffix = oRs.StringValue("ItemSuffix")
                        })
                    oRs.MoveNext()
                Loop
                objResponse.AddResponseData(1, False)
                objResponse.AddResponseData(2, "")
                objResponse.AddResponseData(3, "{" + Chr(34) + "modifiers" + Chr(34) + ":" + JsonConvert.SerializeObject(modifiers) + "}")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataModifier Return: OK")
            Else
                objResponse.AddResponseData(1, True)
                objResponse.AddResponseData(2, oRs.GetLastError.Description)
                objResponse.AddResponseData(3, "")
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eLogType_6, "PosDataModifier Return: Error: " & oRs.GetLastError.Description)
            End If
            ' Runs on both branches, so the recordset is closed even when Open failed.
            oRs.Close()
        End Sub

    End Class

End Namespace
