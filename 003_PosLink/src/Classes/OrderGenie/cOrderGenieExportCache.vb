' Loads PLU data into shared in-memory structures for an export: a master record per PLU number
' with its zero-price flag and prices, the set of keyboards named as trigger lists on any PLU, the
' next managed-condiment keyboard number, and the default price levels from the cached cECRRec
' entries. Load must run before these fields are read. It reads PLUS first, then gathers the price
' levels, then scans PluPrices, and finally applies the default levels to every master record.
Imports EposDatabase
Imports Newtonsoft.Json
Namespace Classes.OrderGenie
Public Class cOrderGenieExportCache
    Public arrApplyCondiments As New List(Of ApplyCondiment)
    Public arrAllPlus As New SortedList

    Public lNextListNo As Long
    Public arrPlusMaster As New Dictionary(Of Int64, PlusRec)
    Public defaultPriceLevels As List(Of Integer)

    Public arrCondimentKeyboards As New Dictionary(Of Int64, Int64)

    Public Sub Load()
        Dim rstPrintPoint As New cKeyboardHead
        ' NextNo is asked for the next KeyboardNo, filtered to the managed-condiment keyboard
        ' type.
        lNextListNo = rstPrintPoint.NextNo("KeyboardNo", "KeyboardType=" & cKeyboardHead.eKeyboardTypes.ManagedCondiment)

        Dim rstPlus As New cPlu
        Dim rstPlusIndex As New cPlu

        Dim rstPlusPrices As cPluPrices
        Dim rec As PlusRec
        Dim recPlu As cPluRec
        Dim iTriggerIndex As Integer
        Dim lTriggerListNo As Int64

        If rstPlusIndex.Open("Select * From PLUS Order By PluNo", False) = True Then
            Do While rstPlusIndex.EOF = False
                ' A repeated PLU number keeps its first master record; allowZeroPrice keeps its
                ' default when the PLU is not in the cache.
                If Me.arrPlusMaster.ContainsKey(rstPlusIndex.LongValue("PluNo")) = False Then
                    rec = New PlusRec
                    rec.pluNo = rstPlusIndex.LongValue("PluNo")

                    recPlu = rstPlus.FindCache(rec.pluNo)

                    If recPlu Is Nothing = False Then
                        rec.allowZeroPrice = recPlu.m_bAllowZeroPriceSale
                    End If

                    Me.arrPlusMaster.Add(rstPlusIndex.LongValue("PluNo"), rec)
                End If

                ' Reads the columns TriggerList01 to TriggerList10, with PadLeft turning 3 into
                ' "03"; each positive list number is stored once as both key and value, so the
                ' dictionary works as a set of condiment keyboards.
                For iTriggerIndex = 1 To 10
                    lTriggerListNo = rstPlusIndex.LongValue("TriggerList" & iTriggerIndex.ToString.PadLeft(2, "0"c))

                    If lTriggerListNo > 0 AndAlso Me.arrCondimentKeyboards.ContainsKey(lTriggerListNo) = False Then
                        Me.arrCondimentKeyboards.Add(lTriggerListNo, lTriggerListNo)
                    End If
                Next

                rstPlusIndex.MoveNext()
            Loop
        End If
        rstPlusIndex.Close()

        Me.defaultPriceLevels = GetUniqueDefaultPriceLevels()

        ' Scan for plu prices
        rstPlusPrices = New cPluPrices()
        If rstPlusPrices.Open("Select * From PluPrices Order By PLUNo, PriceLevel", False) = True Then
            Do While rstPlusPrices.EOF = False
                ' Prices for PLU numbers that are not in PLUS are skipped; the sort order hands
                ' each record its prices in ascending price level order.
                If Me.arrPlusMaster.ContainsKey(rstPlusPrices.LongValue("PLUNo")) = True Then
                    Dim rec1 As New cPluPricesRec
                    rec1.InitFromDatabase(rstPlusPrices)
                    Me.arrPlusMaster.Item(rstPlusPrices.LongValue("PLUNo")).AddPrice(rec1, Nothing)
                End If

                rstPlusPrices.MoveNext()
            Loop
        End If
        rstPlusPrices.Close()

        ' Runs after every price is added, so each master record, including one with no price
        ' rows, receives the default level list.
        For Each rec1 As PlusRec In Me.arrPlusMaster.Values
            rec1.AddPriceLevel(Me.defaultPriceLevels, Nothing)
        Next

    End Sub

    Private Function GetUniqueDefaultPriceLevels() As List(Of Integer)
        Dim iPriceLevels As New List(Of Integer)
        Dim objIRCFile As New cIRCFile
        Dim hshIrc As Hashtable = objIRCFile.GetAllIRCCache(False)
        If hshIrc IsNot Nothing Then
            For Each oEntry As DictionaryEntry In hshIrc
                Dim objIRC As cECRRec = oEntry.Value
                ' Levels of zero or less are ignored and each level is kept once, in the
                ' Hashtable's enumeration order, which is not defined.
                If objIRC.DefaultPriceLevel > 0 AndAlso iPriceLevels.Contains(objIRC.DefaultPriceLevel) = False Then
                    iPriceLevels.Add(objIRC.DefaultPriceLevel)
                End If
            Next
        End If

        ' When no level is usable, for example with an empty cache or all levels at 0, the result
        ' is [1], so the returned list is never empty.
        If iPriceLevels.Count = 0 Then
            'set default at least price level 1
            iPriceLevels.Add(1)
        End If

        Return iPriceLevels
    End Function
End Class

End Namespace
