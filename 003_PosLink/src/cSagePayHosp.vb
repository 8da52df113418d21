''' <summary>
''' The SagePay hospitality card-payment link: while started it keeps the SagePay payment service
''' told of the till's open bills, so that a customer can pay one there. A track that changes is
''' sent as a payment of what is left to pay on it (in pence), under the track's GUID as its POS and
''' payment reference; a track with nothing left to pay, or gone, is withdrawn. The service's
''' address is this terminal's bill manager address; its merchant, client and password are those of
''' the Guardian service's configuration file.
''' </summary>
Public Class cSagePayHosp

    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Private Const GUARDIAN_CONFIG As String = "C:\SagePay\guardian\config\guardianconfig.xml"

    Private m_szAppPath As String = String.Empty
    Private m_objThisEcr As cECRRec
    Private m_szCurrency As String = String.Empty
    Private m_objService As cSagePayAPISoapRequests
    Private m_szMerchantID As String = String.Empty
    Private m_szClientID As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private ReadOnly m_objLock As New Object

    ''' <summary>Keeps the settings Start uses; must run before Start.</summary>
    Public Sub InIt(ByVal szAppPath As String, ByVal objEngine As cEposEngine, ByVal objThisEcr As cECRRec, ByVal szCurrency As String)
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_szCurrency = szCurrency
    End Sub

    ''' <summary>Reads the Guardian credentials and points the service at the bill manager address.</summary>
    Public Function Start() As cStartServerResult
        Dim objResult As New cStartServerResult
        Dim arrLines As ArrayList = cUtilities.ReadFileLines(GUARDIAN_CONFIG)
        If arrLines IsNot Nothing Then
            For Each szLine As String In arrLines
                szLine = szLine.Trim
                If szLine.StartsWith("<PayrouterMerchantID>") Then m_szMerchantID = cUtilities.GetXMLValueString(szLine, "PayrouterMerchantID")
                If szLine.StartsWith("<PayrouterClientID>") Then m_szClientID = cUtilities.GetXMLValueString(szLine, "PayrouterClientID")
                If szLine.StartsWith("<PayrouterPassword>") Then m_szPassword = cUtilities.GetXMLValueString(szLine, "PayrouterPassword")
            Next
        End If
        If m_szMerchantID.Length = 0 OrElse m_szClientID.Length = 0 Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Guardian Service Not Installed")
        ElseIf m_objThisEcr Is Nothing OrElse m_objThisEcr.BillManagerIP.Length = 0 Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("No Bill Manager Address")
        Else
            Close()
            m_objService = New cSagePayAPISoapRequests With {.Url = m_objThisEcr.BillManagerIP}
        End If
        If objResult.m_bError Then cLog.Log(m_szAppPath, cLog.eLogType.eEFT, "SagePay Start: " & objResult.m_szError)
        Return objResult
    End Function

    Public Sub Close()
        SyncLock m_objLock
            If m_objService IsNot Nothing Then
                m_objService.Dispose()
                m_objService = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>Sends the changed track's bill to the service, or withdraws it when nothing is left to pay.</summary>
    Public Sub TrackChanged(ByVal objArgs As EposComms.cTCPServer2.TrackUpdatedEventArgs)
        If objArgs Is Nothing OrElse String.IsNullOrEmpty(objArgs.TrackGUID) Then Exit Sub
        SyncLock m_objLock
            If m_objService Is Nothing Then Exit Sub
            Dim objTrans As cTransaction = Nothing
            Dim objTracks As New cTrackingMaster
            If objTracks.FindTrack(False, objArgs.TrackGUID, False, False).m_bFound Then
                Dim objTrackRec As New cTrackMasterRec
                objTrackRec.InitFromDatabase(objTracks)
                objTrans = cTransaction.Deserialize(objTrackRec.GetTrackPath(m_szAppPath))
            End If
            objTracks.Close()
            Dim szDate As String = Date.Now.ToString("yyyy-MM-dd")
            Dim szTime As String = Date.Now.ToString("HH:mm:ss")
            Try
                If objTrans Is Nothing OrElse objTrans.TotalToPay <= 0 Then
                    m_objService.DeletePayment(m_szMerchantID, m_szClientID, m_szPassword, szDate, szTime, objArgs.TrackGUID)
                Else
                    Dim objClerk As cClerkRec = objTrans.LastActiveClerk
                    m_objService.AddPayment(m_szMerchantID, m_szClientID, m_szPassword, szDate, szTime, "CARD", "SALE", m_szCurrency,
                                            CStr(Math.Round(objTrans.TotalToPay * 100)), objArgs.TrackGUID, If(objClerk Is Nothing, String.Empty, CStr(objClerk.ClerkID)),
                                            cGlobalOptions.GetOption.LocationCode, CStr(objArgs.FromECR), objTrans.TrackDescription)
                End If
            Catch ex As Exception
                cLog.Log(m_szAppPath, cLog.eLogType.eEFT, "SagePay Track " & objArgs.TrackGUID & ": " & ex.Message)
            End Try
        End SyncLock
    End Sub

End Class
