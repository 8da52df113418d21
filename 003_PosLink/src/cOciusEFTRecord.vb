''' <summary>
''' The card terminal's summary of itself, read from its answers to REQINFO 1 to 6 (one answer per
''' slot, the slots separated by STX): 1 the terminal ID, 2 the connection, 3 the logon state, 5
''' the software version and 6 the PED's state with the devices attached. Each answer has the
''' service's reply layout: the code in field 0 and the text in field 17; slot 6 lists its
''' devices after that, five fields each (type, terminal ID, serial number, software version,
''' data).
''' </summary>
Public Class cOciusEFTRecord

    ''' <summary>One device attached to the terminal.</summary>
    Public Class cDeviceInfo
        Public m_iIndex As Integer
        Public Property DevType As String = String.Empty
        Public Property PTID As String = String.Empty
        Public Property SerialNo As String = String.Empty
        Public Property SWVersion As String = String.Empty
        Public Property Data1 As String = String.Empty

        ''' <summary>The device's line for the stock system's EFT information command file.</summary>
        Public Function StockNetSendString(ByVal objDevice As EposDatabase.cEFTDeviceRec, ByVal objSummary As cOciusEFTRecord) As String
            Return String.Join(",", New String() {CStr(objDevice.m_EFTNo), objDevice.Description, CStr(m_iIndex), DevType, PTID, SerialNo, SWVersion, Data1, objSummary.PTID, objSummary.SoftWareVersion})
        End Function

        ''' <summary>Keeps the device's terminal ID (else the summary's) on the till's device record.</summary>
        Public Sub UpdateEFTInfo(ByVal objDevice As EposDatabase.cEFTDeviceRec, ByVal objSummary As cOciusEFTRecord)
            objDevice.TerminalID = If(PTID.Length > 0, PTID, objSummary.PTID)
        End Sub
    End Class

    ''' <summary>Set when the details could not be read.</summary>
    Public Property TransactionError As String = String.Empty
    Public Property PTID As String = String.Empty
    Public Property ConnectionStatus As String = String.Empty
    Public Property LogonStatus As String = String.Empty
    Public Property SoftWareVersion As String = String.Empty
    Public Property PEDStatus As String = String.Empty
    Public Property DevInfo As New List(Of cDeviceInfo)

    Public Sub DecodeReply(ByVal szData As String)
        Dim arrSlots() As String = EposDatabase.cUtilities.StringtoString(szData).Split(ChrW(2))
        Dim szFirstError As String = String.Empty
        TransactionError = String.Empty
        DevInfo.Clear()
        For iSlot As Integer = 1 To Math.Min(arrSlots.Length, 6)
            Dim szSlot As String = arrSlots(iSlot - 1).Replace(ChrW(6), String.Empty).TrimEnd(ControlChars.Cr, ControlChars.Lf)
            If szSlot.Length = 0 Then Continue For
            Dim objReply As New cOciusReply(szSlot)
            If objReply.m_iCode < 0 Then
                If szFirstError.Length = 0 Then szFirstError = objReply.ErrorText
                Continue For
            End If
            Select Case iSlot
                Case 1 : PTID = objReply.m_szMessage
                Case 2 : ConnectionStatus = objReply.m_szMessage
                Case 3 : LogonStatus = objReply.m_szMessage
                Case 5 : SoftWareVersion = objReply.m_szMessage
                Case 6
                    PEDStatus = objReply.m_szMessage
                    Dim arrFields() As String = szSlot.Split(","c)
                    Dim iIndex As Integer = 0
                    For iField As Integer = 18 To arrFields.Length - 5 Step 5
                        iIndex += 1
                        DevInfo.Add(New cDeviceInfo With {.m_iIndex = iIndex, .DevType = arrFields(iField), .PTID = arrFields(iField + 1), .SerialNo = arrFields(iField + 2), .SWVersion = arrFields(iField + 3), .Data1 = arrFields(iField + 4)})
                    Next
            End Select
        Next
        ' Only when nothing at all was read is the answer an error (the first slot's, if any).
        If PTID.Length = 0 AndAlso ConnectionStatus.Length = 0 AndAlso LogonStatus.Length = 0 AndAlso SoftWareVersion.Length = 0 AndAlso PEDStatus.Length = 0 Then
            TransactionError = If(szFirstError.Length > 0, szFirstError, EposDatabase.cUsrTxt.Txt("Failed To Get Device Details"))
        End If
    End Sub

    ''' <summary>Keeps the terminal ID on the till's device record.</summary>
    Public Sub UpdateEFTInfo(ByVal objDevice As EposDatabase.cEFTDeviceRec)
        If PTID.Length > 0 Then objDevice.TerminalID = PTID
    End Sub

End Class
