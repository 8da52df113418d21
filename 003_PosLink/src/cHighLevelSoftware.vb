' Posts room charges to a hotel rooms web service and reads room occupancy from it over plain
' HTTP, using comma-separated text bodies. The constructor stores the credentials and builds the
' endpoint URL once from the base URL and the rooms site ID. PostToRoom and GetRoomInfo both check
' that configuration first and send the username and password as request headers through the
' shared cWebRequest helper. Each passes any 200 response through DecodeError before reading it.
' Each public call returns a small result object whose m_bError and m_szError fields report
' configuration, HTTP and service errors.
Imports EposWebComms.cWebRequest.cWebRequestResult
Imports EposWebComms.cWebRequest
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog

Public Class cHighLevelSoftware
    Inherits cSoapServiceBase
    Implements IDisposable

#Region "Variables"

    ''' <summary>
    ''' Register whose EcrNo identifies the terminal in posted charges; PostToRoom refuses to send
    ''' anything when it is Nothing.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec
    ''' <summary>
    ''' Site identifier appended to the URL by the constructor; both public calls fail with a
    ''' configuration error when it is empty.
    ''' </summary>
    Private m_szRoomsSiteID As String
    ''' <summary>
    ''' HTTP helper created once in the constructor with the configured timeout and reused for every
    ''' request.
    ''' </summary>
    Private m_objRequests As EposWebComms.cWebRequest

#End Region ' Variables

#Region "Post Results"
    ''' <summary>
    ''' Spots a failure reply that still arrived with HTTP 200: either an HTML page, whose title
    ''' text becomes the message, or a plain-text reply starting with ERROR, whose remainder becomes
    ''' the message. bError is only ever set to True here, never cleared, so callers pass a fresh
    ''' False.
    ''' </summary>
    Private Sub DecodeError(ByVal objReqResult As EposWebComms.cWebRequest.cWebRequestResult, ByRef bError As Boolean, ByRef szError As String)

        Dim iPos As Integer = 0

        Dim szGet As String = "<title>"
        iPos = objReqResult.m_szData.IndexOf(szGet)

        If iPos > -1 Then
            ' IndexOf is zero-based but Mid is one-based, so adding the tag length plus one lands
            ' on the first character after the tag: '<title>' found at index 6 gives Mid start 14.
            iPos = iPos + szGet.Length + 1

            Dim szMsg As String = Mid(objReqResult.m_szData, iPos)

            ' Searched in the text after the opening tag, so this index equals the title length;
            ' for 'Bad</title>' it is 3 and the Mid below keeps 'Bad'.
            iPos = szMsg.IndexOf("</title>")

            If iPos > -1 Then
                ' Each line break becomes a single space, which keeps the string length the same,
                ' so iPos still marks the closing tag.
                szMsg = szMsg.Replace(vbLf, " ")
                szMsg = szMsg.Replace(vbCr, " ")

                szMsg = Mid(szMsg, 1, iPos)

                bError = True
                szError = Trim(szMsg)
            End If
        End If

        ' Checked only when no HTML title was found; the plain-text reply must begin with ERROR,
        ' at index zero, and the token anywhere else is not treated as an error.
        If Not bError Then
            szGet = "ERROR,"
            iPos = objReqResult.m_szData.IndexOf(szGet)
            If iPos = 0 Then
                ' Zero plus the six characters of 'ERROR,' plus one gives Mid start 7, the first
                ' character of the message.
                iPos = iPos + szGet.Length + 1

                Dim szMsg As String = Mid(objReqResult.m_szData, iPos)

                szMsg = szMsg.Replace(vbLf, " ")
                szMsg = szMsg.Replace(vbCr, " ")

                bError = True
                szError = Trim(szMsg)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rounds to two decimals and formats with at least one integer digit, so 3.456 gives '3.46'
    ''' and 0.5 gives '0.50'. A positive iLen right-aligns the text with leading spaces to that
    ''' width; every call here passes 0, which leaves it unpadded.
    ''' </summary>
    Private Function FormatValAsString(ByVal dVal As Double, ByVal iLen As Integer) As String

        dVal = Math.Round(dVal, 2)

        Dim szRetVal As String = Format(dVal, "#0.00")

        If szRetVal.IndexOf(".") = -1 Then
            szRetVal &= ".00"
        End If

        If iLen > 0 Then
            szRetVal = szRetVal.PadLeft(iLen, " ")
        End If

        Return szRetVal

    End Function

    ''' <summary>
    ''' Builds the day/month/year hour:minute.second stamp for the POST line from DateTime.Now,
    ''' padding every part except the year to two digits and using the 24-hour clock; day 5, month 3
    ''' at 9:07:03 gives 05/03/, then the year, then 09:07.03.
    ''' </summary>
    Private Function FormatDateTime(ByVal dtDate As Date) As String
        Return "" & System.DateTime.Now.Day.ToString.PadLeft(2, "0") & "/" & System.DateTime.Now.Month.ToString.PadLeft(2, "0") & "/" & System.DateTime.Now.Year & " " & System.DateTime.Now.Hour.ToString.PadLeft(2, "0") & ":" & System.DateTime.Now.Minute.ToString.PadLeft(2, "0") & "." & System.DateTime.Now.Second.ToString.PadLeft(2, "0")
    End Function

    ''' <summary>
    ''' Sends one charge batch for szRoomNo as a CSV body: a POST header line with the terminal,
    ''' room, totals and clerk, then one PLU line per item, each line ending in CRLF. Settings are
    ''' checked from the outside in (items, site ID, URL, user name, password, ECR), and the first
    ''' missing one becomes the error text. Success needs HTTP 200 and a body that starts with
    ''' SUCCESS, in any letter case.
    ''' </summary>
    Public Function PostToRoom(ByVal szRoomNo As String,
                               ByVal dtBusDate As Date,
                               ByVal lClerkID As Long,
                               ByVal arrItems() As cRoomChargeItem) As cPostToRoomResult

        Dim objReqResult As cWebRequestResult

        Dim objReqHeader As New cHeaderInfo
        Dim objResult As New cPostToRoomResult

        If Not (arrItems Is Nothing) Then
            If arrItems.Length > 0 Then
                If m_szRoomsSiteID.Length > 0 Then
                    If URL.Length > 0 Then
                        If UserName.Length > 0 Then
                            If Password.Length > 0 Then

                                ' Credentials travel as custom HTTP headers on each request, not
                                ' in the body.
                                objReqHeader.AddHeader("username", UserName)
                                objReqHeader.AddHeader("password", Password)

                                ' Checked inside the validation cascade because the header line
                                ' needs EcrNo; it returns before anything is sent.
                                If m_objThisEcr Is Nothing Then
                                    objResult.m_bError = True
                                    objResult.m_szError = "No ECR Configured"
                                    Return objResult
                                End If

                                Dim szData As String = String.Empty
                                Dim szItems As String = String.Empty

                                Dim dTotalVal As Double = 0.0

                                ' Each item yields PLU, an empty field, the offset twice,
                                ' quantity, total value, description, sales group description,
                                ' group number and two fixed 1 flags, with a trailing comma before
                                ' the CRLF.
                                For Each objItem As cRoomChargeItem In arrItems

                                    szItems = szItems & "PLU,"
                                    szItems = szItems & ","
                                    szItems = szItems & objItem.m_lOffset & ","
                                    szItems = szItems & objItem.m_lOffset & ","

                                    ' Quantity goes through the money formatter, so 2 is sent as
                                    ' 2.00.
                                    szItems = szItems & FormatValAsString(objItem.m_iQty, 0) & ","

                                    ' Total Cash
                                    szItems = szItems & FormatValAsString(objItem.m_dTotalVal, 0) & ","

                                    ' A comma would split the field in the comma-separated body,
                                    ' so commas in text are replaced by spaces.
                                    szItems = szItems & Replace(objItem.m_szDescription, ",", " ") & ","

                                    szItems = szItems & Replace(objItem.m_szSalesGroupDescription, ",", " ") & ","

                                    szItems = szItems & objItem.m_iSalesGroupNo & ","

                                    ' Compolsory
                                    szItems = szItems & "1,"

                                    ' Compolsory
                                    szItems = szItems & "1,"

                                    szItems = szItems & vbCrLf

                                    ' Running total for the header line; items of 3.50 and 1.25
                                    ' give 4.75, sent as both TotalCash and TotalAmount.
                                    dTotalVal = dTotalVal + objItem.m_dTotalVal

                                Next


                                ' Header line layout: POST, timestamp, EcrNo, 'POS ' plus EcrNo,
                                ' room number, three zero info fields, the two totals, nineteen
                                ' 0.00 money fields, nine integer flags, clerk ID, then two 0.00
                                ' values, the last without a trailing comma.
                                szData = szData & "POST,"
                                szData = szData & Me.FormatDateTime(System.DateTime.Now) & ","
                                szData = szData & m_objThisEcr.EcrNo & ","
                                szData = szData & "POS " & m_objThisEcr.EcrNo & ","
                                szData = szData & szRoomNo & ","
                                szData = szData & "0," ' Info1
                                szData = szData & "0," ' Info2
                                szData = szData & "0," ' Info3

                                ' TotalCash
                                szData = szData & FormatValAsString(dTotalVal, 0) & ","

                                ' TotalAmount
                                szData = szData & FormatValAsString(dTotalVal, 0) & ","

                                ' TotalExtended
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"

                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"
                                szData = szData & "0.00,"

                                szData = szData & "0,"
                                szData = szData & "1,"
                                szData = szData & "0,"
                                szData = szData & "0,"
                                szData = szData & "0,"
                                szData = szData & "0,"
                                szData = szData & "0,"
                                szData = szData & "0,"
                                szData = szData & "1,"
                                szData = szData & "" & lClerkID & "," ' Clerk ID

                                szData = szData & "0.00," ' Port_Value
                                szData = szData & "0.00" ' RecValue
                                ' The header line has to come before the item lines built above,
                                ' so they are appended only after its CRLF.
                                szData = szData & vbCrLf
                                szData = szData & szItems


                                ' The full request body is written to the HighLevel log before
                                ' sending, and the status and reply are logged the same way
                                ' afterwards.
                                EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath, eLogType.HighLevel, "HighLevel Sent: " & szData)

                                objReqResult = m_objRequests.DoPostRequest(URL, objReqHeader, szData, "application/text; charset=utf-8", String.Empty)

                                EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath, eLogType.HighLevel, "HighLevel Got Status: " & objReqResult.m_iStatusCode & " Data: " & objReqResult.m_szData)

                                ' The body is inspected only on a 200 status; any other status
                                ' copies the request helper's error text into the result.
                                If objReqResult.m_iStatusCode = Net.HttpStatusCode.OK Then
                                    Me.DecodeError(objReqResult, objResult.m_bError, objResult.m_szError)

                                    If Not objResult.m_bError Then
                                        If Not (objReqResult.m_szData Is Nothing) Then
                                            ' IndexOf must return 0, so SUCCESS, has to open the
                                            ' reply: 'success,123' passes, while 'OK SUCCESS,' or
                                            ' a reply without the token makes the whole reply the
                                            ' error text.
                                            If objReqResult.m_szData.ToUpper.IndexOf("SUCCESS,") <> 0 Then
                                                objResult.m_bError = True
                                                objResult.m_szError = objReqResult.m_szData
                                            End If
                                        Else
                                            objResult.m_bError = True
                                            objResult.m_szError = "No Response"
                                        End If
                                    End If

                                Else
                                    objResult.m_bError = True
                                    objResult.m_szError = objReqResult.m_szError
                                End If
                            Else
                                objResult.m_bError = True
                                objResult.m_szError = "No Password Configured"
                            End If
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = "No UserName Configured"
                        End If
                    Else
                        objResult.m_bError = True
                        objResult.m_szError = "No Rooms URL Configured"
                    End If
                Else
                    objResult.m_bError = True
                    objResult.m_szError = "No Rooms Site ID Configured"
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = "No Items To Post"
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = "No Items To Post"
        End If


        Return objResult
    End Function

