''' <summary>
''' A hotel system reached as an external device over TCP (the rooms interface's URL and port):
''' each request is one XML message framed by STX and ETX, answered the same way. A guest enquiry
''' (GuestInfoRequest) is answered by a GuestInfoReply holding a Guest element for each guest; a
''' posting (PostRequest, an Item element for each item) by a PostReply, which lists the guest's
''' Folio elements when the posting needs one chosen. A reply's Error attribute carries a refusal.
''' </summary>
Partial Public Class cExternalDeviceRoomComms
    Implements IDisposable

    ''' <summary>
    ''' STX and ETX frame each message. In UTF-8 each is one byte, and no multi-byte character
    ''' contains byte 2 or 3, so Exchange can find them byte by byte.
    ''' </summary>
    Private Const STX As Char = ChrW(2)
    Private Const ETX As Char = ChrW(3)

    Private ReadOnly m_szAppPath As String
    ''' <summary>
    ''' Set by Init. OpenPort reads the URL, port and timeout from it only when it connects.
    ''' </summary>
    Private m_objInterface As cRoomSiteIdsDetailRec
    ''' <summary>
    ''' Shared by every request until Close, which sets it to Nothing.
    ''' </summary>
    Private m_objClient As Net.Sockets.TcpClient

    ''' <summary>Keeps the connection open after a request (else each request closes it).</summary>
    Public Property KeepPortOpen As Boolean = True

    Public Sub New(ByVal szAppPath As String)
        m_szAppPath = szAppPath
    End Sub

    Partial Public Class cRoomResult
        ''' <summary>
        ''' Left as Nothing when the enquiry fails.
        ''' </summary>
        Public m_arrGuestInfo() As cRoomGuest

        Partial Public Class cRoomGuest
            Public Property RoomNo As String = String.Empty
            Public Property GuestName As String = String.Empty
        End Class
    End Class

    Partial Public Class cPostToRoomResult
        Private ReadOnly m_arrFolios As New List(Of cFolioResult)

        ''' <summary>
        ''' Called by PostToRoom, once for each Folio element in the reply.
        ''' </summary>
        Friend Sub AddFolio(ByVal objFolio As cFolioResult)
            m_arrFolios.Add(objFolio)
        End Sub

        ''' <summary>The folios the hotel offered for the posting, or Nothing when it offered none.</summary>
        Public ReadOnly Property GetFolios As cFolioResult()
            Get
                If m_arrFolios.Count = 0 Then Return Nothing
                ' Returns a copy, so callers cannot change the folios that were collected.
                Return m_arrFolios.ToArray()
            End Get
        End Property
    End Class

    Public Sub Init(ByVal objRoomsInterface As cRoomSiteIdsDetailRec)
        m_objInterface = objRoomsInterface
    End Sub

    Public Function OpenPort() As cOpenPortResult
        Dim objRet As New cOpenPortResult With {.m_szError = String.Empty}
        ' An already-connected client is reused without reconnecting; Connected reflects the
        ' client's last operation.
        If m_objClient IsNot Nothing AndAlso m_objClient.Connected Then objRet.m_bOpen = True : Return objRet
        If m_objInterface Is Nothing Then objRet.m_szError = "No Rooms Interface" : Return objRet
        Try
            m_objClient = New Net.Sockets.TcpClient
            Dim objConnect As IAsyncResult = m_objClient.BeginConnect(m_objInterface.URL, m_objInterface.IPPort, Nothing, Nothing)
            ' Waits TimeOut seconds, but at least one: a TimeOut of 0 waits 1000 ms and 5 waits
            ' 5000 ms. Connected is also checked because the wait handle is signalled when the
            ' connect fails too.
            objRet.m_bOpen = objConnect.AsyncWaitHandle.WaitOne(Math.Max(1, m_objInterface.TimeOut) * 1000) AndAlso m_objClient.Connected
            ' EndConnect is called only after a successful wait.
            If objRet.m_bOpen Then m_objClient.EndConnect(objConnect)
            If Not objRet.m_bOpen Then objRet.m_szError = "Failed To Connect To " & m_objInterface.URL & ":" & m_objInterface.IPPort
        Catch ex As Exception
            objRet.m_szError = ex.Message
        End Try
        ' Any failure closes the connection, leaving m_objClient as Nothing.
        If Not objRet.m_bOpen Then Close()
        Return objRet
    End Function

    ''' <summary>Closes the connection; a second call does nothing.</summary>
    Public Sub Close()
        If m_objClient IsNot Nothing Then
            m_objClient.Close()
            m_objClient = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

    ''' <summary>Sends one message and waits (up to iTimeOut seconds) for the reply; Nothing, with the reason, when none comes.</summary>
    Private Function Exchange(ByVal objRequest As XElement, ByVal iTimeOut As Integer, ByRef szError As String) As XElement
        ' Exchange never opens the connection itself; OpenPort must have succeeded first.
        If m_objClient Is Nothing OrElse Not m_objClient.Connected Then szError = "Port Not Open" : Return Nothing
        Try
            Dim objStream As Net.Sockets.NetworkStream = m_objClient.GetStream()
            ' The timeout applies to each read, with a minimum of one second. A read that times
            ' out throws, and the exception is caught below.
            objStream.ReadTimeout = Math.Max(1, iTimeOut) * 1000
            ' Sends one frame: STX, the XML on a single unformatted line, then ETX, all in UTF-8.
            Dim arrSend() As Byte = System.Text.Encoding.UTF8.GetBytes(STX & objRequest.ToString(SaveOptions.DisableFormatting) & ETX)
            objStream.Write(arrSend, 0, arrSend.Length)
            Dim objReply As New IO.MemoryStream
            ' Reads until ETX or the end of the stream, and drops any STX it sees. Bytes after the
            ' ETX stay unread in the stream.
            Do
                Dim iByte As Integer = objStream.ReadByte()
                If iByte < 0 OrElse iByte = AscW(ETX) Then Exit Do
                If iByte <> AscW(STX) Then objReply.WriteByte(CByte(iByte))
            Loop
            ' An empty or malformed reply makes Parse throw, which ends up as Nothing with the
            ' parser's message.
            Return XElement.Parse(System.Text.Encoding.UTF8.GetString(objReply.ToArray()))
        Catch ex As Exception
            szError = ex.Message
            cLog.Log(m_szAppPath, cLog.eLogType.ROOM_LOG, "External Device Rooms: " & ex.Message)
            Return Nothing
        Finally
            ' Runs after successful exchanges as well, so when KeepPortOpen is False every
            ' request, even a failed one, needs a new OpenPort.
            If Not KeepPortOpen Then Close()
        End Try
    End Function

    Private Shared Function Attr(ByVal objElement As XElement, ByVal szName As String) As String
        Dim objAttribute As XAttribute = objElement.Attribute(szName)
        ' A missing attribute reads as empty, so a reply with no Error attribute counts as
        ' success.
        Return If(objAttribute Is Nothing, String.Empty, objAttribute.Value)
    End Function

    Public Function GetGuestInfo(ByVal szRoomNo As String, ByVal iEcrNo As Integer, ByVal szSiteID As String, ByVal szAreaID As String, ByVal szLocation As String, ByVal lClerkID As Long,
                                 ByVal iProfitCentre As Integer, ByVal szPaymentMethod As String, ByVal szInquiry As String, ByVal iMaxMatches As Integer, ByVal iRequestType As Integer, ByVal iTimeOut As Integer) As cRoomResult
        ' m_szErrorDesc is passed ByRef to Exchange, which writes its message straight into this
        ' field.
        Dim objRet As New cRoomResult With {.m_szRoomNo = szRoomNo, .m_szErrorDesc = String.Empty}
        Dim objRequest As New XElement("GuestInfoRequest", New XAttribute("RoomNo", cUtilities.StringtoString(szRoomNo)), New XAttribute("EcrNo", iEcrNo), New XAttribute("SiteID", cUtilities.StringtoString(szSiteID)),
            New XAttribute("AreaID", cUtilities.StringtoString(szAreaID)), New XAttribute("Location", cUtilities.StringtoString(szLocation)), New XAttribute("ClerkID", lClerkID), New XAttribute("ProfitCentre", iProfitCentre),
            New XAttribute("PaymentMethod", cUtilities.StringtoString(szPaymentMethod)), New XAttribute("Inquiry", cUtilities.StringtoString(szInquiry)), New XAttribute("MaxMatches", iMaxMatches),
            New XAttribute("RequestType", iRequestType))
        Dim objReply As XElement = Exchange(objRequest, iTimeOut, objRet.m_szErrorDesc)
        ' An error is either no reply at all or a non-empty Error attribute.
        objRet.m_bError = objReply Is Nothing OrElse Attr(objReply, "Error").Length > 0
        If objReply Is Nothing Then Return objRet
        If objRet.m_bError Then objRet.m_szErrorDesc = Attr(objReply, "Error") : Return objRet
        ' Each Guest element becomes one cRoomGuest, with its numbers converted by the cUtilities
        ' helpers.
        objRet.m_arrGuestInfo = objReply.Elements("Guest").Select(Function(g) New cRoomResult.cRoomGuest With {
            .RoomNo = Attr(g, "RoomNo"), .GuestName = Attr(g, "Name"), .m_szSurname = Attr(g, "Surname"), .m_iGuestNo = cUtilities.StringToInt(Attr(g, "GuestNo")),
            .m_dCreditLimit = cUtilities.StringToDouble(Attr(g, "CreditLimit")), .m_bNoPost = cUtilities.StringToBool(Attr(g, "NoPost")), .m_iProfileID = cUtilities.StringToInt(Attr(g, "ProfileID")),
            .m_lHotelID = cUtilities.StringToLong(Attr(g, "HotelID")), .m_lReservationID = cUtilities.StringToLong(Attr(g, "ReservationID"))}).ToArray()
        Return objRet
    End Function

    Public Function PostToRoom(ByVal szAppPath As String, ByVal objPost As cPostToRoomData, ByVal iEcrNo As Integer) As cPostToRoomResult
        Dim objRet As New cPostToRoomResult With {.m_szErrorDesc = String.Empty, .m_szReference = String.Empty}
        ' The posting's totals go on attributes, and each of its items becomes one Item child
        ' element. BusinessDate is written as yyyy-MM-dd.
        Dim objRequest As New XElement("PostRequest", New XAttribute("RoomNo", objPost.m_szRoomNo), New XAttribute("EcrNo", iEcrNo), New XAttribute("SiteID", cUtilities.StringtoString(objPost.SiteID)), New XAttribute("AreaID", cUtilities.StringtoString(objPost.AreaID)),
            New XAttribute("GuestNo", objPost.m_iGuestNumber), New XAttribute("CheckNo", objPost.m_lCheckNo), New XAttribute("TransNo", objPost.m_lTransNo),
            New XAttribute("Sequence", objPost.m_lRoomPostingSequence), New XAttribute("ClerkID", objPost.m_lClerkID), New XAttribute("ProfitCentre", objPost.m_iProfitCenter),
            New XAttribute("MediaNo", objPost.m_lMediaNo), New XAttribute("Total", objPost.m_dMediaTotal), New XAttribute("Tips", objPost.m_dTipTotal), New XAttribute("Discount", objPost.m_dDiscTotal),
            New XAttribute("ServiceCharge", objPost.m_dCalcServiceCharge), New XAttribute("Covers", objPost.m_iGuestsOnCheck), New XAttribute("Folio", cUtilities.StringtoString(objPost.m_szFolioData)),
            New XAttribute("BusinessDate", objPost.m_dtBusinessDate.ToString("yyyy-MM-dd")),
            objPost.m_arrItems.Select(Function(i) New XElement("Item", New XAttribute("PostingCode", i.m_szPostingCode), New XAttribute("Description", i.m_szDescription),
                New XAttribute("Qty", i.m_dQuantity), New XAttribute("Value", i.m_dValue), New XAttribute("Tax", i.m_dTax), New XAttribute("AddOnTax", i.m_dAddOnTax))))
        ' Uses the posting's own timeout rather than the interface's.
        Dim objReply As XElement = Exchange(objRequest, objPost.m_iPosTimeout, objRet.m_szErrorDesc)
        ' Set only when no reply arrived, which separates a comms failure from a refusal by the
        ' hotel.
        objRet.m_bInterfaceError = objReply Is Nothing
        objRet.m_bError = objReply Is Nothing OrElse Attr(objReply, "Error").Length > 0
        If objReply Is Nothing Then Return objRet
        ' Overwrites the field even when Error is empty, so a successful reply leaves
        ' m_szErrorDesc empty.
        objRet.m_szErrorDesc = Attr(objReply, "Error")
        objRet.m_szReference = Attr(objReply, "Reference")
        ' Folios are collected even when the reply carries an Error.
        For Each objFolio As XElement In objReply.Elements("Folio")
            objRet.AddFolio(New cPostToRoomResult.cFolioResult With {.m_iGuestNo = cUtilities.StringToInt(Attr(objFolio, "GuestNo")), .m_szDesc = Attr(objFolio, "Desc"), .m_szItemData = Attr(objFolio, "ItemData")})
        Next
        Return objRet
    End Function

End Class
