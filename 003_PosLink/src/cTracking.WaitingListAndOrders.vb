' Forwards waiting-list, SMS-status, kiosk and in-store order, PlayLink and Steltronic requests
' from this terminal to other terminals through cTCPClient2. Most methods fan out. They read the
' online terminals from cIRCFile and build one cDoJobTask per terminal. They call the matching
' Start_ method on each task, then poll the tasks' m_bComplete flags every 200 ms for up to 10
' seconds. Finally, where the method collects results, they copy each completed task's record into
' an array on the result object. The other methods talk to one terminal at a time in sequence:
' Connect, one request, then Disconnect.
Imports EposDatabase, EposComms

Partial Public Class cTracking
#Region "Public methods"
    ''' <summary>
    ''' Asks every online terminal to remove the waiting-list entry identified by objRec.m_szGUID,
    ''' and merges the per-terminal answers into one result.
    ''' </summary>
    Public Function RemoveWaitingList(ByVal objRec As cWaitingList.cWaitingListRec, ByVal objThisEcr As cECRRec) As cTCPClient2.cRemoveWaitingListResult
        Dim objResults As New cTCPClient2.cRemoveWaitingListResult
        Dim objIrcFile As New cIRCFile
        Dim iDoJobTask As New ArrayList
        ' Builds the task list first and starts no task yet, so every terminal row has been read
        ' before any request goes out.
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                ' A new cECRRec is created on each pass because each cDoJobTask keeps the record
                ' it is given; reusing one object would leave every task pointing at the last
                ' terminal read.
                Dim objEcr As New cECRRec
                objIrcFile.InitEcrRec(objEcr)
                Dim objDoJob As New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcr)
                iDoJobTask.Add(objDoJob)
                objIrcFile.MoveNext()
            End While
        End If
        ' The terminal list is closed before the tasks start, so it is not held open for the whole
        ' wait below.
        objIrcFile.Close()

        If iDoJobTask.Count > 0 Then
            For Each objDoJob As cDoJobTask In iDoJobTask
                objDoJob.Start_RemoveWaitingList(objRec.m_szGUID)
            Next

            ' The wait is bounded by a deadline, not by a count of passes. If every task completes
            ' after about 1.4 seconds, the loop exits on roughly the eighth check. If one terminal
            ' never completes, the loop runs the full 10 seconds and that terminal is simply left
            ' out of the result array.
            Dim dtStop As Date = Date.Now.AddSeconds(10)
            While Date.Now < dtStop
                Dim iWaiting As Integer = 0
                For Each objDoJob As cDoJobTask In iDoJobTask
                    If objDoJob.m_bComplete = False Then
                        iWaiting += 1
                    End If
                Next
                ' Leaving as soon as the count of unfinished tasks reaches zero avoids sleeping
                ' once more after the last answer arrives.
                If iWaiting = 0 Then Exit While
                Threading.Thread.Sleep(200)
            End While

            ' Only tasks that completed before the deadline contribute. Their order in the array
            ' follows the order in which the terminals were enumerated, not the order in which
            ' they finished.
            For Each objDoJob As cDoJobTask In iDoJobTask
                If objDoJob.m_bComplete Then
                    Dim iIndex As Integer
                    ' The array starts as Nothing and grows by one slot per completed task. For
                    ' example, with two records already stored, Length is 2, so iIndex is 2 and
                    ' ReDim Preserve makes the length 3. If no task completes, m_arrRecords stays
                    ' Nothing and m_bError stays False.
                    If objResults.m_arrRecords Is Nothing Then
                        iIndex = 0
                    Else
                        iIndex = objResults.m_arrRecords.Length
                    End If
                    ReDim Preserve objResults.m_arrRecords(iIndex)
                    objResults.m_arrRecords(iIndex) = objDoJob.m_objRemoveWaitingRec
                    ' Any one terminal reporting a deletion marks the whole result as deleted. If
                    ' several do, m_iTerminalNo ends up holding the last of them in enumeration
                    ' order.
                    If objResults.m_arrRecords(iIndex).m_bDeleted Then
                        objResults.m_bDeleted = True
                        objResults.m_iTerminalNo = objResults.m_arrRecords(iIndex).m_iTerminalNo
                    End If
                End If
            Next
        Else
            ' This error is set only when no online terminal was found at all, not when terminals
            ' exist but fail to answer in time.
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If

        Return objResults
    End Function

    ''' <summary>
    ''' Unlike the fan-out methods, this works through the online terminals one after another on the
    ''' calling thread with no overall deadline, so total time grows with the number of terminals.
    ''' </summary>
    Public Function UpdateSMSStatus(szGUID As String, eStatus As cWaitingList.cWaitingListRec.eSMSStatus, objThisEcr As cECRRec) As cTCPClient2.cRemoveWaitingListResult
        Dim objResults As New cTCPClient2.cRemoveWaitingListResult
        Dim objIrcFile As New cIRCFile
        Dim objEcr As New cECRRec
        ' One client is created once and reused for every terminal, connecting and disconnecting
        ' around each request.
        Dim objClient As New cTCPClient2(gblOptions.szAppPath, objThisEcr)
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                ' The same objEcr is refilled for each row. Its EcrNo is copied into the new slot
                ' right away, before the next row overwrites it.
                objIrcFile.InitEcrRec(objEcr)
                Dim iIndex As Integer
                If objResults.m_arrRecords Is Nothing Then
                    iIndex = 0
                Else
                    iIndex = objResults.m_arrRecords.Length
                End If
                ' A slot is added for every online terminal, including ones that fail to connect.
                ' The array length therefore equals the number of terminals visited, with failures
                ' marked in their own slot.
                ReDim Preserve objResults.m_arrRecords(iIndex)
                objResults.m_arrRecords(iIndex) = New cTCPClient2.cRemoveWaitingListResult
                objResults.m_arrRecords(iIndex).m_iTerminalNo = objEcr.EcrNo

                If objClient.Connect(objEcr, 16000) Then
                    ' The client writes the terminal's reply, including any m_bDeleted flag,
                    ' directly into the slot passed to it.
                    objClient.UpdateSMSStatus(szGUID, eStatus, objResults.m_arrRecords(iIndex))
                Else
                    objResults.m_arrRecords(iIndex).m_bError = True
                    objResults.m_arrRecords(iIndex).m_szError = cUsrTxt.Txt("Failed To Connect To #1", objEcr.FormattedDescriptionWithIP)
                End If
                ' Disconnect is called whether or not Connect succeeded, so the shared client is
                ' reset before the next terminal.
                objClient.Disconnect()

                ' As in RemoveWaitingList, the overall deleted flag is set if any terminal reports
                ' it, and the last such terminal's number is kept.
                If objResults.m_arrRecords(iIndex).m_bDeleted Then
                    objResults.m_bDeleted = True
                    objResults.m_iTerminalNo = objEcr.EcrNo
                End If
                objIrcFile.MoveNext()
            End While
        Else
            ' Here the array stays Nothing, because no row was visited.
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If
        objIrcFile.Close()

        Return objResults
    End Function

    ''' <summary>
    ''' Sends the full waiting-list record to every online terminal in parallel tasks. The
    ''' per-terminal replies are read from the same m_objRemoveWaitingRec field that
    ''' RemoveWaitingList uses.
    ''' </summary>
    Public Function UpdateWaitingList(ByVal objRec As cWaitingList.cWaitingListRec, ByVal objThisEcr As cECRRec) As cTCPClient2.cRemoveWaitingListResult
        Dim objResults As New cTCPClient2.cRemoveWaitingListResult
        Dim objIrcFile As New cIRCFile
        Dim iDoJobTask As New ArrayList
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                Dim objEcr As New cECRRec
                objIrcFile.InitEcrRec(objEcr)
                Dim objDoJob As New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcr)
                iDoJobTask.Add(objDoJob)
                objIrcFile.MoveNext()
            End While
        End If
        objIrcFile.Close()

        If iDoJobTask.Count > 0 Then
            For Each objDoJob As cDoJobTask In iDoJobTask
                objDoJob.Start_UpdateWaitingList(objRec)
            Next

            Dim dtStop As Date = Date.Now.AddSeconds(10)
            While Date.Now < dtStop
                Dim iWaiting As Integer = 0
                For Each objDoJob As cDoJobTask In iDoJobTask
                    If objDoJob.m_bComplete = False Then
                        iWaiting += 1
                    End If
                Next
                If iWaiting = 0 Then Exit While
                Threading.Thread.Sleep(200)
            End While

            For Each objDoJob As cDoJobTask In iDoJobTask
                If objDoJob.m_bComplete Then
                    Dim iIndex As Integer
                    If objResults.m_arrRecords Is Nothing Then
                        iIndex = 0
                    Else
                        iIndex = objResults.m_arrRecords.Length
                    End If
                    ReDim Preserve objResults.m_arrRecords(iIndex)
                    objResults.m_arrRecords(iIndex) = objDoJob.m_objRemoveWaitingRec
                    ' Merging the deleted flag follows the same rule as RemoveWaitingList: any
                    ' terminal sets it, and the last one in enumeration order supplies
                    ' m_iTerminalNo.
                    If objResults.m_arrRecords(iIndex).m_bDeleted Then
                        objResults.m_bDeleted = True
                        objResults.m_iTerminalNo = objResults.m_arrRecords(iIndex).m_iTerminalNo
                    End If
                End If
            Next
        Else
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If

        Return objResults
    End Function

    ''' <summary>
    ''' Fetches a kiosk transaction from the single terminal recorded in objRec.m_iOnEcr, looked up
    ''' through the cIRCFile cache rather than the online-terminal list.
    ''' </summary>
    Public Function GetKioskOrder(ByVal szAppPath As String, ByVal objRec As cKioskOrders.cKioskOrdersRec, ByVal objThisEcr As cECRRec) As cGetKioskOrderResult
        Dim objResult As New cGetKioskOrderResult
        Dim objIrcFile As New cIRCFile
        Dim objEcr As cECRRec = objIrcFile.FindCache(objRec.m_iOnEcr)
        ' A cache miss returns an error naming the terminal number, and no connection is
        ' attempted.
        If objEcr IsNot Nothing Then
            Dim objClient As New cTCPClient2(szAppPath, objThisEcr)
            If objClient.Connect(objEcr, 16000) Then
                ' The transaction is identified on the remote terminal by objRec.m_szTrackGUID.
                Dim objGetResult As cTCPClient2.cGetKioskTransactionResult = objClient.GetKioskTransaction(objRec.m_szTrackGUID)
                If objGetResult.m_bError Then
                    objResult.m_bError = True
                    objResult.m_szError = objGetResult.m_szError
                Else
                    objResult.m_objTransaction = objGetResult.m_objTransaction
                End If
            Else
                objResult.m_bError = True
                ' These error texts are built by plain string concatenation, not through
                ' cUsrTxt.Txt as the fan-out methods do.
                objResult.m_szError = "Failed To Connect To " & objEcr.FormattedDescriptionWithNo
            End If
            ' Disconnect runs on both the success and the connect-failure paths.
            objClient.Disconnect()

        Else
            objResult.m_bError = True
            objResult.m_szError = "Failed To Find Terminal: " & objRec.m_iOnEcr
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Does the same as GetKioskOrder, but asks the terminal in objRec.m_iOnEcr for an in-store
    ''' transaction by its tracking GUID.
    ''' </summary>
    Public Function GetInstoreOrder(ByVal szAppPath As String, ByVal objRec As cInstoreOrders.cInStoreOrdersRec, ByVal objThisEcr As cECRRec) As cGetInStoreOrderResult
        Dim objResult As New cGetInStoreOrderResult
        Dim objIrcFile As New cIRCFile
        Dim objEcr As cECRRec = objIrcFile.FindCache(objRec.m_iOnEcr)
        If objEcr IsNot Nothing Then
            Dim objClient As New cTCPClient2(szAppPath, objThisEcr)
            If objClient.Connect(objEcr, 16000) Then
                Dim objGetResult As cTCPClient2.cGetInstoreTransactionResult = objClient.GetInStoreTransaction(objRec.m_szTrackGUID)
                If objGetResult.m_bError Then
                    objResult.m_bError = True
                    objResult.m_szError = objGetResult.m_szError
                Else
                    objResult.m_objTransaction = objGetResult.m_objTransaction
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = "Failed To Connect To " & objEcr.FormattedDescriptionWithNo
            End If
            objClient.Disconnect()

        Else
            objResult.m_bError = True
            objResult.m_szError = "Failed To Find Terminal: " & objRec.m_iOnEcr
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Starts a kiosk-order update on every online terminal and waits, for at most 10 seconds, for
    ''' the tasks to complete. No per-terminal outcome is copied into objResults, so the returned
    ''' object is only changed when no online terminal is found.
    ''' </summary>
    Public Function UpdateKioskOrder(ByVal objRec As cKioskOrders.cKioskOrdersRec, ByVal objThisEcr As cECRRec) As cTCPClient2.cUpdateKioskOrderResult
        Dim objResults As New cTCPClient2.cUpdateKioskOrderResult
        Dim objIrcFile As New cIRCFile
        Dim iDoJobTask As New ArrayList
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                Dim objEcr As New cECRRec
                objIrcFile.InitEcrRec(objEcr)
                Dim objDoJob As New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcr)
                iDoJobTask.Add(objDoJob)
                objIrcFile.MoveNext()
            End While
        End If
        objIrcFile.Close()

        If iDoJobTask.Count > 0 Then
            For Each objDoJob As cDoJobTask In iDoJobTask
                objDoJob.Start_UpdateKioskOrder(objRec)
            Next

            ' This is the same deadline-and-poll wait as in the other fan-out methods. Returning
            ' before the deadline depends only on every task setting m_bComplete.
            Dim dtStop As Date = Date.Now.AddSeconds(10)
            While Date.Now < dtStop
                Dim iWaiting As Integer = 0
                For Each objDoJob As cDoJobTask In iDoJobTask
                    If objDoJob.m_bComplete = False Then
                        iWaiting += 1
                    End If
                Next
                If iWaiting = 0 Then Exit While
                Threading.Thread.Sleep(200)
            End While
        Else
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If

        Return objResults
    End Function
    ''' <summary>
    ''' Mirrors UpdateKioskOrder for in-store orders. It fans out, waits up to 10 seconds, and
    ''' reports only the case where no online terminal is found.
    ''' </summary>
    Public Function UpdateInStoreOrder(ByVal objRec As cInstoreOrders.cInStoreOrdersRec, ByVal objThisEcr As cECRRec) As cTCPClient2.cUpdateInStoreOrderResult
        Dim objResults As New cTCPClient2.cUpdateInStoreOrderResult
        Dim objIrcFile As New cIRCFile
        Dim iDoJobTask As New ArrayList
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                Dim objEcr As New cECRRec
                objIrcFile.InitEcrRec(objEcr)
                Dim objDoJob As New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcr)
                iDoJobTask.Add(objDoJob)
                objIrcFile.MoveNext()
            End While
        End If
        objIrcFile.Close()

        If iDoJobTask.Count > 0 Then
            For Each objDoJob As cDoJobTask In iDoJobTask
                objDoJob.Start_UpdateInStoreOrder(objRec)
            Next

            Dim dtStop As Date = Date.Now.AddSeconds(10)
            While Date.Now < dtStop
                Dim iWaiting As Integer = 0
                For Each objDoJob As cDoJobTask In iDoJobTask
                    If objDoJob.m_bComplete = False Then
                        iWaiting += 1
                    End If
                Next
                If iWaiting = 0 Then Exit While
                Threading.Thread.Sleep(200)
            End While
        Else
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If

        Return objResults
    End Function

    ''' <summary>
    ''' Sends the booking record to the terminal stored on the record itself (m_objOnEcr), with no
    ''' cIRCFile lookup. A null m_objOnEcr is therefore not checked here.
    ''' </summary>
    Public Function UpdatePlayLinkRecord(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objRecord As cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec) As cTCPClient2.cUpdatePlayLinkRecordResult
        Dim objResults As New cTCPClient2.cUpdatePlayLinkRecordResult

        Dim objClient As New cTCPClient2(szAppPath, objThisEcr)
        If objClient.Connect(objRecord.m_objOnEcr, 16000) Then
            ' The client fills objResults in place, so the same object is returned whatever the
            ' outcome.
            objClient.UpdatePlayLinkRecord(objRecord, objResults)
        Else
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("Failed To Connect To #1", objRecord.m_objOnEcr.FormattedDescriptionWithIP)
        End If
        ' Disconnect is called even when Connect failed, which matches the pattern used by the
        ' other single-terminal methods.
        objClient.Disconnect()

        Return objResults
    End Function

    ''' <summary>
    ''' Gathers PlayLink check-ins with the given status from every online terminal. Each completed
    ''' task adds one entry to the result array, and no deleted-flag merging is done.
    ''' </summary>
    Public Function GetPlayLinkCheckins(eStatus As cPlayLinkBookingsHead.eStatus, objThisEcr As cECRRec) As cGetPlayLinkGuestsResult
        Dim objResults As New cGetPlayLinkGuestsResult
        Dim objIrcFile As New cIRCFile
        Dim iDoJobTask As New ArrayList
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                Dim objEcr As New cECRRec
                objIrcFile.InitEcrRec(objEcr)
                Dim objDoJob As New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcr)
                iDoJobTask.Add(objDoJob)
                objIrcFile.MoveNext()
            End While
        End If
        objIrcFile.Close()
        If iDoJobTask.Count > 0 Then
            For Each objDoJob As cDoJobTask In iDoJobTask
                objDoJob.Start_GetPlayLinkCheckins(eStatus)
            Next

            Dim dtStop As Date = Date.Now.AddSeconds(10)
            While Date.Now < dtStop
                Dim iWaiting As Integer = 0
                For Each objDoJob As cDoJobTask In iDoJobTask
                    If objDoJob.m_bComplete = False Then
                        iWaiting += 1
                    End If
                Next
                If iWaiting = 0 Then Exit While
                Threading.Thread.Sleep(200)
            End While

            For Each objDoJob As cDoJobTask In iDoJobTask
                If objDoJob.m_bComplete Then
                    Dim iIndex As Integer
                    If objResults.m_arrRecords Is Nothing Then
                        iIndex = 0
                    Else
                        iIndex = objResults.m_arrRecords.Length
                    End If
                    ReDim Preserve objResults.m_arrRecords(iIndex)
                    ' Each entry is the whole record that one terminal returned, so a caller has
                    ' to walk m_arrRecords to combine guests across terminals.
                    objResults.m_arrRecords(iIndex) = objDoJob.m_objPlayLinkCheckinRec
                End If
            Next
        Else
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If

        Return objResults
    End Function

    ''' <summary>
    ''' Collects the waiting list for area iAreaNo from every online terminal. Each terminal that
    ''' completes within 10 seconds adds one entry.
    ''' </summary>
    Public Function GetWaitingList(iAreaNo As Integer, objThisEcr As cECRRec) As cGetWaitingListResult
        Dim objResults As New cGetWaitingListResult
        Dim objIrcFile As New cIRCFile
        Dim iDoJobTask As New ArrayList
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                Dim objEcr As New cECRRec
                objIrcFile.InitEcrRec(objEcr)
                Dim objDoJob As New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcr)
                iDoJobTask.Add(objDoJob)
                objIrcFile.MoveNext()
            End While
        End If
        objIrcFile.Close()
        If iDoJobTask.Count > 0 Then
            For Each objDoJob As cDoJobTask In iDoJobTask
                ' The same area number goes to every terminal; the terminals are not filtered by
                ' area here.
                objDoJob.Start_GetWaitingList(iAreaNo)
            Next

            Dim dtStop As Date = Date.Now.AddSeconds(10)
            While Date.Now < dtStop
                Dim iWaiting As Integer = 0
                For Each objDoJob As cDoJobTask In iDoJobTask
                    If objDoJob.m_bComplete = False Then
                        iWaiting += 1
                    End If
                Next
                If iWaiting = 0 Then Exit While
                Threading.Thread.Sleep(200)
            End While

            For Each objDoJob As cDoJobTask In iDoJobTask
                If objDoJob.m_bComplete Then
                    Dim iIndex As Integer
                    If objResults.m_arrRecords Is Nothing Then
                        iIndex = 0
                    Else
                        iIndex = objResults.m_arrRecords.Length
                    End If
                    ReDim Preserve objResults.m_arrRecords(iIndex)
                    ' If no terminal completes in time, m_arrRecords remains Nothing while
                    ' m_bError stays False, so callers must handle a null array separately from an
                    ' error.
                    objResults.m_arrRecords(iIndex) = objDoJob.m_objGetWaitingRec
                End If
            Next
        Else
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If

        Return objResults
    End Function

    ''' <summary>
    ''' Queries every online terminal for Steltronic orders. All four filter arguments are passed
    ''' unchanged to each terminal's task.
    ''' </summary>
    Public Function GetSteltronicOrders(objThisEcr As cECRRec, lOffset As Long, eLineType As cSteltronicOrdersDet.cSteltronicOrdersDetRec.eLineType, eStatusCode As cSteltronicOrdersHead.cSteltronicOrdersHeadRec.eStatusCode, szOrderNo As String) As cGetSteltronicOrdersResult
        Dim objResults As New cGetSteltronicOrdersResult
        Dim objIrcFile As New cIRCFile
        Dim iDoJobTask As New ArrayList
        If objIrcFile.FindOnlineEcrs(-1, True) Then
            While objIrcFile.EOF = False
                Dim objEcr As New cECRRec
                objIrcFile.InitEcrRec(objEcr)
                Dim objDoJob As New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcr)
                iDoJobTask.Add(objDoJob)
                objIrcFile.MoveNext()
            End While
        End If
        objIrcFile.Close()
        If iDoJobTask.Count > 0 Then
            For Each objDoJob As cDoJobTask In iDoJobTask
                ' lOffset, eLineType, eStatusCode and szOrderNo are applied on each remote
                ' terminal. This method does no filtering or paging of its own.
                objDoJob.Start_GetSteltronicOrders(lOffset, eLineType, eStatusCode, szOrderNo)
            Next

            Dim dtStop As Date = Date.Now.AddSeconds(10)
            While Date.Now < dtStop
                Dim iWaiting As Integer = 0
                For Each objDoJob As cDoJobTask In iDoJobTask
                    If objDoJob.m_bComplete = False Then
                        iWaiting += 1
                    End If
                Next
                If iWaiting = 0 Then Exit While
                Threading.Thread.Sleep(200)
            End While

            For Each objDoJob As cDoJobTask In iDoJobTask
                If objDoJob.m_bComplete Then
                    Dim iIndex As Integer
                    If objResults.m_arrRecords Is Nothing Then
                        iIndex = 0
                    Else
                        iIndex = objResults.m_arrRecords.Length
                    End If
                    ReDim Preserve objResults.m_arrRecords(iIndex)
                    ' Results are appended in terminal enumeration order, one entry per terminal
                    ' that finished before the deadline.
                    objResults.m_arrRecords(iIndex) = objDoJob.m_objGetSteltronicgRec
                End If
            Next
        Else
            ' This is the only path that sets m_bError here. It is reached only when the
            ' online-terminal search found no terminals.
            objResults.m_bError = True
            objResults.m_szError = cUsrTxt.Txt("No Online Terminals")
        End If

        Return objResults
    End Function
#End Region

End Class
