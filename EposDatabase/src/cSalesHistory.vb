''' <summary>
''' The sales history: at each end of day the day's report totals (level 1, the day) are kept as
''' SalesHistory\yyyyMMdd.txt, a header line ("H", licence, company, location, terminal, version,
''' business day) then one line a total, fields ending ChrW(31), for a later resend.
''' </summary>
Public Class cSalesHistory

    Public Class cRecordSalesResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    ''' <summary>
    ''' Writes the day's file in three steps: the header line, each non-zero level-1 report total,
    ''' then the file write. The write is skipped when reading the totals failed. The log line is
    ''' written whether or not there was an error.
    ''' </summary>
    Public Function RecordSales(ByVal dtBusDate As Date, ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal lLicenceNo As Long,
                                ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal iEcrNo As Integer, ByVal szVersion As String) As cRecordSalesResult
        Dim objRet As New cRecordSalesResult With {.m_szError = String.Empty}
        Dim szSep As String = ChrW(31)
        Dim objText As New Text.StringBuilder
        ' Every field, the last one included, ends with ChrW(31) before CR LF. For example,
        ' licence 12 and terminal 3 give "H", 12, the company, the location, 3, the version and
        ' the date, with a separator after each.
        objText.Append(String.Join(szSep, "H", lLicenceNo, szCompanyCode, szLocationCode, iEcrNo, szVersion, dtBusDate.ToString("yyyy-MM-dd")) & szSep & vbCrLf)
        Dim objRs As New cReportTotals
        Dim iLines As Integer = 0
        ' A Find that fails with an empty error description is not an error, so the file is still
        ' written, holding only the header.
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objRec As New cReportTotals.cReportTotalsDatabaseRec
                objRec.initFromDataBase(objRs, 1)
                ' A total is kept only if at least one of its four figures is non-zero; iLines
                ' counts the kept totals.
                If objRec.Quantity <> 0 OrElse objRec.Value <> 0 OrElse objRec.StockQuantity <> 0 OrElse objRec.Weight <> 0 Then
                    objText.Append(objRec.StockNetFileString & szSep & vbCrLf)
                    iLines += 1
                End If
                objRs.MoveNext()
            Loop
        ElseIf objRs.GetLastError.Description.Length > 0 Then
            objRet.m_bError = True
            objRet.m_szError = objRs.GetLastError.Description
        End If
        objRs.Close()
        ' szAppPath is joined to "SalesHistory\" with no separator, so it must already end with
        ' one.
        If Not objRet.m_bError AndAlso Not cUtilities.WriteToFile(szAppPath & "SalesHistory\" & dtBusDate.ToString("yyyyMMdd") & ".txt", objText.ToString, False, True) Then
            objRet.m_bError = True
            objRet.m_szError = "Failed To Write Sales History"
        End If
        cLog.Log(szAppPath, eLogType, "RecordSales " & dtBusDate.ToString("yyyy-MM-dd") & ": " & iLines & " Totals" & If(objRet.m_bError, " Error " & objRet.m_szError, String.Empty))
        Return objRet
    End Function

    Public Class GetSalesResult

        Public m_dTotalValue As Double

    End Class

End Class
