' Wraps the RezLynx service calls the engine uses for a session: logging in to get a session ID,
' posting one summary item to a room's folio, and logging out. Callers log in first, pass the
' returned session ID to each posting, then log off, which clears the ID. Each wrapper returns the
' service's response, where a nonzero ExceptionCode means failure. When there is no service object
' or session, a locally built response with code 9999 is returned instead.
Imports EposBaseClasses
Imports EposDatabase
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Drawing.Image
Imports System.ComponentModel
Imports SoapApis.CloudbedsController

Partial Public Class cEposEngine
    Inherits cEngineBase


    Private Function RezLynxPostItemProc(ByVal szSessionID As String, ByVal objRezService As cRezlynx, ByVal objRoomDetails As cEnterRoomResult, _
                                                   ByVal objPostItem As cRoomSummaryItems, ByVal szChargeCode As String) As cRezlynxSoapRequests.cResponse
        Dim objResponse As cRezlynxSoapRequests.cResponse = Nothing
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.lgInfo, "Start PostToRoom BookingRef: " & objRoomDetails.m_szBookingRef)
        ' Uses the current variable date posting method. The folio ID string is converted to an
        ' integer, and the item's PostingValueOf1, quantity and shift number are passed as they
        ' stand.
        objResponse = objRezService.PostToRoom(szSessionID, cRezlynxSoapRequests.epmsbkg_RoomFreePostingMethod.rfpmCurrentVariableDate, objRoomDetails.m_szBookingRef, _
                                        EposDatabase.cUtilities.StringToInt(objRoomDetails.m_szFolioID), szChargeCode, objPostItem.Description, _
                                        objPostItem.Quantity, objPostItem.PostingValueOf1, objPostItem.ShiftNo)
        ' A failure is only logged here, so the caller must check ExceptionCode on the returned
        ' response.
        If objResponse.ExceptionCode = 0 Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.lgInfo, "End PostToRoom BookingRef: " & objRoomDetails.m_szBookingRef & " OK")
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.lgInfo, "End PostToRoom ERROR Failed To Post Item " & objPostItem.Description & " " & objResponse.ExceptionDescription & " Timeout: " & objRezService.WebServiceTimeout)
        End If
        Return objResponse
    End Function

    Private Function RezLynxLogin(ByVal objRezService As cRezlynx, ByVal szSiteID As String, ByVal szAreaID As String, ByVal szUserName As String, _
                                                ByVal szPassword As String, ByRef szSessionID As String) As cRezlynxSoapRequests.cResponse
        Dim objResponse As cRezlynxSoapRequests.cResponse = Nothing
        If objRezService IsNot Nothing Then
            objResponse = objRezService.LogIn(szSiteID, szAreaID, szUserName, szPassword, szSessionID)
            If objResponse.ExceptionCode <> 0 Then
                ' The ByRef session ID is cleared on a failed login so the caller cannot reuse a
                ' stale or partial value.
                szSessionID = ""
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.lgInfo, "RezLynx LogIn Error " & objResponse.ExceptionDescription & " Code: " & objResponse.ExceptionCode & " SiteID: " & szSiteID & " AreaID: " & szAreaID & " User: " & szUserName)
            ElseIf String.IsNullOrEmpty(szSessionID) Then
                ' This case is logged but still returned as success, so callers should check the
                ' session ID as well as the code.
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.lgInfo, "RezLynx LogIn Error OK Response But No Session Id")
            End If
        Else
            szSessionID = ""
            objResponse = New cRezlynxSoapRequests.cResponse
            ' 9999 marks a local failure where no service call was made.
            objResponse.ExceptionCode = 9999
            objResponse.ExceptionDescription = "No Service"
        End If
        Return objResponse
    End Function

    Private Function RezLynxLogOff(ByRef szSessionID As String, ByVal objRezService As cRezlynx) As cRezlynxSoapRequests.cResponse
        Dim objResponse As cRezlynxSoapRequests.cResponse = Nothing
        If objRezService IsNot Nothing Then
            If String.IsNullOrEmpty(szSessionID) = False Then
                objResponse = objRezService.LogOut(szSessionID)
                ' The ID is cleared whatever LogOut returns. A second log-off therefore gets "No
                ' Session Id" instead of calling the service again.
                szSessionID = ""
            Else
                objResponse = New cRezlynxSoapRequests.cResponse
                objResponse.ExceptionCode = 9999
                objResponse.ExceptionDescription = "No Session Id"
            End If
        Else
            objResponse = New cRezlynxSoapRequests.cResponse
            objResponse.ExceptionCode = 9999
            objResponse.ExceptionDescription = "No Service"
        End If
        Return objResponse
    End Function


End Class
