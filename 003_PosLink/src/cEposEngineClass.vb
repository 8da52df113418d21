' Completes PlayLink bookings when a sale is finalised, uploads queued PlayLink update files to
' the web service, and spreads a partial room posting across a transaction's charge lines.
' HandlePlayLinkFinalSale gathers the qualifying sale lines, resolves a customer, a play area and
' a booking reference, then hands everything to HandlePlayLinkCheckIn. SendPlayLinkFiles works
' through the PlayLinkUpdates folder oldest first, deleting each file once the service accepts it
' and stopping at the first failure. CalcRatio scales every charge line by the posted share, then
' calls CheckAdjustmentMatch, FixDiscDiff, FixAdjDiff and FixRatioRounding in that order so that
' discount, service charge and the grand total match the amount posted.
Option Explicit On 

Imports EposComms
Imports EposDatabase
Imports System.IO
Imports System.Threading
Imports CustomControl
Imports SoapApis.LoyaltyReference
Imports SoapApis.PlayLinkReference
Imports SoapApis.GroupReference
Imports SoapApis.GroupServices

Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Turns the PlayLink lines of a finished transaction into a check-in. It scans the lines for
    ''' PlayLink groups, finds a customer from the last loyalty card or by prompting through
    ''' AddCustomer_Function, picks a play area, and reuses or allocates a booking reference. The
    ''' returned structure is the one from HandlePlayLinkCheckIn when every earlier step succeeds;
    ''' otherwise it carries ResultError, sometimes with message text and sometimes with none.
    ''' </summary>
    Private Function HandlePlayLinkFinalSale(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objMediaRec As EposDatabase.cMediaRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, ByVal objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT
        Dim objReturn As KEYRETURN_STRUCT

        ' The result starts as OK with empty text; each later step only proceeds while iRetCode is
        ' still OK, so the first error stops the remaining steps.
        objReturn = New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim objThisTransItem As EposDatabase.cTransItem = Nothing
        ' Keyed by PlayLinkGroup number, holding one cReportTotalsRec per group whose RepQuantity
        ' collects that group's capacity; its count decides whether any booking work happens at
        ' all.
        Dim arrReportTotals As New System.Collections.Hashtable
        Dim objPlayLinkGroups As New EposDatabase.cPlayLinkGroups
        Dim objPlayLinkGroupRec As EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec
        Dim objReportTotalsRec As EposDatabase.cReportTotalsRec


        ' iTotalCapacity sums capacity across all groups and is what HandlePlayLinkCheckIn
        ' receives; iThisCapacity is the capacity of the current line only.
        Dim iTotalCapacity As Integer = 0
        Dim iNextBasketNo As Long = 0
        Dim iThisCapacity As Integer = 0

        ' Lines that passed every check, in transaction order, handed on to HandlePlayLinkCheckIn
        ' as the booked items.
        Dim arrAllAccepted As New ArrayList
        ' Stays 0 until a qualifying line already carries a booking reference; 0 later means a new
        ' reference has to be allocated.
        Dim lBookingRef As Long = 0
        For Each objThisTransItem In objTrans.TransItems.Items
            If Not objThisTransItem Is Nothing Then
                ' Only uncorrected PriceLevel1 lines that belong to a PlayLink group (group number
                ' above zero) take part; corrected lines and other line types are ignored.
                If objThisTransItem.LineType = cTransItem.eLineTypes.PriceLevel1 AndAlso _
                        objThisTransItem.CorrectedStatus = cTransItem.eCorrectionType.NotCorrected AndAlso _
                        objThisTransItem.PlayLinkGroup > 0 Then
                    ' Overwritten by every matching line, so the value passed on is the
                    ' ClerkSoldItem of the last such line, and it is set before the group lookup,
                    ' so a line whose group is not cached still sets it.
                    iNextBasketNo = objThisTransItem.ClerkSoldItem
                    ' A group missing from the cache makes the line drop out completely: it is not
                    ' booked and adds no capacity.
                    objPlayLinkGroupRec = objPlayLinkGroups.FindCache(objThisTransItem.PlayLinkGroup)
                    If Not objPlayLinkGroupRec Is Nothing Then
                        arrAllAccepted.Add(objThisTransItem)
                        ' The first positive reference found wins; later lines with a different
                        ' reference do not replace it.
                        If lBookingRef = 0 AndAlso objThisTransItem.PlayLinkBookingRef > 0 Then lBookingRef = objThisTransItem.PlayLinkBookingRef
                        If Not arrReportTotals.ContainsKey(objThisTransItem.PlayLinkGroup) Then
                            objReportTotalsRec = New EposDatabase.cReportTotalsRec
                            arrReportTotals.Add(objThisTransItem.PlayLinkGroup, objReportTotalsRec)
                        Else
                            objReportTotalsRec = arrReportTotals(objThisTransItem.PlayLinkGroup)
                        End If
                        ' Capacity is quantity times the group's CapacityUnit, e.g. quantity 3
                        ' with CapacityUnit 2 gives 6; a unit of zero or less counts as 0
                        ' capacity, although the line is still booked.
                        If objPlayLinkGroupRec.CapacityUnit > 0 Then
                            iThisCapacity = objThisTransItem.Quantity * objPlayLinkGroupRec.CapacityUnit
                        Else
                            iThisCapacity = 0
                        End If
                        objReportTotalsRec.RepQuantity += iThisCapacity
                        If objPlayLinkGroupRec.CapacityUnit > 0 Then
                            iTotalCapacity += iThisCapacity
                        End If
                    End If
                End If
            End If
        Next


        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            ' When no line qualified, the method returns OK with empty text and no customer, area
            ' or booking work is done.
            If arrReportTotals.Count > 0 Then
                'Get Current PlayLink TimeSlot
                Dim objTimeSlots As New EposDatabase.cPlayLinkTimeSlots
                ' The time slot is looked up for the moment of the sale, not for any time held on
                ' the transaction.
                Dim objTimeSlot As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot = objTimeSlots.GetSlot(Date.Now)
                Dim objPlayLinkCustomer As EposDatabase.cCustomerInfo = Nothing
                Dim bNeedAdd As Boolean
                ' A loyalty customer on the transaction is copied field by field into a
                ' cCustomerInfo, so no customer prompt is needed; if GetLastLoyaltyCard returns
                ' Nothing, the prompt path below runs instead.
                If objTrans.HasLoyaltyCustomer Then
                    Dim objLoyaltyCard As EposDatabase.cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard
                    If Not objLoyaltyCard Is Nothing Then
                        objPlayLinkCustomer = New EposDatabase.cCustomerInfo
                        objPlayLinkCustomer.m_lCustomerNo = objLoyaltyCard.m_lCustomerNo
                        objPlayLinkCustomer.m_szTitle = objLoyaltyCard.Title
                        objPlayLinkCustomer.m_szFirstName = objLoyaltyCard.FirstName
                        objPlayLinkCustomer.m_szLastName = objLoyaltyCard.LastName
                    End If
                End If
                bNeedAdd = False

                If objPlayLinkCustomer Is Nothing Then
                    ' Without a loyalty customer the clerk is asked for one; an error from that
                    ' call returns its message, and on success m_bNeedAdd tells the check-in
                    ' whether the customer still has to be created.
                    Dim objAddCustomerResult As cAddCustomerResult = AddCustomer_Function(objJournal, objTrans, Nothing, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    If objAddCustomerResult.m_bError = True Then
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = objAddCustomerResult.m_szError
                    Else
                        objPlayLinkCustomer = objAddCustomerResult.m_objCustomer
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                        bNeedAdd = objAddCustomerResult.m_bNeedAdd
                    End If
                End If
                If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    ' A successful AddCustomer_Function result with no customer object still ends
                    ' as ResultError, with no text set.
                    If Not objPlayLinkCustomer Is Nothing Then
                        Dim objPlayLinkArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec = Nothing
                        Dim objPlayLinkAreas As New EposDatabase.cPlayLinkAreas
                        ' A positive PlayLinkDefaultArea option is tried first; when the option is
                        ' 0 or that area is not in the cache, the area table is queried instead.
                        If cGlobalOptions.GetOption.PlayLinkDefaultArea > 0 Then objPlayLinkArea = objPlayLinkAreas.FindCache(cGlobalOptions.GetOption.PlayLinkDefaultArea)
                        If objPlayLinkArea Is Nothing Then
                            ' Areas are read in Offset order, which is also the order shown in the
                            ' selection list.
                            If objPlayLinkAreas.Open("Select * From PlayLinkAreas Order By Offset", False) Then
                                If Not objPlayLinkAreas.EOF Then
                                    'More Than one area?
                                    If objPlayLinkAreas.RecordCount > 1 Then
                                        ' When unattended and several areas exist, no dialog is
                                        ' shown and the area passed to the check-in stays Nothing.
                                        If bUnattended = False Then
                                            Dim objListSelection As New frmListSelection
                                            objListSelection.Title = cUsrTxt.Txt("Select Area")
                                            objListSelection.AddCol(1, "Area NoXXX", "Area No")
                                            objListSelection.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                                            objListSelection.ShowHeaders = True
                                            objListSelection.ItemPadding(24)
                                            ' Each row shows the area's Offset and Description,
                                            ' and the Offset is also kept in ItemData so the
                                            ' chosen row can be looked up again in the cache.
                                            Do While Not objPlayLinkAreas.EOF
                                                Dim lvArea As CustomControl.RoundedListview.RoundedListViewItem
                                                lvArea = New CustomControl.RoundedListview.RoundedListViewItem
                                                lvArea.SetItem(1, 1, CObj(objPlayLinkAreas.LongValue("Offset")))
                                                lvArea.SetItem(2, 1, objPlayLinkAreas.StringValue("Description"))
                                                lvArea.ItemData = objPlayLinkAreas.LongValue("Offset")
                                                objListSelection.AddItem(lvArea)
                                                objPlayLinkAreas.MoveNext()
                                            Loop
                                            objListSelection.ShowDialog(m_ObjBaseForm)
                                            ' Cancelling the dialog fails the sale step with
                                            ' ResultError and no message; OK with no row selected
                                            ' leaves the area as Nothing and carries on.
                                            If objListSelection.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                                Dim lvSelected As CustomControl.RoundedListview.RoundedListViewItem = objListSelection.SelectedListItem
                                                If Not lvSelected Is Nothing Then objPlayLinkArea = objPlayLinkAreas.FindCache(CInt(lvSelected.LongItemData))
                                            Else
                                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            End If
                                            objListSelection.Dispose()
                                            objListSelection = Nothing
                                        End If
                                    Else
                                        'Only One Area So Just Use It
                                        objPlayLinkArea = objPlayLinkAreas.FindCache(CInt(objPlayLinkAreas.LongValue("Offset")))
                                    End If
                                End If
                            End If
                            ' The recordset is closed on every route through the query branch,
                            ' including when Open fails.
                            objPlayLinkAreas.Close()
                        End If
                        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ' Only when no line already carried a reference is a new one taken
                            ' from cPlayLinkBookingsHead; a result still below 1 is reported as an
                            ' error.
                            If lBookingRef < 1 Then lBookingRef = cPlayLinkBookingsHead.NextBookingRef
                            If lBookingRef > 0 Then
                                ' The check-in result replaces objReturn entirely, so its code and
                                ' text are what the caller sees.
                                objReturn = HandlePlayLinkCheckIn(objThisEcr, objJournal, iTotalCapacity, objPlayLinkArea, objPlayLinkCustomer, objTrans, objTimeSlot, iNextBasketNo, _
                                                arrAllAccepted, lBookingRef, objCurrentClerk, objKeyEventArgs, objRearForm, bNeedAdd, Nothing, bUnattended, _
                                                objRearDisplay, objSalesBroadcast, objCCTVDevice)

                            Else
                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objReturn.szText = cUsrTxt.Txt("Cannot Get Next Booking Reference")
                            End If
                        Else
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                    Else
                        'No Valid Customer Was Returned
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                End If

            End If
        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Uploads the PlayLink update files queued under the application path, one file per request,
    ''' and deletes each file once it has been handled. Returns False when a service call fails or a
    ''' file could not be read completely, and True otherwise, including when nothing was sent.
    ''' </summary>
    Public Function SendPlayLinkFiles() As Boolean
        Dim objPlayLinkRequest As cPosLinkPlayLinkRequests = Nothing
        Dim arrFiles As ArrayList
        Dim szUpdatePath As String = gblOptions.szAppPath & "PlayLinkUpdates"
        Dim i As Integer
        Dim szFilename As String
        Dim szRequestFilename As String
        Dim objStream As FileStream = Nothing
        Dim bBufferLastBlock As Boolean
        Dim iBufferLength As Long
        Dim bSendOK As Boolean
        Dim arrToSend As Byte()
        Dim bAllOK As Boolean
        bAllOK = True
        ' Without a company code, a location code and a loyalty web service URL nothing is
        ' attempted, no files are touched and the result is True.
        If cGlobalOptions.GetOption.CompanyCode.Length > 0 AndAlso cGlobalOptions.GetOption.LocationCode.Length > 0 AndAlso cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 0 Then
            ' Files come back oldest first so bookings reach the service in the order they were
            ' written.
            arrFiles = EposDatabase.cUtilities.GetFiles(szUpdatePath, "*.*", clsCompareFileInfo.eSortOrder.eDateAscendingFirst)
            ' The number of files found is published in gblOptions before any is sent.
            gblOptions.iPlayLinkFilesToSendCount = arrFiles.Count
            If gblOptions.iPlayLinkFilesToSendCount > 0 Then
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eGlobal, "In SendPlayLinkFiles = " & gblOptions.iPlayLinkFilesToSendCount)
                For i = 0 To arrFiles.Count - 1
                    szFilename = arrFiles.Item(i)
                    bSendOK = False
                    ' When the posting thread flag has been cleared the loop stops, leaving the
                    ' remaining files for a later call.
                    If m_bPostSales1ThreadRunning = False Then Exit For
                    szRequestFilename = Path.GetFileName(szFilename)
                    Dim szPath As String = Path.GetFileNameWithoutExtension(szFilename)
                    Dim szExt As String = Path.GetExtension(szFilename)

                    'If the extension is {D} then don't do anything - just ignore it
                    If szExt.ToUpper = ".{D}" Then
                        Continue For
                    End If

                    ' When the file cannot be opened it is neither sent nor deleted, and the loop
                    ' moves on to the next file.
                    objStream = EposDatabase.cUtilities.OpenFileStream(szFilename)
                    If Not objStream Is Nothing Then
                        ' The whole file is read into arrToSend and the stream is closed straight
                        ' away, so the file is not held open during the web service call.
                        ReadInBuffer(objStream, arrToSend, iBufferLength, bBufferLastBlock)
                        EposDatabase.cUtilities.CloseFileStream(objStream)
                        ' An empty file has nothing to send and is deleted through bSendOK being
                        ' set to True below.
                        If iBufferLength > 0 Then
                            ' A read that did not end on the last block leaves the file in place,
                            ' marks the run as failed and stops the loop.
                            If bBufferLastBlock Then
                                Dim objDate As cDateFromFileResult = DateFromFileName(szFilename)
                                bSendOK = False

                                ' A file that DateFromFileName marks as a non-sales file keeps
                                ' bSendOK False, so it stays on disk while the loop continues with
                                ' the next file.
                                If Not objDate.m_bNonSalesFile Then
                                    'is it an update file eg 150420056778.in
                                    Select Case szExt.ToUpper
                                        Case ".{D}"
                                            bSendOK = False
                                            Thread.Sleep(0)
                                        Case ".IN"
                                            ' One request object is created on first use and
                                            ' reused for every later file in this call; it is
                                            ' disposed after the loop.
                                            If objPlayLinkRequest Is Nothing Then objPlayLinkRequest = New cPosLinkPlayLinkRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            ' An .IN file is a check-in and is sent with status
                                            ' eCheckInSold; the file name itself is passed as the
                                            ' request's name.
                                            Dim objUpdateResult As cHandlePlayLinkCheckInCheckOutResult = objPlayLinkRequest.HandlePlayLinkCheckInCheckOut(szRequestFilename, arrToSend, arrToSend.Length, eBookingStatus.eCheckInSold)
                                            If Not objUpdateResult Is Nothing Then
                                                ' Success clears the stored service error and lets
                                                ' the file be deleted; an error code keeps the file,
                                                ' stores the error text and stops the loop.
                                                If objUpdateResult.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
                                                    m_szLastPlayLink_ServiceException = String.Empty
                                                    bSendOK = True
                                                Else
                                                    m_szLastPlayLink_ServiceException = objUpdateResult.m_szError
                                                    bAllOK = False
                                                End If
                                            Else
                                                ' A Nothing result means the call itself failed, so
                                                ' the request object's LastException is stored
                                                ' instead of a service error.
                                                m_szLastPlayLink_ServiceException = objPlayLinkRequest.LastException
                                                bAllOK = False
                                            End If
                                        Case ".OUT"
                                            If objPlayLinkRequest Is Nothing Then objPlayLinkRequest = New cPosLinkPlayLinkRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            ' An .OUT file is a check-out and goes through the
                                            ' same call with status eCheckOutVoid.
                                            Dim objUpdateResult As cHandlePlayLinkCheckInCheckOutResult = objPlayLinkRequest.HandlePlayLinkCheckInCheckOut(szRequestFilename, arrToSend, arrToSend.Length, eBookingStatus.eCheckOutVoid)
                                            If Not objUpdateResult Is Nothing Then
                                                If objUpdateResult.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
                                                    m_szLastPlayLink_ServiceException = String.Empty
                                                    bSendOK = True
                                                Else
                                                    m_szLastPlayLink_ServiceException = objUpdateResult.m_szError
                                                    bAllOK = False
                                                End If
                                            Else
                                                m_szLastPlayLink_ServiceException = objPlayLinkRequest.LastException
                                                bAllOK = False
                                            End If
                                        Case ".UPD"
                                            If objPlayLinkRequest Is Nothing Then objPlayLinkRequest = New cPosLinkPlayLinkRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            ' An .UPD file is a booking change and uses
                                            ' UpdatePlayLinkBooking rather than the
                                            ' check-in/check-out call.
                                            Dim objUpdateResult As cUpdatePlayLinkBookingResult = objPlayLinkRequest.UpdatePlayLinkBooking(szRequestFilename, arrToSend, arrToSend.Length)
                                            If Not objUpdateResult Is Nothing Then
                                                If objUpdateResult.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
                                                    m_szLastPlayLink_ServiceException = String.Empty
                                                    bSendOK = True
                                                Else
                                                    m_szLastPlayLink_ServiceException = objUpdateResult.m_szError
                                                    bAllOK = False
                                                End If
                                            Else
                                                m_szLastPlayLink_ServiceException = objPlayLinkRequest.LastException
                                                bAllOK = False
                                            End If
                                        Case Else
                                            bSendOK = True 'If other file just get rid of it
                                    End Select
                                End If
                            Else
                                'File changed
                                bSendOK = False
                                bAllOK = False
                                Exit For
                            End If
                        Else
                            bSendOK = True
                        End If
                        EposDatabase.cUtilities.CloseFileStream(objStream)
                    End If
                    ' A file is deleted only after it was accepted, was empty, or had an extension
                    ' the service does not handle.
                    If bSendOK Then EposDatabase.cUtilities.DeleteFile(szFilename)
                    ' The first failure stops the run, so later files are not sent ahead of the
                    ' one that failed.
                    If Not bAllOK Then Exit For
                Next

                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eGlobal, "Out SendPlayLinkFiles")
            End If
        End If

        If Not objPlayLinkRequest Is Nothing Then
            objPlayLinkRequest.Dispose()
            objPlayLinkRequest = Nothing
        End If

        ' True when every file looked at was handled or left aside without error.
        Return bAllOK
    End Function


    ''' <summary>
    ''' Compares what the charge lines carry as discount and service charge with what the Adjustment
    ''' lines were given. PriceLevel1 lines supply the expected TotalDiscount and TotalService;
    ''' Adjustment lines add their TotalValue to the service or discount side according to
    ''' m_bIsServiceCharge.
    ''' </summary>
    Private Function CheckAdjustmentMatch(ByVal arrChargeItems As SortedList) As DifferenceResult
        Dim dOrigDiscTotal As Decimal = New Decimal()
        Dim dOrigServCharge As Decimal = New Decimal()
        Dim dAdjChrgTotal As Decimal = New Decimal()
        Dim dAdjDiscTotal As Decimal = New Decimal()


        Dim objReturn As DifferenceResult = New DifferenceResult
        Dim objCurrentItem As cRoomSummaryItems.cPostingItem
        'Accumulate totals
        For Each objCurrentItem In arrChargeItems.Values
            If objCurrentItem.m_eLineType = cTransItem.eLineTypes.PriceLevel1 Then
                dOrigDiscTotal += objCurrentItem.TotalDiscount
                dOrigServCharge += objCurrentItem.TotalService
            End If
            If objCurrentItem.m_eLineType = cTransItem.eLineTypes.Adjustment Then
                If objCurrentItem.m_bIsServiceCharge Then
                    dAdjChrgTotal += objCurrentItem.TotalValue
                Else
                    dAdjDiscTotal += objCurrentItem.TotalValue
                End If
            End If
        Next
        'Work Out How Far Off It Is 
        objReturn.DiscDiff = dOrigDiscTotal - dAdjDiscTotal
        objReturn.ServiceDiff = dOrigServCharge - dAdjChrgTotal

        Return objReturn
    End Function

    'Try To Add Back The Difference For Service Charge
    Private Sub FixAdjDiff(ByVal objDiff As DifferenceResult, ByVal arrPlusWithService As ArrayList)
        'Attempt To Fix 
        Dim dOrigDiff As Decimal
        Dim dAddRemVal As Decimal
        ' Passes the service charge difference to each service-carrying item in turn through
        ' FixServ, starting with the full difference in dAddRemVal.
        dOrigDiff = objDiff.ServiceDiff
        dAddRemVal = dOrigDiff

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "CalcRatio Plu ServiceCharge has difference of " & dOrigDiff & " So attempting fix")

        Dim bFlagLast As Boolean
        Dim bIsMinus As Boolean = False

        ' The sign is worked out once up front, so FixServ is told whether it is adding back or
        ' taking away.
        If dOrigDiff < 0 Then bIsMinus = True
        bFlagLast = False
        If arrPlusWithService.Count > 0 Then
            ' bFlagLast is set only for the final item, letting FixServ know that nothing after it
            ' can absorb what is left.
            For iAddIndex As Integer = 0 To arrPlusWithService.Count - 1
                Dim objPostItem As cRoomSummaryItems.cPostingItem = arrPlusWithService.Item(iAddIndex)
                'Need to know that we are on the last service on charges item
                If iAddIndex = arrPlusWithService.Count - 1 Then bFlagLast = True
                ' The loop ends early once dAddRemVal reaches zero, which depends on FixServ
                ' reducing the value handed to it.
                objPostItem.FixServ(dAddRemVal, bFlagLast, bIsMinus)
                'If we have a difference of 0 then we can quit
                If dAddRemVal = 0 Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same walk as FixAdjDiff but for the discount difference, passing it through FixDisc to the
    ''' items that carry a discount.
    ''' </summary>
    Private Sub FixDiscDiff(ByVal objDiff As DifferenceResult, ByVal arrPlusWithDisc As ArrayList)
        'Attempt To Fix
        Dim dOrigDiff As Decimal
        Dim dAddRemVal As Decimal
        dOrigDiff = objDiff.DiscDiff
        dAddRemVal = dOrigDiff
        Dim bFlagLast As Boolean
        Dim bIsMinus As Boolean = False
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "CalcRatio Plu Discount has difference of " & dOrigDiff & " So attempting fix")
        ' A negative DiscDiff means the discount adjustments overshoot, and bIsMinus tells FixDisc
        ' to take value back.
        If dOrigDiff < 0 Then bIsMinus = True

        bFlagLast = False
        If arrPlusWithDisc.Count > 0 Then
            For iAddIndex As Integer = 0 To arrPlusWithDisc.Count - 1
                Dim objPostItem As cRoomSummaryItems.cPostingItem = arrPlusWithDisc.Item(iAddIndex)
                'Need to know that we are on the last discounted item
                If iAddIndex = arrPlusWithDisc.Count - 1 Then bFlagLast = True
                ' bFlagLast is True only for the final item; an empty list means nothing is
                ' changed.
                objPostItem.FixDisc(dAddRemVal, bFlagLast, bIsMinus)
                'If we have a difference of 0 then we can quit
                If dAddRemVal = 0 Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' Splits a partial posting across the charge items of the posting collections in proportion to
    ''' the transaction total. Each line type first gets its share of dValueToPost, then items get
    ''' their share of it, then tax, discount, service and adjustment values are spread the same
    ''' way, and finally CheckAdjustmentMatch, FixDiscDiff, FixAdjDiff and FixRatioRounding correct
    ''' any rounding difference.
    ''' </summary>
    Private Sub CalcRatio(ByVal dValueToPost As Decimal, ByVal arrPostingItems As Collection, ByVal objTransTotals As cRatioTotals, ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec)


        Dim dRoomRatio As Double

        'Calculate the % ratio for what we need to post
        dRoomRatio = 1

        ' The ratio is the part of the transaction being posted, e.g. 50.00 of a 200.00
        ' transaction gives 0.25; a zero transaction total keeps the ratio at 1 and avoids
        ' dividing by zero.
        If objTransTotals.m_dTransactionTotal <> 0 Then
            dRoomRatio = dValueToPost / objTransTotals.m_dTransactionTotal
        End If

        ' The full posting value is the pool that the adjustment step below draws from.
        Dim dRoomAdjVal As Decimal = dValueToPost
        ' Each transaction-wide total is scaled by the ratio, e.g. a non add-on tax of 20.00 at a
        ' ratio of 0.25 gives 5.00, then rounded to two places to make the pools handed out item
        ' by item.
        Dim dRoomNonAddOnTax As Decimal = objTransTotals.m_dTransactionNonAddOnTaxTotal * dRoomRatio
        Dim dRoomAddOnTax As Decimal = objTransTotals.m_dTransactionAddOnTaxTotal * dRoomRatio
        Dim dRoomPLUDiscount As Decimal = objTransTotals.m_dTransactionDiscountTotal * dRoomRatio
        Dim dRoomPLUService As Decimal = objTransTotals.m_dTransactionServiceTotal * dRoomRatio
        Dim dRoomPLUServ As Decimal = Math.Round(dRoomPLUService, 2)
        Dim dRoomPLUDisc As Decimal = Math.Round(dRoomPLUDiscount, 2)
        Dim dRoomRoundedAddOnTax As Decimal = Math.Round(dRoomAddOnTax, 2)
        Dim dRoomRoundedNonAddOnTax As Decimal = Math.Round(dRoomNonAddOnTax, 2)

        Dim bFlagLast As Boolean
        Dim objChargeItems As New SortedList
        'Get All Relevant Charge Items From The Rooms Interface And Put In A Sorted List
        Dim iIndex As Integer = 0
        Dim objItem As cRoomSummaryItems.cPostingItem = Nothing
        Dim objPosItems As cRoomSummaryItems
        ' Items with a zero value and media items are left out; the rest are stored in a
        ' SortedList under increasing integer keys, so reading by index keeps their original
        ' order.
        For Each objPosItems In arrPostingItems
            For Each objItem In objPosItems.Items
                If objItem.TotalValue = 0 Then Continue For

                'Skip any media types
                If objItem.IsMediaType Then Continue For

                objChargeItems.Add(iIndex, objItem)
                iIndex += 1
            Next
        Next

        'First Add Back Up Rounding Differences For Those Lines With Discount
        'And Service Charge
        Dim arrPLUsWithDiscount As New ArrayList
        Dim arrPLUsWithService As New ArrayList
        Dim dOrigDiscountTotal As Decimal = 0

        Dim iIndexInnerIndex, iIndexOuterIndex As Integer
        Dim dTotalOfValForType As TotalForType
        Dim iNumberOfDifferentTypes As Integer = 0
        Dim dTotalOfAllTypes As Decimal = 0

        'Work Out Total Value For Each Line Type
        Dim dPlusTotal As Decimal = 0

        ' Groups the items by line type; the generic SortedList keeps the types in ascending enum
        ' order, which decides which type counts as last below.
        Dim arrLineTypeTotals As New SortedList(Of cTransItem.eLineTypes, TotalForType)
        For iIndexOuterIndex = 0 To objChargeItems.Count - 1
            objItem = objChargeItems.Item(iIndexOuterIndex)
            Dim objTypeTotal As TotalForType
            If arrLineTypeTotals.ContainsKey(objItem.m_eLineType) Then
                objTypeTotal = arrLineTypeTotals.Item(objItem.m_eLineType)
            Else
                objTypeTotal = New TotalForType
                arrLineTypeTotals.Add(objItem.m_eLineType, objTypeTotal)
            End If
            objTypeTotal.RoomItems.Add(objItem)
            ' Each type collects its items and the sum of their ItemVal, the base from which its
            ' share of the posting is worked out.
            objTypeTotal.TotalValForType += objItem.ItemVal
            If objItem.m_eLineType = cTransItem.eLineTypes.PriceLevel1 Then dOrigDiscountTotal += objItem.TotalDiscount
            If objItem.m_eLineType = cTransItem.eLineTypes.Adjustment AndAlso objItem.m_bIsServiceCharge = False Then
                dPlusTotal += objItem.TotalValue
            End If
        Next

        Dim dTotalBeforeRounding As Decimal = 0
        Dim iRatioCounter As Integer
        iNumberOfDifferentTypes = arrLineTypeTotals.Keys.Count
        Dim iTotal As Integer = iNumberOfDifferentTypes

        dTotalBeforeRounding = dValueToPost
        ' Each type gets its value times the ratio rounded to two places, except the last type,
        ' which gets whatever of dValueToPost remains, so the type shares add up exactly; e.g.
        ' posting 33.33 over two types, if the first comes to 16.66 the last gets 33.33 - 16.66 =
        ' 16.67.
        For Each dTotalOfValForType In arrLineTypeTotals.Values
            iRatioCounter += 1
            dTotalOfValForType.RatioValue = EposDatabase.cUtilities.RoundDown(dTotalOfValForType.TotalValForType * dRoomRatio, 2)
            If iRatioCounter = iTotal Then
                dTotalOfValForType.RatioValue = dTotalBeforeRounding
            End If
            dTotalOfAllTypes += dTotalOfValForType.RatioValue
            'Take this figure away from the total
            dTotalBeforeRounding = dTotalBeforeRounding - dTotalOfValForType.RatioValue
        Next

        Dim dAllocThisAmount As Decimal = 0
        ' Within a type, each item's SetRatioValue returns the part it took, which is subtracted
        ' from the type's share, and bFlagLast marks the type's final item so the remainder can
        ' land there.
        For Each dTotalOfValForType In arrLineTypeTotals.Values
            bFlagLast = False
            dAllocThisAmount = dTotalOfValForType.RatioValue
            For iIndexInnerIndex = 0 To dTotalOfValForType.RoomItems.Count - 1
                objItem = dTotalOfValForType.RoomItems.Item(iIndexInnerIndex)
                If iIndexInnerIndex = dTotalOfValForType.RoomItems.Count - 1 Then bFlagLast = True
                Dim objResult As cRoomSummaryItems.cPostingItem.cSetRatioResult = objItem.SetRatioValue(dRoomRatio, dAllocThisAmount, bFlagLast)
                dAllocThisAmount = dAllocThisAmount - objResult.m_dRatioValue
                ' PriceLevel1 items go on to receive tax, discount and service portions, and every
                ' item that is not an Adjustment takes part in the adjustment split.
                If objItem.m_eLineType = cTransItem.eLineTypes.PriceLevel1 Then arrPLUsWithDiscount.Add(objItem)
                If Not objItem.m_eLineType = cTransItem.eLineTypes.Adjustment Then arrPLUsWithService.Add(objItem)
            Next
        Next

        bFlagLast = False
        'Add back The Minus
        Dim arrPosToBack As New ArrayList
        Dim arrServToBack As New ArrayList
        ' The rounded tax, discount and service pools are handed out over the PriceLevel1 items,
        ' each pool reduced by what SetRatioPLUBits reports, with the last item flagged.
        If arrPLUsWithDiscount.Count > 0 Then
            For iIndexInnerIndex = 0 To arrPLUsWithDiscount.Count - 1
                'Remove all add on tax, discount, service charge from the adjustment
                objItem = arrPLUsWithDiscount.Item(iIndexInnerIndex)
                If iIndexInnerIndex = arrPLUsWithDiscount.Count - 1 Then bFlagLast = True
                Dim objResult As cRoomSummaryItems.cPostingItem.cSetRatioResult = objItem.SetRatioPLUBits(dRoomRatio, dRoomRoundedNonAddOnTax, dRoomRoundedAddOnTax, dRoomPLUDisc, dRoomPLUServ, bFlagLast)
                dRoomRoundedNonAddOnTax = dRoomRoundedNonAddOnTax - objResult.m_dRatioNonAddOnTax
                dRoomRoundedAddOnTax = dRoomRoundedAddOnTax - objResult.m_dRatioAddOnTax
                dRoomPLUDisc = dRoomPLUDisc - objResult.m_dRatioDiscount
                dRoomPLUServ = dRoomPLUServ - objResult.m_dRatioService
                ' Items left with a discount or a service charge are the ones the difference fixes
                ' may later correct.
                If objItem.TotalDiscount <> 0 Then arrPosToBack.Add(objItem)
                If objItem.TotalService <> 0 Then arrServToBack.Add(objItem)
            Next
        End If

        'Now Allocate Any Adjustment Value Of The Room
        bFlagLast = False
        ' The full posting value is then spread as an adjusted value over the non-Adjustment
        ' items, each SetAdjRatio call reducing what remains.
        For iIndexInnerIndex = 0 To arrPLUsWithService.Count - 1
            objItem = arrPLUsWithService.Item(iIndexInnerIndex)
            If iIndexInnerIndex = arrPLUsWithService.Count - 1 Then bFlagLast = True
            Dim objResult As cRoomSummaryItems.cPostingItem.cSetRatioResult = objItem.SetAdjRatio(dRoomRatio, dRoomAdjVal, bFlagLast)
            dRoomAdjVal = dRoomAdjVal - objResult.m_dRatioAdjustedVal
        Next

        ' Any difference between the expected and allocated discount or service is put back only
        ' on items that actually carry a discount or a service charge.
        Dim objdiffercheck As DifferenceResult = CheckAdjustmentMatch(objChargeItems)
        If objdiffercheck.DiscDiff <> 0 Then
            FixDiscDiff(objdiffercheck, arrPosToBack)
        End If
        If objdiffercheck.ServiceDiff <> 0 Then
            FixAdjDiff(objdiffercheck, arrServToBack)
        End If


        ' The grand total of every posting collection is checked against the posted amount, and
        ' only a mismatch triggers the final rounding fix.
        Dim dTestTotal As Decimal = 0
        Dim objSummaryItems As cRoomSummaryItems
        For Each objSummaryItems In arrPostingItems
            dTestTotal = dTestTotal + objSummaryItems.TotalValueOfItems
        Next

        If dTestTotal <> dValueToPost Then

            FixRatioRounding(dValueToPost, dTestTotal, arrPLUsWithDiscount, arrPostingItems)
        End If

    End Sub

    ''' <summary>
    ''' Closes the gap between the posted amount and the summed item totals by nudging PriceLevel1
    ''' items a cent at a time through AddValue. It re-sums afterwards and only logs whether the fix
    ''' worked; a remaining difference is not raised or returned.
    ''' </summary>
    Private Sub FixRatioRounding(ByVal dValueToPost As Decimal, ByVal dTestTotal As Decimal, ByVal arrPLUItems As ArrayList, ByVal arrPostingItems As Collection)
        Dim dRoundingDiff As Decimal
        Dim iRoundingHunt As Integer
        Dim dAddRemVal As Decimal
        Dim dRoundingAdd As Decimal
        Dim objItem As cRoomSummaryItems.cPostingItem = Nothing
        ' The difference is posted minus summed, e.g. posting 100.00 with items summing 99.98
        ' gives 0.02, so the step is +0.01; a negative difference uses -0.01.
        dRoundingDiff = dValueToPost - dTestTotal
        dAddRemVal = dRoundingDiff
        dRoundingAdd = 0.01D

        If dRoundingDiff < 0 Then dRoundingAdd = -0.01D

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "FixRatioRounding Has a difference of " & dRoundingDiff & " So attempting fix ValueToPost = " & dValueToPost & " TestTotal = " & dTestTotal)
        'Collect the items that carry a value
        Dim arrSummaryItems As New ArrayList
        ' Only items that still hold a value take part; if none do, nothing is changed and the
        ' recount logs the remaining difference.
        For Each objItem In arrPLUItems
            If objItem.TotalValue <> 0 Then
                arrSummaryItems.Add(objItem)
            End If
        Next
        If arrSummaryItems.Count > 0 Then
            Dim bFlagLast As Boolean = False
            ' AddValue receives the one-cent step, what is still to place and whether this is the
            ' final item, and returns the amount it applied, which is taken off the remainder; the
            ' walk stops once nothing is left.
            For iRoundingHunt = 0 To arrSummaryItems.Count - 1
                objItem = arrSummaryItems.Item(iRoundingHunt)
                If iRoundingHunt = arrSummaryItems.Count - 1 Then bFlagLast = True
                Dim objResult As cRoomSummaryItems.cPostingItem.cSetRatioResult = objItem.AddValue(dRoundingAdd, dAddRemVal, bFlagLast)
                dAddRemVal = dAddRemVal - objResult.m_dRatioValue
                If dAddRemVal = 0 Then Exit For
            Next
        End If

        'Loop Through Object And Check Total Again
        Dim dTestAferFixTotal As Decimal = 0
        Dim objSummaryItems As cRoomSummaryItems
        ' The recount goes over every posting collection, not just the items adjusted, so it
        ' confirms the overall total.
        For Each objSummaryItems In arrPostingItems
            dTestAferFixTotal = dTestAferFixTotal + objSummaryItems.TotalValueOfItems
        Next
        If dValueToPost <> dTestAferFixTotal Then
            dRoundingDiff = dValueToPost - dTestAferFixTotal
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "FixRatioRounding Fix Has Failed Diff Is Now: " & dRoundingDiff)
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "FixRatioRounding Fix OK there are Now NO Difference")
        End If
    End Sub

End Class
