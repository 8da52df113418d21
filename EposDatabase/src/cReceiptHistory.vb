''' <summary>
''' The ReceiptHistory table: a row for each paid bill (the sale's GUID and bill, when, on which till,
''' by which clerk, for which track and media) so its receipt can be found and printed again.
''' </summary>
Public Class cReceiptHistory
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptHistory")
    End Sub

    Friend Function AddReceipt(ByVal objTrans As cTransaction, ByVal iTransPos As Integer, ByVal lClerkID As Long) As Boolean
        Dim objTotals As cGetTotalsResult = objTrans.GetTotalsByTransPOS(iTransPos)
        AddNew()
        SetFields("TransGUID", objTrans.TransactionGUID)
        SetFields("TransPos", iTransPos)
        SetFields("FileName", objTrans.TransactionGUID)
        SetFields("SaleDate", objTrans.LastDateTimeSold)
        SetFields("TerminalNo", objTrans.LastTerminalUsed)
        SetFields("ClerkNo", lClerkID)
        SetFields("TrackType", CInt(objTrans.TrackType))
        SetFields("TrackOffset", objTrans.Offset)
        SetFields("MediaNo", objTotals.m_lMainMedia)
        SetFields("Adjusted", objTotals.m_dAdjustmentTotal <> 0)
        SetFields("PrintCount", 0)
        Dim bOK As Boolean = Update()
        Close()
        Return bOK
    End Function

    ' The receipts that match the filter: date and time from and to, till, clerk, track kind and
    ' number, media and adjusted only, in that order (empty, 0 or False: any).
    Public Sub RunQuery(ByVal arrFilter() As String)
        Dim arrWhere As New List(Of String)
        Dim arrValues As New List(Of Object)
        Dim fnAdd As Action(Of String, Object) = Sub(szCondition, objValue)
                                                     arrWhere.Add(szCondition.Replace("@p", "@p" & arrValues.Count))
                                                     arrValues.Add(objValue)
                                                 End Sub
        Dim szField As Func(Of Integer, String) = Function(i) If(i < arrFilter.Length, arrFilter(i).Trim, String.Empty)
        Dim dtFrom, dtTo As Date
        If Date.TryParse((szField(0) & " " & szField(2)).Trim, dtFrom) Then fnAdd("SaleDate >= @p", dtFrom)
        If Date.TryParse((szField(1) & " " & If(szField(3).Length > 0, szField(3), "23:59:59")).Trim, dtTo) Then fnAdd("SaleDate <= @p", dtTo)
        For Each objCol As KeyValuePair(Of Integer, String) In {New KeyValuePair(Of Integer, String)(4, "TerminalNo"), New KeyValuePair(Of Integer, String)(5, "ClerkNo"),
                                                                New KeyValuePair(Of Integer, String)(6, "TrackType"), New KeyValuePair(Of Integer, String)(7, "TrackOffset"),
                                                                New KeyValuePair(Of Integer, String)(8, "MediaNo")}
            If Val(szField(objCol.Key)) <> 0 Then fnAdd(objCol.Value & " = @p", CLng(Val(szField(objCol.Key))))
        Next
        If String.Equals(szField(9), "True", StringComparison.OrdinalIgnoreCase) Then fnAdd("Adjusted = @p", True)
        Query("SELECT * FROM ReceiptHistory" & If(arrWhere.Count > 0, " WHERE " & String.Join(" AND ", arrWhere), "") & " ORDER BY SaleDate DESC", True, arrValues.ToArray)
    End Sub

    ' The receipts older than iDays before the new business day go.
    Public Sub RemoveHistoryDays(ByVal dtBusinessDate As Date, ByVal szAppPath As String, ByVal iDays As Integer)
        If Not Query("DELETE FROM ReceiptHistory WHERE SaleDate < @p0", False, dtBusinessDate.Date.AddDays(-iDays)) Then
            cLog.Log(szAppPath, cLog.eLogType.GlobalError, "RemoveHistoryDays " & GetLastError.Description)
        End If
        Close()
    End Sub

    ' Rows that name no sale cannot be printed again: they go.
    Public Sub DeleteInvalidRecords(ByVal szAppPath As String, ByVal objProgress As Object)
        If Not Query("DELETE FROM ReceiptHistory WHERE TransGUID IS NULL OR TransGUID = @p0", False, String.Empty) Then
            cLog.Log(szAppPath, cLog.eLogType.GlobalError, "DeleteInvalidRecords " & GetLastError.Description)
        End If
        Close()
    End Sub

End Class
