''' <summary>
''' Advanced PLU stock levels kept for the till: while the sync runs, the countdown quantities of the
''' till's PLUs follow the advanced stock balance the track master keeps for each (read once a
''' minute), and at the end of the day the master till sends the day's closing balances to the file
''' import service.
''' </summary>
Public Class cPLUStockAdvanced

    Private m_szAppPath As String = String.Empty
    Private m_objThisEcr As cECRRec
    Private m_objSyncThread As Threading.Thread
    Private ReadOnly m_objStop As New Threading.ManualResetEvent(False)

    ''' <summary>The PLUs whose countdown is on, as the till's stock table holds them.</summary>
    Private Shared Function CountDownPlus() As List(Of cPluStockRec)
        Dim arrPlus As New List(Of cPluStockRec)
        Dim objStock As New cPluStock
        If objStock.Open("SELECT * FROM PluStock", True) Then
            Do Until objStock.EOF
                Dim objRec As New cPluStockRec
                objRec.InitFromDatabase(objStock)
                If objRec.m_bEnablePluCountdown AndAlso objRec.m_eType = cPluStockRec.eNumCountDownType.Plu Then arrPlus.Add(objRec)
                objStock.MoveNext()
            Loop
        End If
        objStock.Close()
        Return arrPlus
    End Function

    ''' <summary>Starts following the master's balances, once.</summary>
    Public Sub StartSync(ByVal szAppPath As String, ByVal objThisEcr As cECRRec)
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        If m_objSyncThread IsNot Nothing AndAlso m_objSyncThread.IsAlive Then Exit Sub
        m_objStop.Reset()
        m_objSyncThread = New Threading.Thread(AddressOf SyncProc) With {.IsBackground = True, .Name = "PLUStockAdvancedSync"}
        m_objSyncThread.Start()
    End Sub

    Private Sub SyncProc()
        Do
            Dim objTracking As New cTracking
            For Each objRec As cPluStockRec In CountDownPlus()
                Dim objQty As EposComms.cTCPClient2.cGetAdvancedPLUStockQtyResult = objTracking.GetAdvancedPLUStockQty(objRec.m_lOffset, m_objThisEcr.BusinessDate, Nothing, m_objThisEcr, True, m_szAppPath)
                If objQty.m_bError Then
                    cLog.Log(m_szAppPath, cLog.eLogType.Tracking, "Advanced PLU Stock Sync: " & objQty.m_szError)
                    Exit For
                End If
                If objQty.TotalBalance <> objRec.PluCountDownQty Then Call New cPluStock().UpdateCountDownQty(objRec.m_lOffset, objQty.TotalBalance, objRec.m_eType)
            Next
        Loop Until m_objStop.WaitOne(60000)
    End Sub

    ''' <summary>Stops following the master; a read under way finishes first.</summary>
    Public Sub StopSync()
        m_objStop.Set()
        m_objSyncThread = Nothing
    End Sub

    ''' <summary>Sends the closing balance of each countdown PLU for dtBusDate to the file import service.</summary>
    Public Sub EndOfDay(ByVal dtBusDate As Date)
        If m_objThisEcr Is Nothing Then Exit Sub
        Dim objTracking As New cTracking
        Dim arrItems As New List(Of cEPOSFileImportRequests.PluStockItemRec)
        For Each objRec As cPluStockRec In CountDownPlus()
            Dim objQty As EposComms.cTCPClient2.cGetAdvancedPLUStockQtyResult = objTracking.GetAdvancedPLUStockQty(objRec.m_lOffset, dtBusDate, Nothing, m_objThisEcr, True, m_szAppPath)
            If Not objQty.m_bError Then arrItems.Add(New cEPOSFileImportRequests.PluStockItemRec With {.dateTimeChanged = Date.Now, .pluNo = objRec.m_lOffset, .quantity = objQty.TotalBalance})
        Next
        Dim objRequest As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName,
                                                      cGlobalOptions.GetOption.WebServicePassword, m_objThisEcr, m_szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objResult As cEPOSFileImportRequests.SendAdvancedPluStockResult = objRequest.SendAdvancedPluStock(New cEPOSFileImportRequests.PluStockRec With {.busDate = dtBusDate, .plus = arrItems.ToArray})
        objRequest.Dispose()
        If objResult.status <> 200 Then cLog.Log(m_szAppPath, cLog.eLogType.Tracking, "Advanced PLU Stock End Of Day: " & objResult.status & " " & objResult.detail)
    End Sub

End Class
