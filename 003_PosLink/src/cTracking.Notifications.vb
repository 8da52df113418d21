' Gets the next order number and sends order notifications for a transaction, using a track master
' connection held in m_eTrackMasterResult. NextNumber first tries to connect, then asks the remote
' track master. If there is no remote object but the result is local mode, it builds the number
' from the local counter with the till number in front. SendNotification walks the transaction
' positions and sends a request for the security, loyalty and table code lines found at each one.
' Each request waits for that line's pending callbacks, and any order ID that comes back is
' written onto the line. MarkLinesStored stamps every subtotal line with a shared group GUID and
' flags lines as stored.
Imports System.Windows.Forms

Imports System.IO.Ports
Imports EposDatabase.cControl
Imports EposDatabase.cEvent
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Org.BouncyCastle.Asn1.Ocsp
Imports EposDatabase
Imports NWML
Imports HoneywellDriver
Partial Public Class cTracking
#Region "Public Variables"
#Region "Property - ApplyVoucher"

    ''' <summary>
    ''' Returns 0 in three cases: neither branch applies, the local number cannot be converted, or
    ''' the remote call itself returns 0. The remote branch is picked when the TCP object exists,
    ''' not when it is connected, so a failed connect that leaves the object in place still routes
    ''' here.
    ''' </summary>
    Public Function NextNumber(eType As EposDatabase.cControl.ControlTypes, lMaxNo As Long, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Long
        Dim szNumber As String = ""
        Dim lResult As Long = 0
        If IsConnected() = False Then
            ' The checks below read m_eTrackMasterResult after this attempt, so the connect must
            ' run first.
            ConnectToTrackMaster(False, False, True, Nothing, CType(2, EposDatabase.cLog.eLogType), objCurrentClerk, objThisEcr, bUnattended, szAppPath)
        End If
        If Not Me.m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            lResult = Me.m_eTrackMasterResult.TcpTrackMaster.NextOrderNo(eType, lMaxNo)
        ElseIf Me.m_eTrackMasterResult.Result = eTrackMasterResponse.eLocalMode Then
            Dim objControl As New EposDatabase.cControl
            szNumber = CStr(objControl.NextNumber(eType, lMaxNo))
            ' The till number is padded on the left to three digits, then the counter is
            ' appended. Till 5 with counter 42 gives "005" & "42" = 542; till 12 gives "012" &
            ' "42" = 1242. A till number of three or more digits gets no padding.
            szNumber = objThisEcr.EcrNo.ToString.PadLeft(3, "0"c) & szNumber
            ' CLng fails on a string that is not numeric or is too large for a Long, and the catch
            ' turns that into 0.
            Try
                lResult = CLng(szNumber)
            Catch ex As Exception
                lResult = 0
            End Try
        End If
        Return lResult
    End Function
#End Region

#End Region
#Region "Tracking Sub Routines"
    ''' <summary>
    ''' False when no TCP object exists, otherwise whatever the TCP object reports.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            IsConnected = False
            If Not Me.m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                IsConnected = Me.m_eTrackMasterResult.TcpTrackMaster.Connected
            End If
        End Get
    End Property
#End Region

#Region "Notifications"
    ''' <summary>
    ''' Only a Nothing transaction skips everything. Refunds, or a Nothing objNotifications, skip
    ''' the notifications but still reach the HasJustSplit reset at the end.
    ''' </summary>
    Public Sub SendNotification(ByRef objTrans As EposDatabase.cTransaction, bFinal As Boolean, lFinalMedia As Long, bUserPressedMedia As Boolean, ByVal objClerkRec As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objNotifications As cTabNotifications, ByVal szAppPath As String, bUnattended As Boolean, szPosVersion As String)
        If objTrans Is Nothing Then
            Exit Sub
        End If
        If Not objTrans.RefundFlags.IsRefund AndAlso Not objNotifications Is Nothing Then

            Dim oPepperSecurityItem As cTabNotifications.cPepperNotificationItem


            '46354
            Dim sortedPOSLines As SortedList = Nothing
            ' A non-final send covers every position not yet cashed off. A final send covers only
            ' the transaction's current position, with the same value stored as key and value.
            If bFinal = False Then
                sortedPOSLines = objTrans.GetNonCashedOffTransPOS()
            Else
                sortedPOSLines = New SortedList
                sortedPOSLines.Add(objTrans.TransactionPos, objTrans.TransactionPos)
            End If

            For Each dict As DictionaryEntry In sortedPOSLines
                Dim iPos As Integer = CInt(dict.Value)
                ' At most one security line is fetched per position.
                Dim objclsItem As EposDatabase.cTransItem = objTrans.GetLineItemWithTransPOS(EposDatabase.cTransItem.eLineTypes.SecurityLine, iPos)
                If Not objclsItem Is Nothing AndAlso objclsItem.WantNotifications Then
                    Dim i As Integer = 0

                    ' Polls every 500 ms and gives up once i passes 30, after 31 sleeps (about
                    ' 15.5 seconds). The request is then sent even if callbacks are still pending.
                    Do While objclsItem.PendingCallBack > 0
                        Thread.Sleep(500)
                        i = i + 1
                        If i > 30 Then
                            Exit Do
                        End If
                    Loop
                    ' The two branches differ only in the eighth argument: False for a final send,
                    ' True otherwise. A returned order ID replaces the line's OrderID only when it
                    ' is non-empty.
                    If bFinal Then
                        oPepperSecurityItem = objNotifications.AddPepperRequest(szAppPath, objclsItem.OrderID, objclsItem.UserID, objTrans, objThisEcr, objclsItem, bUnattended, False, iPos, szPosVersion)
                        If Not oPepperSecurityItem Is Nothing AndAlso oPepperSecurityItem.PepperOrderID.Length > 0 Then
                            objclsItem.OrderID = oPepperSecurityItem.PepperOrderID
                        End If
                    Else
                        oPepperSecurityItem = objNotifications.AddPepperRequest(szAppPath, objclsItem.OrderID, objclsItem.UserID, objTrans, objThisEcr, objclsItem, bUnattended, True, iPos, szPosVersion)
                        If Not oPepperSecurityItem Is Nothing AndAlso oPepperSecurityItem.PepperOrderID.Length > 0 Then
                            objclsItem.OrderID = oPepperSecurityItem.PepperOrderID
                        End If
                    End If
                End If
                Dim oArray As ArrayList = objTrans.GetLineItemsWithTransPOS(EposDatabase.cTransItem.eLineTypes.LoyaltyLine, iPos)
                For Each objclsLoyaltyItem As EposDatabase.cTransItem In oArray
                    ' Loyalty lines qualify only when notifications are wanted and both the user
                    ' ID and order ID are non-empty.
                    If Not objclsLoyaltyItem Is Nothing AndAlso objclsLoyaltyItem.WantNotifications AndAlso objclsLoyaltyItem.UserID.Length > 0 AndAlso objclsLoyaltyItem.OrderID.Length > 0 Then
                        Dim i As Integer = 0
                        Do While objclsLoyaltyItem.PendingCallBack > 0
                            Thread.Sleep(500)
                            i = i + 1
                            If i > 30 Then
                                Exit Do
                            End If
                        Loop
                        Dim o5LoyaltyItem As cTabNotifications.c5LoyaltyNotificationItem
                        ' Both outcomes leave the loop. At most one loyalty request is sent per
                        ' position, for the first qualifying line, even when the returned order ID
                        ' is empty.
                        If bFinal Then
                            o5LoyaltyItem = objNotifications.Add5LoyaltyRequest(szAppPath, objclsLoyaltyItem.OrderID, objclsLoyaltyItem.UserID, objTrans, objThisEcr, objclsLoyaltyItem, bUnattended, False, iPos, szPosVersion)
                            If Not o5LoyaltyItem Is Nothing AndAlso o5LoyaltyItem.m_szOrderOrderID.Length > 0 Then
                                objclsLoyaltyItem.OrderID = o5LoyaltyItem.m_szOrderOrderID
                                Exit For
                            Else
                                Exit For
                            End If
                        Else
                            o5LoyaltyItem = objNotifications.Add5LoyaltyRequest(szAppPath, objclsLoyaltyItem.OrderID, objclsLoyaltyItem.UserID, objTrans, objThisEcr, objclsLoyaltyItem, bUnattended, True, iPos, szPosVersion)
                            If Not o5LoyaltyItem Is Nothing AndAlso o5LoyaltyItem.m_szOrderOrderID.Length > 0 Then
                                objclsLoyaltyItem.OrderID = o5LoyaltyItem.m_szOrderOrderID
                                Exit For
                            Else
                                Exit For
                            End If
                        End If
                    End If
                Next



                'now tablecodes
                oArray = objTrans.GetLineItemsWithTransPOS(EposDatabase.cTransItem.eLineTypes.TableCodeLine, iPos)
                For Each objclsLoyaltyItem As EposDatabase.cTransItem In oArray
                    If Not objclsLoyaltyItem Is Nothing AndAlso objclsLoyaltyItem.WantNotifications AndAlso objclsLoyaltyItem.OrderID.Length > 0 Then
                        Dim i As Integer = 0
                        Do While objclsLoyaltyItem.PendingCallBack > 0
                            Thread.Sleep(500)
                            i = i + 1
                            If i > 30 Then
                                Exit Do
                            End If
                        Loop
                        ' Passing Not bFinal gives the same flag mapping as the two-branch form
                        ' used for security and loyalty lines.
                        Dim oTableCodeItem As cTabNotifications.cTableCodeNotificationItem = objNotifications.AddTableCodeNotificationRequest(szAppPath, objclsLoyaltyItem.OrderID, objclsLoyaltyItem.UserID, objTrans, objThisEcr, objclsLoyaltyItem, bUnattended, Not bFinal, iPos, szPosVersion)
                        If Not oTableCodeItem Is Nothing AndAlso oTableCodeItem.m_szOrderOrderID.Length > 0 Then
                            objclsLoyaltyItem.OrderID = oTableCodeItem.m_szOrderOrderID
                            ' As with loyalty lines, only the first qualifying table code line per
                            ' position gets a request.
                            Exit For
                        Else
                            Exit For
                        End If
                    End If
                Next
            Next
        End If

        ' Cleared on every call with a non-Nothing transaction, whether or not any notification
        ' went out.
        objTrans.HasJustSplit = False
    End Sub
    'not currently used (the stored flag is set when storing transactions through the method).
    Private Sub MarkLinesStored(ByVal szAppPath As String, ByVal objTrans As EposDatabase.cTransaction, ByVal bSetEFTLock As Boolean)
        'line may be stored twice - each time it is backed up there is a chance of a new line being created
        Dim sGroupGUID As String = System.Guid.NewGuid.ToString
        For Each o As EposDatabase.cTransItem In objTrans.TransItems.Items
            If Not o Is Nothing Then
                ' Only lines counted in the subtotal are grouped.
                If o.AddToSubTotal AndAlso o.TrackStoreGUID.Length = 0 Then
                    o.TrackStoreGUID = sGroupGUID
                End If
                ' When the track type is Suspend, lines keep whatever Stored value they already
                ' had.
                If objTrans.TrackType <> EposDatabase.cTransaction.eTrackType.Suspend Then
                    'treat suspends as if they havent been stored as products with different UID's can be added once suspended
                    o.Stored = True
                End If
                ' A refund total line is always reset to major group 0 before storing.
                If o.LineType = EposDatabase.cTransItem.eLineTypes.RefundTotalline Then
                    o.MajorGroup = 0
                End If

                ' The tax and subtotal checks only log a warning. They run only when bSetEFTLock
                ' is False and never change or remove the line.
                If bSetEFTLock = False Then
                    If o.LineType = EposDatabase.cTransItem.eLineTypes.TaxSubLine Then
                        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.ALL, "Warning TaxSubLine Exist on StoreTrack: " & o.Description & " " & o.TotalValue)
                    End If
                    If o.LineType = EposDatabase.cTransItem.eLineTypes.SubtotalLine Then
                        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.ALL, "Warning SubTotalLine Exist on StoreTrack: " & o.Description & " " & o.TotalValue)
                    End If
                    If o.LineType = EposDatabase.cTransItem.eLineTypes.TaxLine Then
                        '12-07-2018 IP-178328:This tax line condition has always existed but prior to v10.4 there were very few scenarios where a
                        '                    generated tax line was ever stored.  Internal testing has exposed an issue caused by the version 10.4 change 
                        '                    to open tax dialog pricing where the value of the total before tax line 80 is being set to 0.  This tax line may
                        '                    appear more than once in a transaction and being flagged as stored more than once causes the Tax to be zero.
                        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.ALL, "Warning Tax Lines Exist on StoreTrack: " & o.Description & " " & o.TotalValue)
                    End If
                End If
            End If
        Next
    End Sub

#End Region

End Class
