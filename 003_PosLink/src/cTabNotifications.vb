''' <summary>
''' Sends the notifications the till owes outside ordering and loyalty services (Pepper, 5Loyalty,
''' table codes) about the app orders on the tracks it updates, settles, moves or splits: the
''' order as the transaction now holds it, through the order update of the line's service (table
''' code orders through Pepper's order notifications, as Pepper's orders carry them). A failure is
''' reported through onCompleteNotification where a clerk is there to see it.
''' </summary>
Public Class cTabNotifications

    Public Class TabNotificationArgs
        Inherits EventArgs
        Public Property IsError As Boolean
        Public Property Title As String = String.Empty
        Public Property ErrorMsg As String = String.Empty
    End Class

    ''' <summary>
    ''' Raised when a queued notification has been sent or has failed.
    ''' </summary>
    Public Event onCompleteNotification(ByVal sender As Object, ByVal e As TabNotificationArgs)

    Public Class cPepperNotificationItem
        Public PepperOrderID As String = String.Empty
    End Class

    Public Class c5LoyaltyNotificationItem
        Public m_szOrderOrderID As String = String.Empty
    End Class

    Public Class cTableCodeNotificationItem
        Public m_szOrderOrderID As String = String.Empty
    End Class

    Public Class cOnTransferTrackResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Sends the order of notification line objLine (at position iPos of objTrans, on track
    ''' eTrackType lOffset) to its service; the order ID the service gives back, or the line's own.
    ''' szError is set when it failed.
    ''' </summary>
    Private Function SendOrder(ByVal szAppPath As String, ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec, ByVal objLine As cTransItem, ByVal bIsOpen As Boolean,
                               ByVal iPos As Integer, ByVal szPosVersion As String, ByVal eTrackType As cTransaction.eTrackType, ByVal lOffset As Long, ByRef szError As String) As String
        Dim eOrderType As cStockNetConnection.enumOrderType = If(objLine.LineType = cTransItem.eLineTypes.LoyaltyLine, cStockNetConnection.enumOrderType.e5Loyalty,
                                                                 If(objLine.LineType = cTransItem.eLineTypes.TableCodeLine, cStockNetConnection.enumOrderType.eTableCode, cStockNetConnection.enumOrderType.ePepper))
        Dim szJSON As String = objTrans.CreateOrderJSON(objLine.OrderID, objLine.UserID, iPos, objLine.PepperLineKey, objLine.PepperLocationID, String.Empty, Nothing, bIsOpen, False, Nothing,
                                                        eOrderType, eTrackType, lOffset, String.Empty, If(bIsOpen, cKioskOrders.cKioskOrdersRec.eStatusCode.eAccepted, cKioskOrders.cKioskOrdersRec.eStatusCode.eEposComplete),
                                                        szPosVersion, String.Empty, Nothing)
        If eOrderType = cStockNetConnection.enumOrderType.e5Loyalty Then
            Dim objInter As cInterfaces.c5LoyaltyInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.e5Loyalty, szAppPath), cInterfaces.c5LoyaltyInterface)
            Using obj5Loyalty As New c5LoyaltyRequests(objThisEcr.EcrNo, szAppPath, objInter.URL, objInter.UserName, objInter.Password, objInter.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, szPosVersion)
                Dim objResult As c5LoyaltyRequests.cUpdateOrderResult = obj5Loyalty.UpdateOrder(objLine.OrderID, szJSON, objLine)
                If objResult.m_bError Then szError = objResult.m_szError
                Return If(String.IsNullOrEmpty(objResult.m_szOrderID), objLine.OrderID, objResult.m_szOrderID)
            End Using
        End If
        Dim objPepper As cInterfaces.cPepperInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePepper, szAppPath), cInterfaces.cPepperInterface)
        Dim objAPI As New cPepperRequests(objThisEcr.EcrNo, objThisEcr.Description, objThisEcr.PepperTerminalCode, szAppPath, objPepper.URL, objPepper.ApplicationID, objPepper.APIToken,
                                          objPepper.LocationID, objPepper.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, szPosVersion)
        Dim objUpdate As cPepperRequests.cUpdatePepperOrderResult = objAPI.UpdatePepperOrder(objPepper.NotificationURL, objPepper.NotificationAPIToken, objPepper.NotificationApplicationID, objLine.OrderID, szJSON, objLine, objThisEcr)
        objAPI.Dispose()
        If objUpdate.m_bError Then szError = objUpdate.ErrorMessage
        objLine.LastChecksum = objUpdate.CheckSum
        Return If(String.IsNullOrEmpty(objUpdate.OrderID), objLine.OrderID, objUpdate.OrderID)
    End Function

    ''' <summary>Sends the order and reports a failure to an attended till; the order ID to keep.</summary>
    Private Function Notify(ByVal szTitle As String, ByVal szAppPath As String, ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec, ByVal objLine As cTransItem,
                            ByVal bUnattended As Boolean, ByVal bIsOpen As Boolean, ByVal iPos As Integer, ByVal szPosVersion As String) As String
        Dim szError As String = String.Empty
        Dim szOrderID As String = SendOrder(szAppPath, objTrans, objThisEcr, objLine, bIsOpen, iPos, szPosVersion, objTrans.TrackType, objTrans.Offset, szError)
        If szError.Length > 0 Then
            cLog.Log(szAppPath, cLog.eLogType.ePepperAPI, szTitle & " Notification Failed: " & szError)
            If Not bUnattended Then RaiseEvent onCompleteNotification(Me, New TabNotificationArgs With {.IsError = True, .Title = szTitle, .ErrorMsg = szError})
        End If
        Return szOrderID
    End Function

    Public Function AddPepperRequest(ByVal szAppPath As String, ByVal szOrderID As String, ByVal szUserID As String, ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec,
                                     ByVal objLine As cTransItem, ByVal bUnattended As Boolean, ByVal bIsOpen As Boolean, ByVal iPos As Integer, ByVal szPosVersion As String) As cPepperNotificationItem
        Return New cPepperNotificationItem With {.PepperOrderID = Notify("Pepper", szAppPath, objTrans, objThisEcr, objLine, bUnattended, bIsOpen, iPos, szPosVersion)}
    End Function

    Public Function Add5LoyaltyRequest(ByVal szAppPath As String, ByVal szOrderID As String, ByVal szUserID As String, ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec,
                                       ByVal objLine As cTransItem, ByVal bUnattended As Boolean, ByVal bIsOpen As Boolean, ByVal iPos As Integer, ByVal szPosVersion As String) As c5LoyaltyNotificationItem
        Return New c5LoyaltyNotificationItem With {.m_szOrderOrderID = Notify("5Loyalty", szAppPath, objTrans, objThisEcr, objLine, bUnattended, bIsOpen, iPos, szPosVersion)}
    End Function

    Public Function AddTableCodeNotificationRequest(ByVal szAppPath As String, ByVal szOrderID As String, ByVal szUserID As String, ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec,
                                                    ByVal objLine As cTransItem, ByVal bUnattended As Boolean, ByVal bIsOpen As Boolean, ByVal iPos As Integer, ByVal szPosVersion As String) As cTableCodeNotificationItem
        Return New cTableCodeNotificationItem With {.m_szOrderOrderID = Notify("Table Code", szAppPath, objTrans, objThisEcr, objLine, bUnattended, bIsOpen, iPos, szPosVersion)}
    End Function

    ''' <summary>The lines of objTrans whose app orders want notifications.</summary>
    Private Shared Function NotificationLines(ByVal objTrans As cTransaction) As IEnumerable(Of cTransItem)
        Return objTrans.TransItems.Items.Cast(Of cTransItem).Where(Function(o) o.WantNotifications AndAlso o.OrderID.Length > 0 AndAlso Not o.ErrorCorrected AndAlso
            (o.LineType = cTransItem.eLineTypes.SecurityLine OrElse o.LineType = cTransItem.eLineTypes.LoyaltyLine OrElse o.LineType = cTransItem.eLineTypes.TableCodeLine))
    End Function

    ''' <summary>
    ''' Tells the services of objTrans's app orders that the track moves to eNewType lNewOffset; the
    ''' first failure stops the move.
    ''' </summary>
    Public Function OnTransferTrack(ByVal szAppPath As String, ByVal objTrans As cTransaction, ByVal lNewOffset As Long, ByVal eNewType As cTransaction.eTrackType,
                                    ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec, ByVal szPosVersion As String) As cOnTransferTrackResult
        Dim objResult As New cOnTransferTrackResult
        If objTrans Is Nothing Then Return objResult
        For Each objLine As cTransItem In NotificationLines(objTrans).ToList
            objLine.OrderID = SendOrder(szAppPath, objTrans, objThisEcr, objLine, True, objTrans.TransactionPos, szPosVersion, eNewType, lNewOffset, objResult.m_szError)
            If objResult.m_szError.Length > 0 Then
                objResult.m_bError = True
                Exit For
            End If
        Next
        Return objResult
    End Function

    ''' <summary>
    ''' Tells the services of objTrans's app orders that objRemoved's quantity left the bill in a
    ''' split: each order is sent as objTrans holds it less that quantity.
    ''' </summary>
    Public Sub RemoveItemsAfterSplit(ByVal szAppPath As String, ByVal objRemoved As cTransaction.cRemovedItemsResult, ByVal objTrans As cTransaction,
                                     ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szPosVersion As String)
        If objTrans Is Nothing OrElse objRemoved Is Nothing OrElse objRemoved.m_objItem Is Nothing Then Exit Sub
        Dim iQty As Integer = objRemoved.m_objItem.Quantity
        objRemoved.m_objItem.Quantity = iQty - objRemoved.m_iQtyRemoved
        Try
            For Each objLine As cTransItem In NotificationLines(objTrans).ToList
                objLine.OrderID = Notify(If(objLine.LineType = cTransItem.eLineTypes.LoyaltyLine, "5Loyalty", "Pepper"), szAppPath, objTrans, objThisEcr, objLine, bUnattended, True, objTrans.TransactionPos, szPosVersion)
            Next
        Finally
            objRemoved.m_objItem.Quantity = iQty
        End Try
    End Sub

End Class
