' Completes tracked transactions that are not on an ECR and have nothing left to pay. A first pass
' reads every non-backup TrackingMaster row, loads each track file and queues those with a zero
' total that are not engineer tracks. A second pass loads each queued file again and skips the
' logged-in clerk's own normal sales. For the rest it may run PrepareSubTotal, then
' ProcessMediaFinal. A successful completion sends a track-complete message and deletes the
' tracking row. Every other outcome is only logged and leaves the row in place.
Imports PosLink
Imports System.IO
Imports EposDatabase
Imports System.Drawing.Printing
Imports EposWebComms
Imports System.Linq
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase

    Private Sub CompleteOpenTransactions(dtCurrentBusDate As Date, objThisEcr As cECRRec, szAppPath As String)
        Dim objTracks As New cTrackingMaster()
        Dim objMasterRec As cTrackMasterRec
        Dim objTransaction As cTransaction
        Dim szTrackPath As String
        Dim szKeyed As String
        Dim decTotal As Decimal
        Dim objKeyArgs As New PosLinkKeyEventArgs()
        Dim aryTracks As New ArrayList()
        Dim lCurrentClerkID As Long = 0

        ' If clerk mode on - pass the clerk ID
        If mainModule.gblOptions.objCurrentClerk Is Nothing = False Then
            lCurrentClerkID = mainModule.gblOptions.objCurrentClerk.ClerkID
        End If
        ' Any ID below 1 becomes 0, which turns off the clerk-ownership check in the second pass.
        If lCurrentClerkID < 1 Then lCurrentClerkID = 0

        cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions For Date: " & cUtilities.FormatDateString(dtCurrentBusDate))

        ' Rows are only collected here. Deletions happen in the second pass, after this recordset
        ' has been closed, so the read loop never sees rows vanish under it.
        If objTracks.Open("Select * From TrackingMaster Where IsBackup=0", True) = True Then
            While objTracks.EOF = False
                objMasterRec = New cTrackMasterRec()
                objMasterRec.InitFromDatabase(objTracks)

                ' Tracks with a positive m_iOnEcr are excluded.
                If objMasterRec.m_iOnEcr <= 0 Then ' Only those NOT ON ECR
                    szTrackPath = objMasterRec.GetTrackPath(szAppPath)
                    ' An empty path skips the row without any log entry.
                    If szTrackPath.Length > 0 Then
                        objTransaction = cTransaction.Deserialize(szTrackPath, False, szKeyed)
                        If objTransaction Is Nothing = False Then
                            decTotal = objTransaction.TotalToPay(True)
                            ' The test is exact equality. A track with 0.00 to pay is queued,
                            ' while one with 12.50 (or a negative amount) is logged with its
                            ' balance and left untouched.
                            If decTotal = Decimal.Zero Then
                                ' Engineer tracks are never auto-completed, even when their total
                                ' is zero.
                                If objTransaction.EngineerTrack = False Then
                                    aryTracks.Add(objMasterRec)
                                End If
                            Else
                                cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Transaction " & objTransaction.TrackDescription & " Has Balance: " & decTotal)
                            End If
                        Else
                            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Failed To De-Serial: " & szTrackPath)
                        End If
                    End If
                End If

                objTracks.MoveNext()
            End While
        End If
        objTracks.Close()

        If aryTracks.Count > 0 Then
            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Got " & aryTracks.Count & " Transactions")

            Dim objClerkUsage As cClerkUsageResut
            Dim objClerk As New cClerk
            Dim objClerkRec As cClerkRec
            Dim objProcessResult As cProcessMediaFinalResult

            ' The transaction is read from disk again rather than reused from the first pass, so
            ' this pass works on the file's current contents.
            For Each objMasterRec In aryTracks
                szTrackPath = objMasterRec.GetTrackPath(szAppPath)
                objTransaction = cTransaction.Deserialize(szTrackPath, False, szKeyed)
                If objTransaction Is Nothing = False Then
                    Dim bDoThisOne As Boolean = True
                    ' This check applies only when a clerk is logged in. For example, with clerk 7
                    ' logged in, a NormalSale whose Offset is 7 is skipped, but other track types
                    ' or offsets still proceed.
                    If lCurrentClerkID > 0 Then
                        If objTransaction.TrackType = cTransaction.eTrackType.NormalSale AndAlso objTransaction.Offset = lCurrentClerkID Then
                            bDoThisOne = False
                        End If
                    End If
                    If bDoThisOne = True Then
                        objClerkRec = Nothing
                        ' objClerkRec stays Nothing when the usage has no last clerk ID above
                        ' zero, and Nothing is what gets passed to the calls below.
                        objClerkUsage = objTransaction.GetClerkUsage(True)
                        If objClerkUsage.m_lLastClerkID > 0 Then
                            objClerkRec = objClerk.FindCache(objClerkUsage.m_lLastClerkID)
                        End If

                        cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Completing Track: " & objTransaction.TrackDescription & " File: " & szTrackPath)

                        Dim bAddTaxSubLine = True

                        ' bAddTaxSubLine ends up True only when this returns a non-empty list.
                        ' Both Nothing and an empty list set it to False.
                        Dim existingTaxLines = objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.TaxSubLine)
                        If existingTaxLines IsNot Nothing Then
                            If existingTaxLines.Count = 0 Then
                                bAddTaxSubLine = False
                            End If
                        Else
                            bAddTaxSubLine = False
                        End If

                        ' With no uncorrected tax sub lines, the subtotal is prepared first,
                        ' unless the transaction already records that it was done.
                        If Not bAddTaxSubLine Then
                            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "No Tax Sub Lines Found")

                            If Not objTransaction.DoneSubTotal Then
                                cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "PrepareSubTotal In CompleteOpenTransactions")

                                Call PrepareSubTotal(Nothing, mainModule.gblOptions.szAppPath, False, objTransaction, objClerkRec, Nothing, Nothing, Nothing, Nothing, objThisEcr, objKeyArgs, True)
                            End If
                        End If

                        objProcessResult = ProcessMediaFinal(objThisEcr, mainModule.gblOptions.szAppPath, Nothing, objTransaction, , , , , True, objClerkRec, Decimal.Zero, 0, , False, False, objKeyArgs, , False, False, , objThisEcr.EcrLocation, , , , , , , , m_objTabNotifications)
                        ' Only m_bComplete decides the outcome. Anything else is logged with
                        ' m_szText, and the tracking row stays for a later call to retry.
                        If objProcessResult.m_bComplete = True Then
                            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Result Was OK")

                            ' The completion message is sent before the row is deleted by its
                            ' m_lID, reusing the now-closed objTracks object for the delete.
                            cTrackingMaster.SendTrackCompleteMessage(mainModule.gblOptions.szAppPath, objMasterRec, objThisEcr, GetCurrentSession)

                            objTracks.DeleteTrack(objMasterRec.m_lID)
                        Else
                            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Result Was Error: " & objProcessResult.m_szText)
                        End If
                    Else
                        ' The logged value is the current clerk's ID, not the transaction's.
                        cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Not Processing as Clerk Open: " & lCurrentClerkID)
                    End If
                Else
                    cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions Failed To De-Serial: " & szTrackPath)
                End If
            Next
        Else
            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.CardEntry, "In CompleteOpenTransactions No Transactions To Complete")
        End If
    End Sub

End Class
End Namespace
