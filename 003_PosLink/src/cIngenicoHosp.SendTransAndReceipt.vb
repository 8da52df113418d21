' Builds and sends card-payment requests to the terminal for a session, and turns the terminal's
' receipt XML and the till's bill text into print data. SendTransProc fills a MessageFrame3 from
' session fields and sends it. If the send fails or the device is not connected, it raises
' OnTransactionResult at once with a pay-at-counter error. GetTicketNodeValues walks receipt
' lines, capturing card details while filling the merchant or customer print lists.
' MakeReceiptData converts bill text into line markup, and CurrentTrack builds a short label for
' the session's track.
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Xml
Imports System.util
Imports EposDatabase
Imports EposComms.cUtilities

Partial Public Class cIngenicoHosp

    Partial Class cSession

        ''' <summary>
        ''' Only child nodes named LF are used. An LF line whose ID is 7, 8 or 20 sets its field and
        ''' is still added as a print line. When sType is neither MERCHANT nor CUSTOMER, the fields
        ''' are captured but no line is stored.
        ''' </summary>
        Private Sub GetTicketNodeValues(ByVal objReceiptNode As XmlNode, ByVal sType As String)
            For Each objLine As XmlNode In objReceiptNode
                If (objLine.Name = "LF") Then
                    Dim bHigh, bBold As Boolean
                    Dim objIdNode As XmlAttribute
                    objIdNode = objLine.Attributes.GetNamedItem("ID")
                    If (Not objIdNode Is Nothing) Then
                        Select Case objIdNode.Value
                            Case "7"
                                m_szCardName = objLine.InnerText
                                LogData("Set CardName = " & m_szCardName)
                            Case "8"
                                m_szMaskedCardNo = objLine.InnerText
                                LogData("Set MaskedCardNo = " & m_szMaskedCardNo)
                            Case "20"
                                m_szTransRef = objLine.InnerText
                                LogData("Set TransRef = " & m_szTransRef)
                        End Select
                    End If
                    bHigh = cUtilities.StringToBool(GetAttrib(objLine, "H"))
                    bBold = cUtilities.StringToBool(GetAttrib(objLine, "B"))
                    Select Case sType
                        Case "MERCHANT"
                            m_arrMerchantLines.Add(New cPrintLine(objLine.InnerText, bBold, bHigh, False))
                        Case "CUSTOMER"
                            m_arrCustomerLines.Add(New cPrintLine(objLine.InnerText, bBold, bHigh, False))
                    End Select
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns "" rather than Nothing when the attribute is absent or has no value, so callers
        ''' can pass the result straight on.
        ''' </summary>
        Private Function GetAttrib(ByVal objNode As XmlNode, ByVal szAttrib As String) As String
            Dim objAttrib As XmlAttribute
            objAttrib = objNode.Attributes.GetNamedItem(szAttrib)
            If Not objAttrib Is Nothing Then
                If Not objAttrib.Value Is Nothing Then
                    Return objAttrib.Value
                End If
            End If
            Return ""
        End Function

        ''' <summary>
        ''' bTCPPacket is only passed through to SendData to choose how the frame is sent.
        ''' </summary>
        Private Sub SendTransProc(ByVal bTCPPacket As Boolean)
            Dim objFrame As MessageFrame3

            objFrame = New MessageFrame3

            objFrame.Amount = m_szSentValue
            objFrame.Currency = m_szCurrencyNumberCode
            objFrame.EposNo = m_iThisEcrNo

            objFrame.PaymentMode = eTransPayMode.EFTApplicationWillDecideTransactionHandling
            objFrame.PaymentType = eTransPayType.Sale
            If (m_bIsRefund) Then
                objFrame.PaymentType = eTransPayType.Refund
            Else
                ' Cashback is sent in minor units for sales only, never for refunds. For example,
                ' 5.25 becomes 525. CInt rounds rather than truncates, so a product such as
                ' 524.9999 still yields 525.
                If (m_dSentCashBackVal <> 0) Then
                    Dim iCashBackValue As Integer
                    iCashBackValue = CInt(m_dSentCashBackVal * 100)
                    objFrame.AddExParam("CASHB", CStr(iCashBackValue))
                End If
            End If
            ' The reference is forced to exactly eight characters and written back to the field,
            ' so later reads see the altered value. For example, "12345" becomes "00012345" and
            ' "1234567890" becomes "12345678". It travels as the parameter name itself, with an
            ' empty value.
            If (m_szPosLinkRef.Length > 0) Then
                If (m_szPosLinkRef.Length > 8) Then
                    m_szPosLinkRef = Mid(m_szPosLinkRef, 1, 8)
                ElseIf (m_szPosLinkRef.Length < 8) Then
                    m_szPosLinkRef = m_szPosLinkRef.PadLeft(8, "0"c)
                End If
                objFrame.AddExParam("ID" & m_szPosLinkRef, "")
            End If
            RaiseEvent OnBroadCastPacket(Me, New StatusArgs("Sending Transaction", "START", True))
            ' On a failed send the pending flag is never set, and m_bGotBroadcatPkt marks that a
            ' result has already been delivered.
            If Not SendData(objFrame.SendString(), bTCPPacket) Then
                Dim packet As New PacketArgs
                packet.IsError = True
                packet.Message = "Failed To Send Data"
                packet.PayAtCounter = True
                m_bGotBroadcatPkt = True
                RaiseEvent OnTransactionResult(Me, packet)
            Else
                ' Set before the connection checks, so it stays True even when a "Device Not
                ' Connected" result follows.
                m_bPendingTransactionOutCome = True
                RaiseEvent OnBroadCastPacket(Me, New StatusArgs("Waiting For Device", "", True))
                If (ThreadRunning() = False) Then
                    Dim packet As New PacketArgs
                    packet.IsError = True
                    packet.Message = "Device Not Connected"
                    packet.PayAtCounter = True
                    m_bGotBroadcatPkt = True
                    RaiseEvent OnTransactionResult(Me, packet)
                Else
                    If Not IsConnected Then
                        Dim packet As New PacketArgs
                        packet.IsError = True
                        packet.Message = "Device Not Connected"
                        packet.PayAtCounter = True
                        m_bGotBroadcatPkt = True
                        RaiseEvent OnTransactionResult(Me, packet)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Appends to szData rather than replacing it, so the caller decides what comes before. The
        ''' logo, when enabled and non-empty, goes before the first line.
        ''' </summary>
        Private Sub MakeReceiptData(ByVal szBillText As String, ByRef szData As String)
            Dim bLines() As String
            bLines = szBillText.Split(CChar(vbLf))
            If (bLines.Length > 0) Then
                Dim szLogoText As String
                If m_bSendLogo Then
                    Dim objLogo As New MakeLogo(m_szAppPath, "Logo.bmp", False)
                    szLogoText = objLogo.GetLogoString()
                    If (szLogoText.Length > 0) Then
                        szData = szData & szLogoText
                    End If
                End If
                For Each sLine As String In bLines
                    ' A line that is empty after trimming becomes a carriage-return marker instead
                    ' of a line element.
                    If (Trim(sLine).Length = 0) Then
                        szData = szData + "<OB>CR</OB>"
                    Else
                        ' Angle brackets are blanked so bill text cannot open or close markup. LEN
                        ' counts the line after replacement: "Total <5>" becomes "Total  5 " with
                        ' LEN 9.
                        sLine = sLine.Replace("<", " ")
                        sLine = sLine.Replace(">", " ")
                        szData = szData + "<LN LEN=""" & sLine.Length & """>" & sLine & "</LN>"
                    End If
                Next
            Else
                LogData("HandlePacket MakeReceiptData No Bits")
            End If
        End Sub
        ''' <summary>
        ''' For example, a table track with offset 12 gives "Table 12". An offset of zero or less
        ''' drops the number, and any other track type gives "Unknown".
        ''' </summary>
        Private Function CurrentTrack() As String
            Dim szTrack As String
            szTrack = "Unknown"
            Select Case m_eTrackMasterType
                Case cTransaction.eTrackType.ClerkTrack
                    szTrack = "Clerk"
                Case cTransaction.eTrackType.TabTrack
                    szTrack = "Tab"
                Case cTransaction.eTrackType.TableTrack
                    szTrack = "Table"
            End Select
            If (m_lTrackMasterOffset > 0) Then
                szTrack = szTrack & " " & m_lTrackMasterOffset
            End If
            Return szTrack
        End Function


    End Class

End Class