#End Region ' Post Results

    ''' <summary>
    ''' Fetches the occupancy list with a GET to the same endpoint and filters it locally. With an
    ''' empty szRoomNo every room in the reply becomes a booking; otherwise only rooms whose trimmed
    ''' number equals szRoomNo exactly. Validation order and credential headers match PostToRoom,
    ''' but no ECR is required.
    ''' </summary>
    Public Function GetRoomInfo(ByVal szRoomNo As String) As cGetRoomInfoResult

        Dim objReqResult As cWebRequestResult

        Dim objReqHeader As New cHeaderInfo
        Dim objResult As New cGetRoomInfoResult

        If m_szRoomsSiteID.Length > 0 Then
            If URL.Length > 0 Then
                If UserName.Length > 0 Then
                    If Password.Length > 0 Then

                        objReqHeader.AddHeader("username", UserName)
                        objReqHeader.AddHeader("password", Password)

                        objReqResult = m_objRequests.DoGETRequest(URL, objReqHeader, String.Empty, String.Empty)

                        If objReqResult.m_iStatusCode = Net.HttpStatusCode.OK Then
                            Me.DecodeError(objReqResult, objResult.m_bError, objResult.m_szError)

                            If Not objResult.m_bError Then

                                ' The reply is split on line feeds only; each line is
                                ' comma-separated, and its first field, compared in upper case,
                                ' names the record type.
                                Dim arrStrs() As String = objReqResult.m_szData.Split(vbLf)

                                Dim bFoundRoom As Boolean = False

                                ' Index of the last booking added; it stays -1 when nothing
                                ' matched, which produces the error below.
                                Dim i As Integer = -1

                                For Each szStr As String In arrStrs
                                    If Not (szStr Is Nothing) Then
                                        If szStr.Length > 0 Then
                                            Dim arrFields() As String = szStr.Split(",")

                                            ' ROOM lines open a booking and FOLIO lines attach to
                                            ' the most recent matching ROOM; any other record type
                                            ' is ignored.
                                            Select Case arrFields(0).ToUpper
                                                Case "ROOM"
                                                    ' Field 1 is the room number and field 2 is the
                                                    ' label.
                                                    Dim szRoom As String = arrFields(1)

                                                    If Not (szRoom Is Nothing) Then

                                                        If Not (szRoom Is Nothing) Then
                                                            szRoom = Trim(szRoom)
                                                        End If

                                                        ' A ROOM line with a blank number is ignored and
                                                        ' leaves bFoundRoom as it was, so the folios after
                                                        ' it still go to the previous booking.
                                                        If szRoom.Length > 0 Then
                                                            Dim bGetIt As Boolean = False

                                                            ' The comparison is case-sensitive, and szRoomNo
                                                            ' itself is not trimmed.
                                                            If szRoomNo.Length > 0 Then
                                                                If szRoom = szRoomNo Then
                                                                    bGetIt = True
                                                                End If
                                                            Else
                                                                bGetIt = True
                                                            End If

                                                            If bGetIt Then
                                                                bFoundRoom = True

                                                                i = i + 1
                                                                ReDim Preserve objResult.m_arrBookings(i)
                                                                objResult.m_arrBookings(i) = New cBookingInfo
                                                                objResult.m_arrBookings(i).m_szRoomNo = szRoom
                                                                objResult.m_arrBookings(i).m_szRoomLabel = arrFields(2)
                                                            Else
                                                                ' A non-matching ROOM resets the flag, so the folios
                                                                ' under it are skipped rather than added to the
                                                                ' previous booking.
                                                                bFoundRoom = False
                                                            End If
                                                        End If
                                                    End If
                                                ' Example: the lines ROOM,101,Main and FOLIO,Guest
                                                ' A,12.50,100 with szRoomNo 101 give one booking
                                                ' that holds one folio with balance 12.5 and credit
                                                ' limit 100.
                                                Case "FOLIO"
                                                    If bFoundRoom Then
                                                        Dim dBalance As Double = 0.0
                                                        Dim dCreditLimit As Double = 0.0

                                                        ' Fields 2 and 3 are parsed separately; a missing or
                                                        ' unparsable value leaves that amount at 0 rather
                                                        ' than dropping the folio.
                                                        Try
                                                            dBalance = CDbl(arrFields(2))
                                                        Catch ex As Exception

                                                        End Try
                                                        Try
                                                            dCreditLimit = CDbl(arrFields(3))
                                                        Catch ex As Exception

                                                        End Try

                                                        If Not (objResult.m_arrBookings(i) Is Nothing) Then
                                                            objResult.m_arrBookings(i).AddFolio(arrFields(1), dBalance, dCreditLimit)
                                                        End If

                                                    End If

                                            End Select

                                        End If
                                    End If
                                Next

                                ' Also reached when the reply holds folios but no matching ROOM
                                ' line.
                                If i = -1 Then
                                    objResult.m_bError = True
                                    objResult.m_szError = "No Guests Checked Into Room"
                                End If

                            End If
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = objReqResult.m_szError
                        End If
                    Else
                        objResult.m_bError = True
                        objResult.m_szError = "No Password Configured"
                    End If
                Else
                    objResult.m_bError = True
                    objResult.m_szError = "No UserName Configured"
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = "No Rooms URL Configured"
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = "No Rooms Site ID Configured"
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Stores the configuration, takes keep-alive and chunked sending from the global flags, and
    ''' prepares the request helper. The URL is finished here and the public calls use it as built:
    ''' a base without a trailing slash gets one, then the site ID and /icr are added, so base plus
    ''' site 12 becomes base/12/icr. An empty URL stays empty, so later calls report it as missing.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szCompanyCode As String,
                   ByVal szLocation As String,
                   ByVal szUserName As String,
                   ByVal szPassword As String,
                   ByVal szURL As String,
                   ByVal szRoomsSiteID As String,
                   ByVal iTimeout As Integer,
                   ByVal szVersionString As String)

        m_objThisEcr = objThisEcr

        Me.AppPath = szAppPath
        Me.CompanyCode = szCompanyCode
        Me.UserName = szUserName
        Me.Password = szPassword
        Me.LocationCode = szLocation
        m_szRoomsSiteID = szRoomsSiteID
        Me.URL = szURL
        m_szVersionString = szVersionString

        ' KeepAliveService is the inverse of the disable flag.
        KeepAliveService = Not (EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DisCommsKeepAlive))
        SendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.WebServSendInChunks)

        m_objRequests = New EposWebComms.cWebRequest(Me.AppPath, m_szVersionString)
        m_objRequests.TimeOutSeconds = iTimeout

        If URL.Length > 0 Then
            If Not URL.EndsWith("/") Then
                URL = URL & "/"
            End If

            URL = URL & m_szRoomsSiteID & "/icr"
        End If

        If Not (objThisEcr Is Nothing) Then
            ' TerminalNo is set only when an ECR was supplied.
            TerminalNo = m_objThisEcr.EcrNo
        End If

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is released here; the flag only records that disposal has happened.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Data Classes"

    ''' <summary>
    ''' One room from GetRoomInfo with its folios in reply order; m_arrFolio stays Nothing until
    ''' AddFolio is first called.
    ''' </summary>
    Public Class cBookingInfo

        Public m_arrFolio() As cFolioInfo

        Public Sub New()

        End Sub

        Public m_szRoomNo As String

        Public m_szRoomLabel As String

        Public Class cFolioInfo

            Public m_szGuestName As String
            Public m_dBalance As Double

            Public m_dCreditLimit As Double
        End Class

        ''' <summary>
        ''' Grows the array by one on each call. ReDim takes an upper bound, so with two folios
        ''' already held iCount is 2, and the array becomes indexes 0 to 2 with the new folio at 2.
        ''' </summary>
        Public Sub AddFolio(ByVal szName As String,
                            ByVal dBalance As Double,
                            ByVal dCreditLimit As Double)

            Dim objFolio As New cFolioInfo

            objFolio.m_szGuestName = szName
            objFolio.m_dBalance = dBalance

            objFolio.m_dCreditLimit = dCreditLimit

            Dim iCount As Integer = 0

            If m_arrFolio Is Nothing Then
                iCount = 0
            Else
                iCount = m_arrFolio.Length
            End If

            ReDim Preserve m_arrFolio(iCount)
            m_arrFolio(iCount) = objFolio


        End Sub

    End Class

    ''' <summary>
    ''' Whenever m_bError is True, m_arrBookings is left Nothing.
    ''' </summary>
    Public Class cGetRoomInfoResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty

        Public m_arrBookings() As cBookingInfo

    End Class

    ''' <summary>
    ''' One charge line for PostToRoom: m_lOffset is written to two fields of the PLU line, and
    ''' m_dTotalVal is summed into the header totals.
    ''' </summary>
    Public Class cRoomChargeItem
        Public m_dTotalVal As Double
        Public m_iQty As Integer

        Public m_lOffset As Long
        Public m_szDescription As String
        Public m_iSalesGroupNo As Integer
        Public m_szSalesGroupDescription As String
    End Class

    ''' <summary>
    ''' When m_bError is True, m_szError holds a configuration message, the HTTP error text or the
    ''' service's own reply.
    ''' </summary>
    Public Class cPostToRoomResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty

    End Class

#End Region ' Data Classes
End Class
