''' <summary>The countdown groups (PLUCountDownGroups table: Offset and Description), PLUs that share one stock countdown.</summary>
Public Class cPluCountDownGroups
    Inherits cRecordset

    ''' <summary>
    ''' Binds the recordset to the PLUCountDownGroups table and registers its program entry, whose
    ''' flags allow numbered records to be sent, deleted and added.
    ''' </summary>
    Public Sub New()
        MyBase.New("PLUCountDownGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPLUCountDownGroups, .Description = "PLU Count Down Groups", .SetupForm = "frmPLUCountDownGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        ' Records of this table are keyed by the Offset column.
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>
    ''' Removing a group's cache entry is passed on, with the same key, to a new
    ''' cPLUCountDownGroupsDet; this class keeps no cache of its own.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        Call New cPLUCountDownGroupsDet().RemoveCacheRec(objKey)
    End Sub

    ''' <summary>
    ''' Lists the countdowns of one kind (PLUs, countdown groups or adjustments), only those switched on with
    ''' bOnlyCountingDown: number, description and quantity; ItemData the number, ItemData2 the stock record.
    ''' A row pressed is toggled, so several can be chosen.
    ''' </summary>
    Public Sub InitListViewForStockCountDown(ByVal objList As CustomControl.RoundedListview, ByVal eType As cPluStockRec.eNumCountDownType, ByVal bOnlyCountingDown As Boolean)
        ' All names of the requested kind are read in one query before the stock loop, so each
        ' stock row finds its description by number in the dictionary instead of querying once a
        ' row.
        Dim colNames As Dictionary(Of Long, String) = Descriptions(eType)
        objList.ClearItems()
        objList.ClearCols()
        ' Each press toggles its row, so a caller can collect several selected countdowns.
        objList.MultiToggleMode = True
        objList.AddCol(1, 1, "0000000", StringAlignment.Near, cUsrTxt.Txt("No"))
        objList.AddCol(2, 1, "WWWWWWWWWWWWWWWWWWWW", StringAlignment.Near, cUsrTxt.Txt("Description"))
        objList.AddCol(3, 1, "000000.00", StringAlignment.Far, cUsrTxt.Txt("Qty"))
        Dim objStock As New cPluStock
        ' When Find fails, the list keeps its three columns and gets no rows.
        If objStock.Find(String.Empty, True) Then
            Do While Not objStock.EOF
                Dim objRec As New cPluStockRec
                objRec.InitFromDatabase(objStock)
                ' A row must match the requested type; with bOnlyCountingDown False every row of
                ' that type is listed, with True only those with m_bEnablePluCountdown set (type
                ' Group, enabled False, bOnlyCountingDown True: skipped).
                If objRec.m_eType = eType AndAlso (objRec.m_bEnablePluCountdown OrElse Not bOnlyCountingDown) Then
                    Dim szName As String = String.Empty
                    ' A stock number missing from the name table still gets a row; only its name
                    ' lookup fails.
                    colNames.TryGetValue(objRec.m_lOffset, szName)
                    Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, objRec.m_lOffset)
                    objItem.SetItem(2, 1, szName)
                    objItem.SetItem(3, 1, objRec.PluCountDownQty)
                    objItem.ItemData = objRec.m_lOffset
                    ' The whole stock record rides on the item, so a caller can use a selected
                    ' row's quantity and settings without reading the database again.
                    objItem.ItemData2 = objRec
                    objList.AddItem(objItem)
                End If
                ' The move sits outside the If, so skipped rows also advance the cursor; inside
                ' it, the first skipped row would loop forever.
                objStock.MoveNext()
            Loop
        End If
        ' Runs whether or not Find opened anything.
        objStock.Close()
    End Sub

    ''' <summary>The descriptions of the PLUs, countdown groups or adjustments, by number.</summary>
    Private Function Descriptions(ByVal eType As cPluStockRec.eNumCountDownType) As Dictionary(Of Long, String)
        Dim colNames As New Dictionary(Of Long, String)
        Dim szSql As String
        ' Each query renames its key column to No, so the one reading loop below serves all three
        ' tables; any type other than Group or eAdjustment, PLUs included, reads the Plus table.
        Select Case eType
            Case cPluStockRec.eNumCountDownType.Group
                szSql = "SELECT Offset AS No, Description FROM PLUCountDownGroups"
            Case cPluStockRec.eNumCountDownType.eAdjustment
                szSql = "SELECT AdjustmentNo AS No, Description FROM Adjustments"
            Case Else
                szSql = "SELECT PluNo AS No, Description FROM Plus"
        End Select
        Dim objRs As New cRecordset
        If objRs.Open(szSql, True) Then
            Do While Not objRs.EOF
                ' Indexer assignment rather than Add, so a repeated number keeps the last row's
                ' description instead of throwing.
                colNames(objRs.LongValue("No")) = objRs.StringValue("Description")
                objRs.MoveNext()
            Loop
        End If
        ' Closed even when Open failed, in which case the empty dictionary is returned.
        objRs.Close()
        Return colNames
    End Function

End Class
