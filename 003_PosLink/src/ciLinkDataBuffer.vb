' Gathers bytes received on a link connection, decides when they form a complete packet, and
' parses it into a command, a field array and a job code. Bytes come in through AddData, which
' appends them with AddToArray and then parses them with EndPktProc; AddData2 only decodes the
' buffer, and AddDataString parses text that is already decoded. Callers then read PacketComplete,
' Status, JobCode, DataString and the fields through GetDataArray or GetDataArrayValue. Reset
' clears the per-packet state but keeps JobCode and FileName, and the constructor calls it, so
' Status starts as TIMEOUT.
Option Explicit On
Imports EposDatabase


Public Class ciLinkDataBuffer
	Private m_arrPacket() As Byte
	Private m_szAppPath As String = String.Empty
	Private m_arrData() As Byte
	Private m_arrTemp() As Byte
	Private m_bPacketComplete As Boolean
	Private m_szStringData As String = String.Empty
	Private m_szCommand As String = String.Empty
	''' <summary>
	''' Reset sets this to TIMEOUT and each successful parse sets PACKETOK; any other value comes
	''' only through the Status setter.
	''' </summary>
	Private m_eStatus As StatusTypes
	Private m_szJobData As String
	Private m_lBytesRecieved As Long
	''' <summary>
	''' Counts calls to AddData, AddData2 and AddDataString since the last Reset, not whole packets.
	''' </summary>
	Private m_lBlockNo As Long
	''' <summary>
	''' Fields of the last parsed packet; element 0 is the command.
	''' </summary>
	Private m_ArrszData() As String

	''' <summary>
	''' Keeps the last recognised command's job; an unrecognised command leaves the previous value,
	''' and Reset does not put it back to UNKNOWN.
	''' </summary>
	Private m_eJobCode As enumJob = enumJob.UNKNOWN
	Public ReadOnly Property JobCode() As enumJob
		Get
			Return m_eJobCode
		End Get
	End Property

	Public Enum StatusTypes
		PACKETOK
		TIMEOUT
		EXCEPTION
		NOTCONNECTED
		SESSIONTERMINATED
		PACKETOVERLOAD
		DISCONNECTED
	End Enum

	Public Sub Reset()
		m_arrPacket = Nothing
		m_bPacketComplete = False
		m_szStringData = String.Empty
		' Array.Clear sets the strings to Nothing but keeps the array, so DataArray still returns
		' an array of the old length.
		If (m_ArrszData IsNot Nothing) Then
			Array.Clear(m_ArrszData, 0, m_ArrszData.Length)
		End If
		If (m_arrData IsNot Nothing) Then
			Array.Clear(m_arrData, 0, m_arrData.Length)
			m_arrData = Nothing
		End If
		If (m_arrTemp IsNot Nothing) Then
			Array.Clear(m_arrTemp, 0, m_arrTemp.Length)
			m_arrTemp = Nothing
		End If
		m_szJobData = String.Empty
		m_eStatus = StatusTypes.TIMEOUT
		m_lBytesRecieved = 0
		m_lBlockNo = 0
	End Sub

	Public Property Status() As StatusTypes
		Get
			Return m_eStatus
		End Get
		Set(ByVal Value As StatusTypes)
			m_eStatus = Value
		End Set
	End Property

	Public ReadOnly Property JobData() As String
		Get
			If m_szJobData Is Nothing Then
				m_szJobData = String.Empty
			End If
			Return m_szJobData
		End Get
	End Property

	''' <summary>
	''' An index out of range is swallowed, and so is a missing array; both return an empty string.
	''' </summary>
	Public Function GetDataArray(ByVal iPos As Integer) As String
		Dim szData As String = String.Empty
		If Not (m_ArrszData Is Nothing) Then
			Try
				szData = m_ArrszData(iPos)
			Catch ex As Exception

			End Try
		End If
		Return szData
	End Function

	''' <summary>
	''' Returns 0 for a missing field or text that CLng rejects; CLng rounds, so "12.6" gives 13.
	''' </summary>
	Public Function GetDataArrayValue(ByVal iPos As Integer) As Long
		Dim szData As String = String.Empty
		Dim lData As Long = 0
		If Not (m_ArrszData Is Nothing) Then
			Try
				szData = m_ArrszData(iPos)
			Catch ex As Exception

			End Try
		End If
		If (szData.Length > 0) Then
			Try
				lData = CLng(szData)
			Catch ex As Exception

			End Try
		End If

		Return lData
	End Function

	Public Function DataArray() As String()
		Return m_ArrszData
	End Function

	Public ReadOnly Property DataString() As String
		Get
			If m_szStringData Is Nothing Then
				m_szStringData = String.Empty
			End If
			Return m_szStringData
		End Get
	End Property

	Public ReadOnly Property PacketComplete() As Boolean
		Get
			Return m_bPacketComplete
		End Get
	End Property

	Public ReadOnly Property BytesRecieved() As Long
		Get
			Return m_lBytesRecieved
		End Get
	End Property

	''' <summary>
	''' Grows arrMain by iBytesToAdd and copies the first iBytesToAdd bytes of arrToAdd onto its
	''' end. For example, with 5 bytes held and 3 added, the upper bound becomes 7 (8 bytes) and the
	''' copy starts at offset 5. When arrMain is Nothing, iOldLen stays 0.
	''' </summary>
	Private Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte, ByVal iBytesToAdd As Integer)
		Dim iOldLen As Integer
		If Not (arrMain Is Nothing) Then
			iOldLen = arrMain.Length
			ReDim Preserve arrMain(iOldLen + (iBytesToAdd - 1))
		Else
			ReDim arrMain(iBytesToAdd - 1)
		End If
		Array.Copy(arrToAdd, 0, arrMain, iOldLen, iBytesToAdd)
	End Sub

	''' <summary>
	''' With bHasCRLF, every packet is accepted and only its job code depends on the command.
	''' Without it, only the listed comma commands mark the packet complete. Any other command is
	''' logged and the buffer stays incomplete, so later bytes are appended to it.
	''' </summary>
	Private Sub EndPktProc(ByVal bHasCRLF As Boolean)
		Dim szBuf As String

		If Not (m_arrData Is Nothing) Then
			Try
				' Encoding.Default is the system's ANSI code page.
				szBuf = System.Text.Encoding.Default.GetString(m_arrData, 0, m_arrData.Length)
			Catch ex As Exception
				szBuf = String.Empty
			End Try
			If (bHasCRLF = True) Then
				'try to assemble whole packet
				m_bPacketComplete = True
				m_szStringData = System.Text.Encoding.Default.GetString(m_arrData, 0, m_arrData.Length)
				m_eStatus = StatusTypes.PACKETOK
				' Chr(4) takes priority as the separator. With a single field, the trailing CR/LF
				' stays on the command, so the Select trims it before comparing. For example,
				' "WAITER" & vbCrLf maps to WAITER.
				If (m_szStringData.IndexOf(Chr(4)) > -1) Then
					m_ArrszData = Strings.Split(m_szStringData, Chr(4))
					m_szCommand = m_ArrszData(0)
				Else
					m_ArrszData = Strings.Split(m_szStringData, ",")
					m_szCommand = m_ArrszData(0)
				End If

				'' Set the JobCode according to the Command received
				Select Case m_szCommand.TrimEnd(Chr(13), Chr(10)).ToUpper()
					Case "BILLIST2"
						m_eJobCode = enumJob.GETBILLLIST
					Case "GETBILL2"
						m_eJobCode = enumJob.GETBILL
					Case "RES2"
						m_eJobCode = enumJob.BILLRESULT
					Case "CLOSEBILL"
						m_eJobCode = enumJob.PAYMGRCLOSEBILL
					Case "WAITER"
						m_eJobCode = enumJob.WAITER
					Case "GETREMOTESTATIONLIST"
						m_eJobCode = enumJob.PAYSENSE_GETREMOTESTATIONLIST
					Case "REMOTESTATIONLOCK"
						m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONLOCK
					Case "REMOTESTATIONUNLOCK"
						m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONUNLOCK
					Case "REMOTEGETRECEIPT"
						m_eJobCode = enumJob.PAYSENSE_GETRECEIPT
					Case "REMOTESTATIONOUTCOME"
						m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONOUTCOME
					Case "REMOTESTATIONEOD"
						m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONEOD
					Case "APPBOOT"
						m_eJobCode = enumJob.PAYSENSE_APPBOOT
					Case Else
				End Select
			Else
				' The command is uppercased but not trimmed, and each case repeats the same
				' assignments, differing only in the job code.
				Dim ArrData() As String = Strings.Split(szBuf, ",")
				Dim sCommand As String = ArrData(0)
				Select Case sCommand.ToUpper()
					Case "GETBILL"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.PAYMGRGETBILL
					Case "BILLLIST"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.PAYMGRBILLLIST
					Case "CLOSEBILL"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.PAYMGRCLOSEBILL
					Case "WAITER"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.WAITER
					Case "PRINTBILL"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.PAYMGRPRINTBILL
					Case "RESULT"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.PAYMGRRESULT
					Case "GETVAT"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.PAYMGRRESULTGETVATRECEIPT
					Case "GETPRINTBILL"
						m_eStatus = StatusTypes.PACKETOK
						m_szStringData = szBuf
						m_bPacketComplete = True
						m_ArrszData = Strings.Split(m_szStringData, ",")
						m_szCommand = m_ArrszData(0)
						m_eJobCode = enumJob.PAYMGRGETPRINTBILL
					Case Else
						' Logged again on every chunk that arrives while the packet is still
						' incomplete.
						cLog.Log(m_szAppPath, cLog.eLogType.GeneralError1, "Command Not Handled: " & sCommand)
				End Select
			End If
		End If

	End Sub

	Private m_szFileName As String = String.Empty
	Public Property FileName() As String
		Get
			Dim szRetVal As String
			If m_szFileName Is Nothing Then
				szRetVal = String.Empty
			Else
				szRetVal = m_szFileName
			End If
			Return szRetVal
		End Get
		Set(ByVal value As String)
			m_szFileName = value
		End Set
	End Property

	''' <summary>
	''' Uses the same split and job mapping as the CRLF path but does not trim CR/LF from the
	''' command. It also leaves m_arrData untouched, so DataBytes and DataLength do not reflect this
	''' string.
	''' </summary>
	Public Sub AddDataString(ByVal szData As String)
		m_bPacketComplete = True
		m_szStringData = szData
		m_eStatus = StatusTypes.PACKETOK
		If (m_szStringData.IndexOf(Chr(4)) > -1) Then
			m_ArrszData = Strings.Split(m_szStringData, Chr(4))
			m_szCommand = m_ArrszData(0)
		Else
			m_ArrszData = Strings.Split(m_szStringData, ",")
			m_szCommand = m_ArrszData(0)
		End If

		'' Set the JobCode according to the Command received
		Select Case m_szCommand.ToUpper()
			Case "BILLIST2"
				m_eJobCode = enumJob.GETBILLLIST
			Case "GETBILL2"
				m_eJobCode = enumJob.GETBILL
			Case "RES2"
				m_eJobCode = enumJob.BILLRESULT
			Case "CLOSEBILL"
				m_eJobCode = enumJob.PAYMGRCLOSEBILL
			Case "WAITER"
				m_eJobCode = enumJob.WAITER
			Case "GETREMOTESTATIONLIST"
				m_eJobCode = enumJob.PAYSENSE_GETREMOTESTATIONLIST
			Case "REMOTESTATIONLOCK"
				m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONLOCK
			Case "REMOTESTATIONUNLOCK"
				m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONUNLOCK
			Case "REMOTEGETRECEIPT"
				m_eJobCode = enumJob.PAYSENSE_GETRECEIPT
			Case "REMOTESTATIONOUTCOME"
				m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONOUTCOME
			Case "REMOTESTATIONEOD"
				m_eJobCode = enumJob.PAYSENSE_REMOTESTATIONEOD
			Case "APPBOOT"
				m_eJobCode = enumJob.PAYSENSE_APPBOOT
			Case Else
		End Select

		m_lBlockNo += 1
	End Sub

	''' <summary>
	''' A Nothing array is ignored entirely. Callers must call Reset between packets: otherwise new
	''' bytes are appended to the old buffer, and because PacketComplete is still True the non-CRLF
	''' parse is skipped.
	''' </summary>
	Public Sub AddData(ByVal arrBytes() As Byte, ByVal iBytesToAdd As Integer)
		If (arrBytes IsNot Nothing) Then
			AddToArray(arrBytes, m_arrData, iBytesToAdd)
			If (arrBytes IsNot Nothing) Then
				Dim lLen As Integer = m_arrData.Length - 1
				' Needs at least two bytes. For example, "RES2,1" followed by bytes 13 and 10 ends
				' in CR LF, so it is parsed as a whole packet.
				If (lLen > 0 AndAlso m_arrData(lLen) = 10 AndAlso m_arrData(lLen - 1) = 13) Then
					EndPktProc(True)
				End If
				' Runs only when the CRLF check did not complete the packet, so a buffer is never
				' parsed twice in one call.
				If (m_bPacketComplete = False) Then
					EndPktProc(False)
				End If
				m_lBlockNo += 1
			End If
		End If
	End Sub

	''' <summary>
	''' Treats every chunk as complete text without splitting it, so JobCode and DataArray keep
	''' their previous values.
	''' </summary>
	Public Sub AddData2(ByVal arrBytes() As Byte, ByVal iBytesToAdd As Integer)
		If (arrBytes IsNot Nothing) Then
			AddToArray(arrBytes, m_arrData, iBytesToAdd)
			If (arrBytes IsNot Nothing) Then
				Dim szBuf As String
				Try
					szBuf = System.Text.Encoding.Default.GetString(m_arrData, 0, m_arrData.Length)
				Catch ex As Exception
					szBuf = String.Empty
				End Try
				m_bPacketComplete = True
				m_szStringData = System.Text.Encoding.Default.GetString(m_arrData, 0, m_arrData.Length)
				m_eStatus = StatusTypes.PACKETOK
				m_lBlockNo += 1

			End If
		End If
	End Sub

	Public ReadOnly Property BlockCount() As Long
		Get
			Return m_lBlockNo
		End Get
	End Property

	''' <summary>
	''' Returns the internal buffer itself, so a caller holding it sees the zeros that Reset writes
	''' before dropping it.
	''' </summary>
	Public ReadOnly Property DataBytes() As Byte()
		Get
			Return m_arrData
		End Get
	End Property

	Public ReadOnly Property DataLength() As Long
		Get
			If (m_arrData Is Nothing) Then
				Return 0
			Else
				Return m_arrData.Length
			End If
		End Get
	End Property

	Public Sub New(ByVal szAppPath As String)
		' The path is used only as the log target for unhandled commands.
		m_szAppPath = szAppPath
		Reset()
		m_bPacketComplete = False
	End Sub

	''' <summary>
	''' Values run from 0 in declaration order, and JobCode stays UNKNOWN until a recognised command
	''' arrives.
	''' </summary>
	Public Enum enumJob
		UNKNOWN = 0
		GETBILLLIST
		GETBILL
		BILLRESULT
		PAYMGRCLOSEBILL
		WAITER
		PAYMGRBILLLIST
		PAYMGRGETBILL
		PAYMGRPRINTBILL
		PAYMGRRESULT
		PAYMGRRESULTGETVATRECEIPT
		PAYMGRGETPRINTBILL
		PAYSENSE_REMOTESTATIONUNLOCK
		PAYSENSE_GETREMOTESTATIONLIST
		PAYSENSE_REMOTESTATIONEOD
		PAYSENSE_REMOTESTATIONOUTCOME
		PAYSENSE_GETRECEIPT
		PAYSENSE_REMOTESTATIONLOCK
		PAYSENSE_APPBOOT
	End Enum


End Class
