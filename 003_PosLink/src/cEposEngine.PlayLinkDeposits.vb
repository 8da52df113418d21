' Applies a deposit tender to PlayLink bookings and sends each updated booking to the booking
' service. HandleTotalPlayLinkDepositReceivedVal finds the deposit-reference voucher lines in a
' transaction and limits the tendered value to the deposit total. It takes the booking reference
' from each line, or asks the clerk to pick a booking when the line has none. It then fetches the
' booking and adds the value to its deposit paid. The updated booking goes through the first
' UpdatePlayLinkBookingToStockNet overload, which writes it as an "H" header line and "D" detail
' lines. The second overload writes the same layout from a local availability record. Each method
' builds and disposes its own cPosLinkPlayLinkRequests from the global options, so no state is
' kept between calls.
Option Explicit On
Imports EposDatabase
Imports PosLink.EngineEnums
Imports PosLink.mainModule
#Region "    Partial class cEposEngine"
Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Returns a KEYRETURN_STRUCT whose dRetValue is the value applied to the booking. On success,
    ''' objMediaItem gets the booking summary in AltDescription3 and a new credit type. objTrans and
    ''' dTotalDepositReceivedVal are passed ByRef but are only read here.
    ''' </summary>
    Private Function HandleTotalPlayLinkDepositReceivedVal(ByVal objThisEcr As EposDatabase.cECRRec, _
                                   ByRef objTrans As EposDatabase.cTransaction, _
                                   ByRef dTotalDepositReceivedVal As Double, _
                                    ByVal objMediaRec As EposDatabase.cMediaRec, _
                                    ByVal dTenderedVal As Decimal, ByRef objMediaItem As EposDatabase.cTransItem) As KEYRETURN_STRUCT
        ' The result starts as OK with no text and a value of 0. It comes back unchanged when
        ' dTotalDepositReceivedVal is zero or when no line matches below.
        Dim objRet As KEYRETURN_STRUCT = Nothing
        objRet.iRetCode = eNumRetCode.ResultOK
        objRet.szText = String.Empty
        objRet.dRetValue = 0
        Dim lBookingRef As Long = 0
        ' This table is keyed by booking reference, so each reference is handled once and the
        ' first matching line for it is kept. All lines with no reference (0) fall into one entry.
        Dim hshRefs As New Hashtable()
        If dTotalDepositReceivedVal <> 0 Then
            Dim objTransItem As EposDatabase.cTransItem = Nothing
            For Each objItem As EposDatabase.cTransItem In objTrans.TransItems.Items()
                ' Only lines that are not error corrected, are credit lines and have the
                ' depRefVoucher credit type count as deposit lines.
                If objItem.ErrorCorrected = False AndAlso objItem.LineType = EposDatabase.cTransItem.eLineTypes.creditLine AndAlso _
                objItem.CreditType = EposDatabase.cTransItem.eCreditType.depRefVoucher Then
                    objTransItem = objItem
                    If (objTransItem IsNot Nothing) Then
                        lBookingRef = objTransItem.PlayLinkBookingRef
                        If hshRefs.ContainsKey(lBookingRef) = False Then
                            hshRefs.Add(lBookingRef, objTransItem)
                        End If
                    End If
                End If
            Next

            ' A Hashtable's enumeration order is not defined, so references are not processed in
            ' line order. Each pass writes to the same objRet, so the returned text comes from the
            ' last pass that set it. An error code, once set, is never reset to OK.
            For Each itm As DictionaryEntry In hshRefs
                objTransItem = itm.Value

                lBookingRef = itm.Key
                If (objTransItem IsNot Nothing) Then
                    ' Every reference starts from the same dTenderedVal, so each pass computes the
                    ' same limited value.
                    Dim dTmp As Decimal = dTenderedVal
                    lBookingRef = objTransItem.PlayLinkBookingRef

                    ' On a refund the value is raised to at least the deposit total. On a sale it
                    ' is lowered to at most that total. For a sale, tendered 50 against a total of
                    ' 30 gives 30, and tendered 20 gives 20. For a refund, tendered 20 against 30
                    ' gives 30.
                    If objTrans.RefundFlags.IsRefund = True Then
                        If dTmp < dTotalDepositReceivedVal Then
                            dTmp = dTotalDepositReceivedVal
                        End If
                    Else
                        If dTmp > dTotalDepositReceivedVal Then
                            dTmp = dTotalDepositReceivedVal
                        End If
                    End If
                    objRet.dRetValue = dTmp

                    Dim objHead As New EposDatabase.cPlayLinkBookingsHead()
                    ' A line with no booking reference makes the clerk pick a booking. The
                    ' picker's bookings are loaded first, and if the load fails the service's
                    ' error is returned without showing the dialog.
                    If lBookingRef < 1 Then
                        'ask for a booking ref using the half complete bookings only screen
                        Dim frm As New frmPlayLinkBooking(False, objThisEcr.BusinessDate)
                        Dim objRes As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult = frm.InitBookings()
                        If objRes.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultOK Then
                            ' The picker closes itself after the configured dialog timeout, which
                            ' counts as not OK and sets the error below.
                            frm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            frm.ShowDialog(m_ObjBaseForm)
                            ' The chosen header and the dialog result are read before the form is
                            ' disposed.
                            Dim objHdr As SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec = frm.SelectedHeader()
                            Dim rDialogResult As System.Windows.Forms.DialogResult = frm.DialogResult()
                            frm.Dispose()
                            frm = Nothing
                            If rDialogResult = Windows.Forms.DialogResult.OK Then
                                If objHdr IsNot Nothing Then
                                    lBookingRef = objHdr.m_lBookingRef
                                Else
                                    objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objRet.szText = cUsrTxt.Txt("No Booking Selected")
                                End If
                            Else
                                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If
                        Else
                            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRet.szText = objRes.m_szError
                        End If
                    End If
                    ' Any reference still below 1, because the picker failed or was cancelled,
                    ' goes to the error branch at the end.
                    If lBookingRef > 0 Then

                        Dim objPlayLink As cPosLinkPlayLinkRequests = Nothing
                        objPlayLink = New cPosLinkPlayLinkRequests(objThisEcr, mainModule.gblOptions.szAppPath, _
                                                                          cGlobalOptions.GetOption.CompanyCode, _
                                                                          cGlobalOptions.GetOption.LocationCode, _
                                                                          cGlobalOptions.GetOption.WebServiceUserName, _
                                                                          cGlobalOptions.GetOption.WebServicePassword, _
                                                                          gblOptions.objLicenceInfo, _
                                                                          gblOptions.szVersionString, _
                                                                          gblOptions.objProxyDetails)
                        ' The booking is fetched fresh, so the value is added to the deposit paid
                        ' that the service currently holds.
                        Dim objManBookingRes As SoapApis.PlayLinkReference.cGetPlayLinkBookingResult = objPlayLink.GetPlayLinkBooking(lBookingRef)
                        If objManBookingRes IsNot Nothing Then
                            If objManBookingRes.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultOK Then
                                If objManBookingRes.m_bBookingFound Then
                                    ' The new deposit paid is rounded to 2 places. For example,
                                    ' 40.00 already paid plus 12.50 gives 52.50.
                                    objManBookingRes.m_objBooking.m_dDepositPaid = Math.Round(objManBookingRes.m_objBooking.m_dDepositPaid + objRet.dRetValue, 2)
                                    ' A single detail record describes this tender. Its committed
                                    ' flag comes from whether the media item's journal was
                                    ' written, and its offset carries the media number.
                                    Dim arrDets(0) As SoapApis.PlayLinkReference.cPlayLinkBookingDetRec
                                    arrDets(0) = New SoapApis.PlayLinkReference.cPlayLinkBookingDetRec
                                    arrDets(0).m_bCommited = objMediaItem.JournalWritten
                                    arrDets(0).m_dtBusDate = objThisEcr.BusinessDate
                                    arrDets(0).m_dValue = objRet.dRetValue
                                    arrDets(0).m_iItemType = 2
                                    arrDets(0).m_iQty = 1
                                    arrDets(0).m_iUnits = 0
                                    arrDets(0).m_lClerkID = objTransItem.ClerkSoldItem
                                    arrDets(0).m_lLineKey = objMediaItem.LineKey
                                    arrDets(0).m_lOffset = objMediaRec.m_lMediaNo
                                    arrDets(0).m_szDescription = objMediaItem.Description
                                    Dim objUpdateRes As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult = UpdatePlayLinkBookingToStockNet(objManBookingRes.m_objBooking, arrDets)
                                    ' Only ResultERROR counts as a failure here. Any other code is
                                    ' treated as success and the media item is updated.
                                    If objUpdateRes.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultERROR Then
                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objRet.szText = objUpdateRes.m_szError
                                    Else
                                        ' The summary holds these fields separated by ChrW(3): the
                                        ' reference used, title, first name, last name, an empty
                                        ' field, the booking date's day, month and year as
                                        ' unpadded numbers, total units, the booking's own
                                        ' reference, the value applied and the new deposit paid.
                                        objMediaItem.AltDescription3 = lBookingRef & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_szTitle & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_szFirstName & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_szLastName & ChrW(3) & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_dtBusDate.Day & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_dtBusDate.Month & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_dtBusDate.Year & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_iTotalUnits & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_lBookingRef & ChrW(3) & _
                                            objRet.dRetValue & ChrW(3) & _
                                            objManBookingRes.m_objBooking.m_dDepositPaid
                                        ' The credit type is changed only after the service has
                                        ' accepted the update.
                                        objMediaItem.CreditType = EposDatabase.cTransItem.eCreditType.refundVoucher
                                    End If
                                Else
                                    objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objRet.szText = cUsrTxt.Txt("Booking Not Found")
                                End If
                            Else
                                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRet.szText = objManBookingRes.m_szError
                            End If
                        Else
                            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            ' A null reply carries the request object's last exception text as the
                            ' error.
                            objRet.szText = objPlayLink.LastException()
                        End If
                        ' The request object is disposed on every path once it has been created.
                        objPlayLink.Dispose()
                        objPlayLink = Nothing
                    Else
                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRet.szText = String.Empty
                    End If
                End If
            Next
        End If

        Return objRet
    End Function
    ''' <summary>
    ''' Writes the booking header and the given details as a PLink_UPD file through
    ''' cSalesFileWriter, then sends the bytes to the booking service. It always returns a result
    ''' object, and any failure appears as ResultERROR.
    ''' </summary>
    Private Function UpdatePlayLinkBookingToStockNet( _
                                        ByVal objHeader As SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec, _
                                        ByVal arrDetails() As SoapApis.PlayLinkReference.cPlayLinkBookingDetRec) As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult
        Dim objRet As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult = Nothing
        Dim objPlayLink As cPosLinkPlayLinkRequests = Nothing
        objPlayLink = New cPosLinkPlayLinkRequests(gblOptions.cThisECR, gblOptions.szAppPath, _
                                               cGlobalOptions.GetOption.CompanyCode, _
                                               cGlobalOptions.GetOption.LocationCode, _
                                               cGlobalOptions.GetOption.WebServiceUserName, _
                                               cGlobalOptions.GetOption.WebServicePassword, _
                                               gblOptions.objLicenceInfo, _
                                               gblOptions.szVersionString, _
                                               gblOptions.objProxyDetails)
        Dim szData As String = String.Empty
        ' The file is named from the app path, the till's business date and its ECR number, with 0
        ' and "UPD" as the last arguments.
        Dim objOutput As New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.PLink_UPD, _
                                                           gblOptions.szAppPath, _
                                                           gblOptions.cThisECR.BusinessDate(), _
                                                           gblOptions.cThisECR.EcrNo, _
                                                           0, "UPD")
        objOutput.IncludeCRLFInByteStream = True
        Dim arrByte As Byte() = Nothing
        If objOutput.OpenFile() Then
            szData = String.Empty
            ' Each field is followed by ChrW(31), the last one included, so splitting a line on it
            ' leaves an empty final element. The header starts with "H". Dates and times are split
            ' into separate unpadded numeric fields.
            szData &= "H" & ChrW(31)
            szData &= objHeader.m_lBookingRef & ChrW(31)
            szData &= objHeader.m_lCustomerID & ChrW(31)
            szData &= objHeader.m_szTitle & ChrW(31)
            szData &= objHeader.m_szFirstName & ChrW(31)
            szData &= objHeader.m_szLastName & ChrW(31)
            szData &= objHeader.m_szAddress1 & ChrW(31)
            szData &= objHeader.m_szAddress2 & ChrW(31)
            szData &= objHeader.m_szAddress3 & ChrW(31)
            szData &= objHeader.m_szAddress4 & ChrW(31)
            szData &= objHeader.m_szPostcode & ChrW(31)
            szData &= objHeader.m_szTelephone & ChrW(31)
            szData &= objHeader.m_szContact & ChrW(31)
            szData &= objHeader.m_dtArriveTime.Day & ChrW(31)
            szData &= objHeader.m_dtArriveTime.Month & ChrW(31)
            szData &= objHeader.m_dtArriveTime.Year & ChrW(31)
            szData &= objHeader.m_dtArriveTime.Hour() & ChrW(31)
            szData &= objHeader.m_dtArriveTime.Minute() & ChrW(31)
            szData &= objHeader.m_dtArriveTime.Second() & ChrW(31)
            szData &= objHeader.m_iPlayDurationMin & ChrW(31)
            szData &= objHeader.m_iStartTimeBand & ChrW(31)
            szData &= objHeader.m_dtBusDate.Day & ChrW(31)
            szData &= objHeader.m_dtBusDate.Month & ChrW(31)
            szData &= objHeader.m_dtBusDate.Year & ChrW(31)
            ' The status is written as its integer value.
            szData &= CInt(objHeader.m_eStatus) & ChrW(31)
            szData &= objHeader.m_iBookingArea & ChrW(31)
            szData &= objHeader.m_lClerkID & ChrW(31)
            szData &= objHeader.m_iTotalUnits & ChrW(31)
            szData &= objHeader.m_dtBookingMadeOn.Day() & ChrW(31)
            szData &= objHeader.m_dtBookingMadeOn.Month() & ChrW(31)
            szData &= objHeader.m_dtBookingMadeOn.Year() & ChrW(31)
            szData &= objHeader.m_dtBookingMadeOn.Hour() & ChrW(31)
            szData &= objHeader.m_dtBookingMadeOn.Minute() & ChrW(31)
            szData &= objHeader.m_dtBookingMadeOn.Second() & ChrW(31)
            ' Money values go through VB string concatenation, which converts them with the
            ' current culture's number format.
            szData &= objHeader.m_dDepositDue & ChrW(31)
            szData &= objHeader.m_dDepositPaid & ChrW(31)
            szData &= objHeader.m_dTotalCost & ChrW(31)
            objOutput.WriteLine(szData)
            ' A null array or null entries are skipped, so the file may hold only the header line.
            If arrDetails IsNot Nothing Then
                For Each objDet As SoapApis.PlayLinkReference.cPlayLinkBookingDetRec In arrDetails
                    If objDet IsNot Nothing Then
                        szData = String.Empty
                        szData &= "D" & ChrW(31)
                        szData &= objDet.m_lID & ChrW(31)
                        szData &= objDet.m_iItemType & ChrW(31)
                        szData &= objDet.m_lOffset & ChrW(31)
                        szData &= objDet.m_iQty & ChrW(31)
                        szData &= objDet.m_dValue & ChrW(31)
                        ' The committed flag is written as "1" or "0".
                        If objDet.m_bCommited Then
                            szData &= "1" & ChrW(31)
                        Else
                            szData &= "0" & ChrW(31)
                        End If
                        szData &= objDet.m_lClerkID & ChrW(31)
                        szData &= objDet.m_dtBusDate.Day() & ChrW(31)
                        szData &= objDet.m_dtBusDate.Month() & ChrW(31)
                        szData &= objDet.m_dtBusDate.Year() & ChrW(31)
                        szData &= objDet.m_iUnits & ChrW(31)
                        szData &= objDet.m_szDescription & ChrW(31)
                        szData &= objDet.m_lLineKey & ChrW(31)
                        objOutput.WriteLine(szData)
                    End If
                Next
            End If
            arrByte = objOutput.GetByteArray()
            If arrByte IsNot Nothing Then
                ' Nothing is sent when the writer returns no bytes. In that case objRet stays
                ' Nothing and becomes an error just below.
                objRet = objPlayLink.UpdatePlayLinkBooking(objOutput.FileNameUsed(), arrByte, arrByte.Length)
            End If
            If objRet Is Nothing Then
                objRet = New SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult()
                objRet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultERROR
                objRet.m_szError = objPlayLink.LastException()
            End If
            ' The local file is closed and kept only when the update failed. On success it is
            ' cancelled.
            If objRet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultERROR Then
                objOutput.CloseFile()
            Else
                objOutput.CancelFile()
            End If
        Else
            ' If the file cannot be opened, nothing is sent and the error result carries no
            ' message.
            objRet = New SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult()
            objRet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultERROR
        End If
        ' The request object is disposed on every path, including a failed file open.
        If objPlayLink IsNot Nothing Then
            objPlayLink.Dispose()
            objPlayLink = Nothing
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Sends a local availability record in the same line layout as the other overload. When
    ''' bDelete is True, the first field of the header is "E" instead of "H". Both overloads write
    ''' the same fields in the same order, so a field added to one and not the other would give
    ''' lines of two different shapes.
    ''' </summary>
    Private Function UpdatePlayLinkBookingToStockNet( _
                            ByVal objReturnData As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingAvailabilityRec, _
                            ByVal bDelete As Boolean) As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult
        Dim objRet As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult = Nothing
        Dim objPlayLink As cPosLinkPlayLinkRequests = Nothing
        objPlayLink = New cPosLinkPlayLinkRequests(gblOptions.cThisECR, gblOptions.szAppPath, _
                                               cGlobalOptions.GetOption.CompanyCode, _
                                               cGlobalOptions.GetOption.LocationCode, _
                                               cGlobalOptions.GetOption.WebServiceUserName, _
                                               cGlobalOptions.GetOption.WebServicePassword, _
                                               gblOptions.objLicenceInfo, _
                                               gblOptions.szVersionString, _
                                               gblOptions.objProxyDetails)
        Dim szData As String = String.Empty
        Dim objOutput As New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.PLink_UPD, _
                                                           gblOptions.szAppPath, _
                                                           gblOptions.cThisECR.BusinessDate(), _
                                                           gblOptions.cThisECR.EcrNo, _
                                                           0, "UPD")
        objOutput.IncludeCRLFInByteStream = True
        Dim arrByte As Byte() = Nothing
        If objOutput.OpenFile() Then
            szData = String.Empty
            If bDelete Then
                szData &= "E" & ChrW(31)
            Else
                szData &= "H" & ChrW(31)
            End If
            ' The header fields from here on match the other overload field for field.
            szData &= objReturnData.m_objHeader.m_lBookingRef & ChrW(31)
            szData &= objReturnData.m_objHeader.m_lCustomerID & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szTitle & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szFirstName & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szLastName & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szAddress1 & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szAddress2 & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szAddress3 & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szAddress4 & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szPostcode & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szTelephone & ChrW(31)
            szData &= objReturnData.m_objHeader.m_szContact & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtArriveTime.Day & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtArriveTime.Month & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtArriveTime.Year & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtArriveTime.Hour() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtArriveTime.Minute() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtArriveTime.Second() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_iPlayDurationMin & ChrW(31)
            szData &= objReturnData.m_objHeader.m_iStartTimeBand & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBusDate.Day & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBusDate.Month & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBusDate.Year & ChrW(31)
            szData &= CInt(objReturnData.m_objHeader.m_eStatus) & ChrW(31)
            szData &= objReturnData.m_objHeader.m_iBookingArea & ChrW(31)
            szData &= objReturnData.m_objHeader.m_lClerkID & ChrW(31)
            szData &= objReturnData.m_objHeader.m_iTotalUnits & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBookingMadeOn.Day() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBookingMadeOn.Month() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBookingMadeOn.Year() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBookingMadeOn.Hour() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBookingMadeOn.Minute() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dtBookingMadeOn.Second() & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dDepositDue & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dDepositPaid & ChrW(31)
            szData &= objReturnData.m_objHeader.m_dTotalCost & ChrW(31)
            objOutput.WriteLine(szData)
            If objReturnData.m_arrDetails IsNot Nothing Then
                For Each objDet As EposDatabase.cPlayLinkBookingsDet.cPlayLinkBookingsDetRec In objReturnData.m_arrDetails
                    If objDet IsNot Nothing Then
                        szData = String.Empty
                        szData &= "D" & ChrW(31)
                        szData &= objDet.m_lID & ChrW(31)
                        ' The item type here is an enum and is written as its integer value, which
                        ' gives the same field as the other overload's integer item type.
                        szData &= CInt(objDet.m_eItemType) & ChrW(31)
                        szData &= objDet.m_lOffset & ChrW(31)
                        szData &= objDet.m_iQty & ChrW(31)
                        szData &= objDet.m_dValue & ChrW(31)
                        If objDet.m_bCommited Then
                            szData &= "1" & ChrW(31)
                        Else
                            szData &= "0" & ChrW(31)
                        End If
                        szData &= objDet.m_lClerkID & ChrW(31)
                        szData &= objDet.m_dtBusDate.Day() & ChrW(31)
                        szData &= objDet.m_dtBusDate.Month() & ChrW(31)
                        szData &= objDet.m_dtBusDate.Year() & ChrW(31)
                        szData &= objDet.m_iUnits & ChrW(31)
                        szData &= objDet.m_szDescription & ChrW(31)
                        szData &= objDet.m_lLineKey & ChrW(31)
                        objOutput.WriteLine(szData)
                    End If
                Next
            End If
            arrByte = objOutput.GetByteArray()
            If arrByte IsNot Nothing Then
                ' As in the other overload, null bytes skip the call and the null result becomes
                ' an error below.
                objRet = objPlayLink.UpdatePlayLinkBooking(objOutput.FileNameUsed(), arrByte, arrByte.Length)
            End If
            If objRet Is Nothing Then
                objRet = New SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult()
                objRet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultERROR
                objRet.m_szError = objPlayLink.LastException()
            End If
            ' The file is kept only after a failed send and is cancelled after a successful one.
            If objRet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultERROR Then
                objOutput.CloseFile()
            Else
                objOutput.CancelFile()
            End If
        Else
            ' A file that cannot be opened gives an error with no message and sends nothing.
            objRet = New SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult()
            objRet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.ResultERROR
        End If
        If objPlayLink IsNot Nothing Then
            objPlayLink.Dispose()
            objPlayLink = Nothing
        End If
        Return objRet
    End Function
End Class
#End Region
