' Reads weights from a scale on a serial port and turns each reply into a typed result. The
' constructor keeps the port settings from a device record, Open creates and opens the port, and
' Communicate_NCIProtocol sends a weigh request and collects the answer through SendData and
' GetReply. GetReply feeds each received byte into a cDataReply, which decodes the finished packet
' into status, weight and unit. Open, Close and the read loop share the m_bRunning flag, so Close
' ends any wait for a reply. Open must succeed before any request is sent.
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog
Imports EposDatabase.modUtilities
Imports EposComms.cTCPServer2

Public Class cScaleLink
    Private m_objSerialPort As cSerialPortEx
    ''' <summary>
    ''' Stays eNone unless the device record is serial; with eNone, Open returns False and
    ''' Communicate_NCIProtocol returns Nothing.
    ''' </summary>
    Private m_eComms As eCommsType = eCommsType.eNone
    Private m_iComPort As Integer
    Private m_iBaudRate As Integer
    ''' <summary>
    ''' Close clears this and a successful Open sets it again; GetReply keeps reading only while it
    ''' is True.
    ''' </summary>
    Private m_bRunning As Boolean = True

    Private Const RECIEVE_TIMEOUT_SECONDS As Integer = 5

    Const SOH = 1
    Const STX = 2
    Const ETX = 3
    Const EOT = 4
    Const ENQ = 5
    Const ACK = 6
    Const CR = 13
    Const DC1 = 17
    Const NAK = 21

    Public Enum eCommsType
        eNone
        eSerial
        eTCPIP
    End Enum

    ''' <summary>
    ''' Collects the raw bytes of one scale reply and, once the end character arrives, decodes them
    ''' into status, weight and unit.
    ''' </summary>
    Public Class cDataReply
        Public Enum eDataStatus
            eDataOK = 0
            eTimeOut
            ePortNotOpen
            eMoton
            eScaleAtZero
            eUnderCapacity
            eOverCapacity
            eWeightConversionError
            eUnknownError
        End Enum

        Public Enum eWeightType
            eNone
            eKG
            eLB
            eGramm
        End Enum

        Public m_eErrorCode As eDataStatus
        Public m_szData As String = String.Empty
        Private m_arrData As Byte()
        Private m_dWeight As Double
        Private m_eWeightType As eWeightType
        Private m_szReadWeight As String = String.Empty

        ReadOnly Property WeightMask() As String
            Get
                Dim szMask As String = "#0.000"

                ' Falls back to #0.000 when nothing was read or the text has no decimal point.
                ' Example: "01.250" has the point at index 2, giving two integer digits and 6 - 3
                ' = 3 decimals, so the mask is #00.000. PadLeft never shortens "0", so "12345."
                ' still gives #00000.0.
                If m_szReadWeight.Length > 0 Then
                    Dim iPos As Integer = m_szReadWeight.IndexOf(".")
                    Dim iDecimal As Integer = 0
                    Dim iOffset As Integer = 0
                    Dim szDummy As String = "0"

                    If iPos <> -1 Then
                        iOffset = iPos
                        iPos = iPos + 1
                        iDecimal = m_szReadWeight.Length - iPos
                        szMask = "#" + szDummy.PadLeft(iOffset, "0") + "." + szDummy.PadLeft(iDecimal, "0")
                    End If
                End If

                Return szMask
            End Get
        End Property

        ReadOnly Property ErrorText() As String
            Get
                Dim szRet As String

                ' eUnknownError and any unlisted value fall through to "Unknown Error".
                Select Case m_eErrorCode
                    Case eDataStatus.eDataOK : szRet = "NO Error"
                    Case eDataStatus.eMoton : szRet = "Scale Motion Detected - Please Try Again"
                    Case eDataStatus.eOverCapacity : szRet = "Over Capacity"
                    Case eDataStatus.ePortNotOpen : szRet = "Failed To Open Port"
                    Case eDataStatus.eScaleAtZero : szRet = "Scale At Zero"
                    Case eDataStatus.eTimeOut : szRet = "No Response From Scale"
                    Case eDataStatus.eUnderCapacity : szRet = "Under Capacity"
                    Case eDataStatus.eWeightConversionError : szRet = "Failed To Convert Weight"
                    Case Else : szRet = "Unknown Error"
                End Select

                Return szRet
            End Get
        End Property

        ReadOnly Property Bytes() As Byte()
            Get
                Return m_arrData
            End Get
        End Property

        ReadOnly Property Weight() As Double
            Get
                Return m_dWeight
            End Get
        End Property

        ReadOnly Property WeightString() As String
            Get
                Dim szRet As String

                ' An unrecognised unit (eNone) is shown as kg.
                Select Case m_eWeightType
                    Case eWeightType.eLB : szRet = "lb"
                    Case eWeightType.eKG : szRet = "kg"
                    Case eWeightType.eGramm : szRet = "g"
                    Case Else : szRet = "kg"
                End Select

                Return szRet
            End Get
        End Property

        ''' <summary>
        ''' Grows the array by one element per byte and appends the same byte as a character to
        ''' m_szData, so both hold the same sequence, including the end character.
        ''' </summary>
        Public Sub AddData(ByVal nByte As Byte)
            Dim iArrayLength As Integer
            If m_arrData Is Nothing Then
                iArrayLength = 0
                ReDim m_arrData(iArrayLength)
            Else
                iArrayLength = m_arrData.Length
                ReDim Preserve m_arrData(iArrayLength)
            End If

            m_arrData(iArrayLength) = nByte

            m_szData &= Chr(nByte)
        End Sub

        ''' <summary>
        ''' Decodes the fixed-position reply: characters 1 to 6 are the weight, 7 and 8 the unit,
        ''' and 11 and 12 the status code. A reply shorter than 13 characters leaves the status
        ''' empty, which maps to eUnknownError.
        ''' </summary>
        Public Sub PacketCompleted()
            m_eErrorCode = eDataStatus.eDataOK

            Dim arrData() As Char = m_szData.ToCharArray
            Dim szErr As String = String.Empty
            Dim szMode As String = String.Empty
            m_szReadWeight = String.Empty

            If arrData.Length >= 13 Then

                m_szReadWeight = arrData(1) & arrData(2) & arrData(3) & arrData(4) & arrData(5) & arrData(6)
                szMode = arrData(7) & arrData(8)
                szErr = arrData(11) & arrData(12)
            End If

            ' Example: characters 1-6 "01.250", 7-8 "kg" and 11-12 "00" give eDataOK, weight 1.25
            ' and eKG; status "10" instead gives eMoton and leaves Weight and the unit untouched.
            Select Case szErr
                Case "10" : m_eErrorCode = eDataStatus.eMoton
                Case "20" : m_eErrorCode = eDataStatus.eScaleAtZero
                Case "01" : m_eErrorCode = eDataStatus.eUnderCapacity
                Case "02" : m_eErrorCode = eDataStatus.eOverCapacity
                Case "00" : m_eErrorCode = eDataStatus.eDataOK
                Case Else : m_eErrorCode = eDataStatus.eUnknownError
            End Select

            ' Weight and unit are decoded only for a clean status, so callers should check
            ' m_eErrorCode before reading Weight.
            If m_eErrorCode = eDataStatus.eDataOK Then
                Try
                    m_dWeight = Val(m_szReadWeight)
                Catch ex As Exception
                    m_eErrorCode = eDataStatus.eWeightConversionError
                End Try

                m_eWeightType = eWeightType.eKG

                ' The unit is trimmed and upper-cased, so "kg", "lb" or "g " all match; any other
                ' text gives eNone.
                Select Case szMode.Trim.ToUpper
                    Case "KG" : m_eWeightType = eWeightType.eKG
                    Case "LB" : m_eWeightType = eWeightType.eLB
                    Case "G" : m_eWeightType = eWeightType.eGramm
                    Case Else : m_eWeightType = eWeightType.eNone
                End Select
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Only a serial device record configures the link; for any other mode the fields keep their
    ''' defaults.
    ''' </summary>
    Public Sub New(ByVal objExternalDeviceRec As cExternalDevicesRec)

        Select Case objExternalDeviceRec.m_eCommsMode
            Case cExternalDevicesRec.eCommsMode.eSerial
                m_iComPort = objExternalDeviceRec.m_iComPort
                m_iBaudRate = objExternalDeviceRec.m_iBaudRate
                m_eComms = eCommsType.eSerial
        End Select
    End Sub

    ''' <summary>
    ''' Clears m_bRunning first so that a read loop on another thread stops. It then closes and
    ''' disposes the port, ignoring errors from either step. Always returns True, even when no port
    ''' exists.
    ''' </summary>
    Public Function Close() As Boolean
        m_bRunning = False

        If Not m_objSerialPort Is Nothing Then
            Try
                If m_objSerialPort.IsOpen Then m_objSerialPort.Close()
            Catch ex As Exception

            End Try

            Try
                m_objSerialPort.Dispose()
            Catch ex As Exception

            End Try

            m_objSerialPort = Nothing
        End If

        Return True
    End Function

    Public Function Open(ByVal szAppPath As String) As Boolean
        Dim bRet As Boolean = False

        ' Releases any earlier port before a new one is made; this also leaves m_bRunning False
        ' until the open succeeds.
        Close()

        Select Case m_eComms
            Case cScaleLink.eCommsType.eSerial
                m_objSerialPort = New cSerialPortEx("cScaleLink.Open", szAppPath)
                ' Each of these settings is tried on its own, so a rejected value does not stop
                ' the rest. Parity, data bits and stop bits below are not wrapped, so an exception
                ' from them leaves Open.
                Try
                    m_objSerialPort.BaudRate = m_iBaudRate
                Catch ex As Exception

                End Try
                Try
                    m_objSerialPort.PortName = "COM" & m_iComPort
                Catch ex As Exception

                End Try

                ' The read timeout bounds each single-character read in GetReply, where the
                ' resulting exception is reported as eTimeOut.
                Try
                    m_objSerialPort.WriteTimeout = 2000
                Catch ex As Exception

                End Try
                Try
                    m_objSerialPort.ReadTimeout = 2000
                Catch ex As Exception

                End Try

                m_objSerialPort.Parity = System.IO.Ports.Parity.Even
                m_objSerialPort.DataBits = 7
                m_objSerialPort.StopBits = System.IO.Ports.StopBits.One

                ' Up to four open attempts, each failed one followed by a 200 ms pause.
                For i = 1 To 4
                    Try
                        m_objSerialPort.Open()
                    Catch ex As Exception

                    End Try

                    If m_objSerialPort.IsOpen Then Exit For
                    Threading.Thread.Sleep(200)
                Next

                bRet = m_objSerialPort.IsOpen
        End Select

        ' A failed open disposes the port object, so Portopen reports False afterwards.
        If Not bRet Then
            Close()
        Else
            m_bRunning = True
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Sends the weigh command "W" followed by CR and reads until ETX. Returns Nothing when the
    ''' link is not serial, the port is closed or the write fails. Otherwise it returns a cDataReply
    ''' whose m_eErrorCode tells whether the weight is usable.
    ''' </summary>
    Public Function Communicate_NCIProtocol() As cDataReply
        Dim objReply As cDataReply = Nothing
        Dim arrData As Byte()

        Select Case m_eComms
            Case eCommsType.eSerial
                If Portopen Then
                    ReDim arrData(1)
                    arrData(0) = Asc("W")
                    arrData(1) = CR

                    If SendData(arrData, False) Then
                        objReply = GetReply(Chr(ETX))
                    End If
                End If
        End Select

        Return objReply
    End Function

    Private ReadOnly Property Portopen() As Boolean
        Get
            Dim bRet As Boolean = False

            Select Case m_eComms
                Case eCommsType.eSerial
                    If Not m_objSerialPort Is Nothing Then
                        bRet = m_objSerialPort.IsOpen
                    End If
            End Select

            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the write raised no exception; a closed port returns False without
    ''' writing.
    ''' </summary>
    Private Function SendData(ByVal arrData() As Byte, ByVal bWantBCC_ETX_EOT As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim nByte As Byte = 0
        Dim iCtr As Integer

        Select Case m_eComms
            Case eCommsType.eSerial
                If Portopen Then
                    Try
                        m_objSerialPort.Write(arrData, 0, arrData.Length)
                        bRet = True
                    Catch ex As Exception

                    End Try

                    If bWantBCC_ETX_EOT Then
                        nByte = 0
                        For i As Integer = 0 To arrData.Length - 1
                            nByte = nByte Xor arrData(i)
                        Next

                        iCtr = arrData.Length
                        ReDim Preserve arrData(iCtr)
                        arrData(iCtr) = nByte

                        iCtr = arrData.Length
                        ReDim Preserve arrData(iCtr)
                        arrData(iCtr) = ETX
                        iCtr = arrData.Length
                        ReDim Preserve arrData(iCtr)
                        arrData(iCtr) = EOT
                    End If
                End If
        End Select

        Return bRet
    End Function

    ''' <summary>
    ''' Reads one character at a time until cEndChar arrives, then lets the reply decode itself. A
    ''' read exception, such as the 2000 ms timeout, ends with eTimeOut, and a port found closed
    ''' gives ePortNotOpen. If Close clears m_bRunning, the loop ends and the reply is returned
    ''' without PacketCompleted having run.
    ''' </summary>
    Private Function GetReply(ByVal cEndChar As Char) As cDataReply
        Dim objData As New cDataReply
        Dim iCount As Integer

        While m_bRunning
            If Not Portopen Then
                objData.m_eErrorCode = cDataReply.eDataStatus.ePortNotOpen
                Return objData
            End If

            Dim szData() As Char = New Char(0) {}

            Try
                iCount = m_objSerialPort.Read(szData, 0, 1)
            Catch ex As Exception
                iCount = -1
                objData.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
                Exit While
            End Try

            If iCount > 0 Then
                objData.AddData(Asc(szData(0)))

                If New String(szData) = cEndChar Then
                    objData.PacketCompleted()
                    Exit While
                End If
            End If
        End While

        Return objData
    End Function
End Class
