''' <summary>
''' Today's finished sales: each kept as a file under TodaysTransactions (for recall and reprint) and
''' listed for the clerk to pick; the receipt history gets a row for each bill.
''' </summary>
Public Class cTransHistory

    Public Class cStoreNewTransResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty

    End Class

    Public Class cTransHistoryRec

        Public m_iTransPos As Integer
        Public Property FileName As String = String.Empty

    End Class

    Public Enum eShowItems
        eTransactions
    End Enum

    Private Shared Function Folder(ByVal szAppPath As String) As String
        Return szAppPath & "TodaysTransactions\"
    End Function

    ' The finished sale is kept under its GUID, and the bill paid gets its receipt history row.
    Public Function StoreNewTrans(ByVal objTrans As cTransaction, ByVal szAppPath As String, ByVal lTransactionNo As Long, ByVal bUnattended As Boolean,
                                  ByVal iTransPos As Integer, ByVal objCurrentClerk As cClerkRec) As cStoreNewTransResult
        Dim objRet As New cStoreNewTransResult
        If objTrans.TransNo = 0 Then objTrans.TransNo = lTransactionNo
        If objTrans.Serialize(Folder(szAppPath) & objTrans.TransactionGUID & ".Bin", objRet.m_szError) = 0 Then
            objRet.m_bError = True
            Return objRet
        End If
        Dim objHistory As New cReceiptHistory
        If Not objHistory.AddReceipt(objTrans, iTransPos, If(objCurrentClerk Is Nothing, 0, objCurrentClerk.ClerkID)) Then
            objRet.m_bError = True
            objRet.m_szError = objHistory.GetLastError.Description
        End If
        Return objRet
    End Function

    ' Today's sales, a row for each paid bill: time, track, total and transaction number, in columns laid out here (the
    ' transaction picker lays out none).
    Public Sub InitListView(ByVal objList As CustomControl.RoundedListview, ByVal eShow As eShowItems, ByVal szAppPath As String)
        objList.ClearItems()
        objList.ClearCols()
        objList.AddCol(1, 1, "00:00", StringAlignment.Near, cUsrTxt.Txt("Time"))
        objList.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Track"))
        objList.AddCol(3, 1, "000000.00", StringAlignment.Far, cUsrTxt.Txt("Total"))
        objList.AddCol(4, 1, "0000000", StringAlignment.Far, cUsrTxt.Txt("TransNo"))
        If Not IO.Directory.Exists(Folder(szAppPath)) Then Exit Sub
        For Each szFile As String In IO.Directory.GetFiles(Folder(szAppPath), "*.Bin").OrderByDescending(Function(f) IO.File.GetLastWriteTime(f))
            Dim objTrans As cTransaction = cTransaction.Deserialize(szFile)
            If objTrans Is Nothing Then Continue For
            For Each objBill As cTransactionItems In objTrans.GetTransactions
                If objBill.m_arrLines.Count = 0 Then Continue For
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                objItem.SetItem(1, 1, objTrans.LastDateTimeSold.ToString("HH:mm"))
                objItem.SetItem(2, 1, objTrans.TrackDescription)
                objItem.SetItem(3, 1, objTrans.GetTotalsByTransPOS(objBill.TransPos).m_dSaleTotal.ToString("0.00"))
                objItem.SetItem(4, 1, objTrans.TransNo)
                objItem.ItemData = New cTransHistoryRec With {.FileName = IO.Path.GetFileNameWithoutExtension(szFile), .m_iTransPos = objBill.TransPos}
                objList.AddItem(objItem)
            Next
        Next
    End Sub

    ' The day is over: today's sale files go.
    Public Sub ClearAll(ByVal szAppPath As String)
        If Not IO.Directory.Exists(Folder(szAppPath)) Then Exit Sub
        For Each szFile As String In IO.Directory.GetFiles(Folder(szAppPath), "*.Bin")
            Try
                IO.File.Delete(szFile)
            Catch ex As Exception
                cLog.Log(szAppPath, cLog.eLogType.GlobalError, "ClearAll " & szFile & " " & ex.Message)
            End Try
        Next
    End Sub

End Class
