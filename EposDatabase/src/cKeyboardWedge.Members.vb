''' <summary>
''' Reads card swipes out of the keystrokes a keyboard-wedge reader types into the till. A swipe
''' starts with a track's start sentinel ("%" track 1, ";" track 2, "+" track 3) and ends with Enter;
''' its tracks, each closed by "?", are raised as one packet. Any other key is passed on as a key
''' press. A stream from a serial reader is decoded the same way; a stream holding no track is
''' raised as a barcode scan when a scanner types into the till, else as unhandled data.
''' </summary>
Partial Public Class cKeyboardWedge

    Private m_objBuffer As New System.Text.StringBuilder
    Private m_szInstance As String = String.Empty
    Private m_szAppPath As String = String.Empty

    Public Property MSRCommsMode As cExternalDevicesRec.eCommsMode
    Public Property ProximityCommsMode As cExternalDevicesRec.eCommsMode
    Public Property Scanner1CommsMode As cExternalDevicesRec.eCommsMode
    Public Property Scanner2CommsMode As cExternalDevicesRec.eCommsMode
    Public Property DallasCommsMode As cExternalDevicesRec.eCommsMode
    Public Property ProximityReadCardSerialAsHex As Boolean

    Partial Public Class PacketRecievedEventArgs
        Private ReadOnly m_arrTracks() As String

        Public Sub New(ByVal eSwipeType As ReaderTypes, ByVal szTrack1 As String, ByVal szTrack2 As String, ByVal szTrack3 As String)
            SwipeType = eSwipeType
            m_arrTracks = {String.Empty, cUtilities.StringtoString(szTrack1), cUtilities.StringtoString(szTrack2), cUtilities.StringtoString(szTrack3)}
        End Sub

        Public ReadOnly Property SwipeType As ReaderTypes

        ''' <summary>Track 1, 2 or 3 of the swipe (the scanned code or key number as track 1 or 2 of its packet).</summary>
        Public ReadOnly Property TrackData(ByVal iTrack As Integer) As String
            Get
                If iTrack < 1 OrElse iTrack > 3 Then Return String.Empty
                Return m_arrTracks(iTrack)
            End Get
        End Property
    End Class

    Partial Public Class UnHandledDataEventArgs
        Public Sub New(ByVal szData As String)
            UnhandledData = szData
        End Sub
        Public ReadOnly Property UnhandledData As String
    End Class

    Partial Public Class WedgeKeyPressEventArgs
        Public Sub New(ByVal chKey As Char)
            GetChar = chKey
        End Sub
        Public ReadOnly Property GetChar As Char
    End Class

    Public Sub Open(ByVal szInstanceGUID As String, ByVal szAppPath As String)
        m_szInstance = cUtilities.StringtoString(szInstanceGUID)
        m_szAppPath = szAppPath
        Flush()
    End Sub

    ''' <summary>Stops reading; with bRaiseRemaining a swipe half typed is decoded first, else dropped.</summary>
    Public Sub Close(ByVal bRaiseRemaining As Boolean)
        If bRaiseRemaining AndAlso m_objBuffer.Length > 0 Then ProcessStream(m_objBuffer.ToString(), True, False)
        Flush()
    End Sub

    ''' <summary>Drops what has been typed of a swipe.</summary>
    Public Sub Flush()
        m_objBuffer.Clear()
        RaiseEvent OnBufferCleared(Me, EventArgs.Empty)
    End Sub

    Private Shared Function IsSentinel(ByVal chKey As Char) As Boolean
        Return chKey = "%"c OrElse chKey = ";"c OrElse chKey = "+"c
    End Function

    ''' <summary>A key typed into the till: part of a swipe, the Enter ending one, or an ordinary key passed on.</summary>
    Public WriteOnly Property Data As KeyPressEventArgs
        Set(ByVal value As KeyPressEventArgs)
            If value Is Nothing Then Return
            Dim chKey As Char = value.KeyChar
            If m_objBuffer.Length = 0 AndAlso Not IsSentinel(chKey) Then
                RaiseEvent OnKeyPress(Me, New WedgeKeyPressEventArgs(chKey))
                Return
            End If
            value.Handled = True
            If chKey = ControlChars.Cr OrElse chKey = ControlChars.Lf Then
                Dim szSwipe As String = m_objBuffer.ToString()
                m_objBuffer.Clear()
                ProcessStream(szSwipe, True, False)
            Else
                m_objBuffer.Append(chKey)
            End If
        End Set
    End Property

    Public Sub ProcessString(ByVal szData As String)
        ProcessStream(szData, True, False)
    End Sub

    ''' <summary>Decodes a whole stream from a reader: its tracks as a swipe, else a scan or unhandled data.</summary>
    Public Sub ProcessStream(ByVal szStream As String, ByVal bClearIfNotHandled As Boolean, ByVal bFromSerial As Boolean)
        szStream = cUtilities.StringtoString(szStream).Trim(ControlChars.Cr, ControlChars.Lf)
        If szStream.Length = 0 Then Return
        Dim arrTracks() As String = {String.Empty, String.Empty, String.Empty, String.Empty}
        For Each objTrack As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(szStream, "([%;+])([^?]*)\?")
            Dim iTrack As Integer = "%;+".IndexOf(objTrack.Groups(1).Value) + 1
            If iTrack = 2 AndAlso arrTracks(2).Length > 0 Then iTrack = 3
            arrTracks(iTrack) = objTrack.Groups(2).Value
        Next
        If arrTracks(1).Length + arrTracks(2).Length + arrTracks(3).Length > 0 Then
            RaiseEvent OnPacketRecieved(Me, New PacketRecievedEventArgs(ReaderTypes.eMagSwipe, arrTracks(1), arrTracks(2), arrTracks(3)))
        ElseIf bFromSerial OrElse Scanner1CommsMode = cExternalDevicesRec.eCommsMode.Keyboard OrElse Scanner2CommsMode = cExternalDevicesRec.eCommsMode.Keyboard Then
            RaiseEvent OnPacketRecieved(Me, New PacketRecievedEventArgs(ReaderTypes.eBarCodeScanner, szStream, String.Empty, String.Empty))
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, "Wedge " & m_szInstance & " Unhandled: " & szStream)
            RaiseEvent OnUnHandledData(Me, New UnHandledDataEventArgs(szStream))
            If bClearIfNotHandled Then Flush()
        End If
    End Sub

    ''' <summary>The reader's name as the till shows it: eMagSwipe gives "Mag Swipe".</summary>
    Public Shared Function SwipeTypeDescription(ByVal eType As ReaderTypes) As String
        Dim szName As String = eType.ToString()
        If szName.Length > 1 AndAlso Char.IsLower(szName(0)) AndAlso Char.IsUpper(szName(1)) Then szName = szName.Substring(1)
        Return System.Text.RegularExpressions.Regex.Replace(szName, "(?<=[a-z])(?=[A-Z])", " ")
    End Function

End Class
