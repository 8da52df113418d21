''' <summary>
''' Card swipe read through a Verifone PED, at the IP address and port of the till's mag swipe
''' device record (or on its serial port where no address is set): raises the card data read, the
''' PED's progress messages, its cancel key and its timeout. The messages are lines of fields
''' separated by "|" (this project's own format): the till sends SWIPE|title|prompt|thank-you text
''' and END; the PED answers MSG|text, CARD|track data, CANCEL or TIMEOUT.
''' </summary>
Public Class cMagSwipeVerifonePort

    Public Class MagSwipeEventArgs
        Inherits EventArgs
        ''' <summary>The card's track data as the PED sent it.</summary>
        Public Property CardString As String = String.Empty

        Public Sub New(ByVal szCardString As String)
            CardString = szCardString
        End Sub
    End Class

    Public Class ProgressMessageEventArgs
        Inherits EventArgs
        Public Property MessageString As String = String.Empty

        Public Sub New(ByVal szMessage As String)
            MessageString = szMessage
        End Sub
    End Class

    Public Event OnCardDataRecieved(ByVal sender As Object, ByVal e As MagSwipeEventArgs)
    Public Event OnProgressMessageRecieved(ByVal sender As Object, ByVal e As ProgressMessageEventArgs)
    Public Event OnPedCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnPedTimeout(ByVal sender As Object, ByVal e As System.EventArgs)

    Private m_objClient As Net.Sockets.TcpClient
    Private m_objPort As cSerialPortEx
    Private m_objWriter As IO.StreamWriter
    Private m_objReadThread As Threading.Thread

    ''' <summary>Asks the PED for a swipe, showing szTitle and szPrompt, and szThankYou once a card is read.</summary>
    Public Sub OpenPort(ByVal szTitle As String, ByVal szPrompt As String, ByVal szThankYou As String, ByVal szAppPath As String)
        Dim objRec As cExternalDevicesRec = New cExternalDevices().GetDeviceRec(cExternalDevicesRec.eDeviceType.MagSwipe)
        Dim objStream As IO.Stream = Nothing
        Try
            If objRec.m_szIPAddress.Length > 0 Then
                m_objClient = New Net.Sockets.TcpClient(objRec.m_szIPAddress, objRec.m_iIPPort)
                objStream = m_objClient.GetStream
            Else
                Dim szError As String = String.Empty
                If Not cKeyboardInput.InitPortFromRec(m_objPort, objRec, szError) Then Throw New IO.IOException(szError)
                m_objPort.ReadTimeout = IO.Ports.SerialPort.InfiniteTimeout
                objStream = m_objPort.BaseStream
            End If
            m_objWriter = New IO.StreamWriter(objStream) With {.AutoFlush = True, .NewLine = vbLf}
            m_objWriter.WriteLine(String.Join("|", "SWIPE", szTitle, szPrompt, szThankYou))
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.MSRLog, "Verifone MSR Open Failed: " & ex.Message)
            RaiseEvent OnProgressMessageRecieved(Me, New ProgressMessageEventArgs(ex.Message))
            ClosePort()
            Exit Sub
        End Try
        Dim objReader As New IO.StreamReader(objStream)
        m_objReadThread = New Threading.Thread(Sub() ReadReplies(objReader)) With {.IsBackground = True, .Name = "VerifoneMSRReadThread"}
        m_objReadThread.Start()
    End Sub

    Private Sub ReadReplies(ByVal objReader As IO.StreamReader)
        Try
            Do
                Dim szLine As String = objReader.ReadLine()
                If szLine Is Nothing Then Exit Do
                Dim arrFields() As String = szLine.TrimEnd(ControlChars.Cr).Split("|"c)
                Dim szData As String = If(arrFields.Length > 1, arrFields(1), String.Empty)
                Select Case arrFields(0).ToUpper
                    Case "MSG" : RaiseEvent OnProgressMessageRecieved(Me, New ProgressMessageEventArgs(szData))
                    Case "CARD" : RaiseEvent OnCardDataRecieved(Me, New MagSwipeEventArgs(szData))
                    Case "CANCEL" : RaiseEvent OnPedCancelPressed(Me, EventArgs.Empty)
                    Case "TIMEOUT" : RaiseEvent OnPedTimeout(Me, EventArgs.Empty)
                End Select
            Loop
        Catch ex As Exception
            ' The link was closed by ClosePort or lost: the read ends.
        End Try
    End Sub

    ''' <summary>Tells the PED the swipe is no longer wanted and closes the link.</summary>
    Public Sub ClosePort()
        If m_objWriter IsNot Nothing Then
            Try
                m_objWriter.WriteLine("END")
            Catch ex As Exception
            End Try
            m_objWriter = Nothing
        End If
        If m_objClient IsNot Nothing Then
            m_objClient.Close()
            m_objClient = Nothing
        End If
        cZonalMagReader.ClosePort(m_objPort)
    End Sub

End Class
