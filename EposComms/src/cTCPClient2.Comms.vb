Imports System.IO
Imports System.Reflection

''' <summary>
''' The client of another terminal's job server (the track master, or the terminal that drives a
''' printer or a kitchen screen); the server itself runs outside this program. Connect opens the
''' connection; each job is one request and one answer. On the wire a request is the job's name
''' and its values joined by ChrW(30), an answer is a status ("0" done, else failed with the error
''' text next) and its values the same way, each framed by its length as 4 bytes. A record goes
''' as its public fields "Name=Value" joined by ChrW(31), a list of records joined by ChrW(29),
''' files and streams as Base64.
''' </summary>
Partial Public Class cTCPClient2

    ' The separators, framing and encoding are Public for the other end of the wire (a service's stand-in).
    Public Const FIELD_SEPARATOR As Char = ChrW(30)
    Private Const PAIR_SEPARATOR As Char = ChrW(31)
    Public Const ITEM_SEPARATOR As Char = ChrW(29)
    Private Const CONNECT_SECONDS As Integer = 5
    Friend Const JOB_SERVER_PORT As Integer = 16000

    Private m_szAppPath As String = String.Empty
    Private m_objThisEcr As cECRRec
    Private m_objClient As TcpClient = Nothing
    Private m_szLastError As String = String.Empty

    ''' <summary>How long a job waits for its answer.</summary>
    Public TimeOutSeconds As Integer = 30

    Public Sub New(ByVal szAppPath As String, ByVal objThisEcr As cECRRec)
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
    End Sub

    ''' <summary>The error of the last job that failed.</summary>
    Public ReadOnly Property LastError() As String
        Get
            Return m_szLastError
        End Get
    End Property

#Region "Connection"

    ''' <summary>Connects to the job server of objEcr (port 16000 unless given).</summary>
    Public Function Connect(ByVal objEcr As cECRRec, Optional ByVal iPort As Integer = JOB_SERVER_PORT) As Boolean
        Return ConnectWithTimeout(objEcr, CONNECT_SECONDS, iPort)
    End Function

    ''' <summary>Connects to the job server at an address (a kitchen screen or this machine).</summary>
    Public Function Connect(ByVal szIP As String, ByVal iPort As Integer) As Boolean
        Return ConnectWithTimeout(szIP, iPort, CONNECT_SECONDS)
    End Function

    ''' <summary>As Connect; with bLogFailure False a failed connection is not logged.</summary>
    Public Function Connect(ByVal objEcr As cECRRec, ByVal bLogFailure As Boolean, ByVal iPort As Integer) As Boolean
        Dim szLogKeep As String = m_szAppPath
        If Not bLogFailure Then m_szAppPath = Nothing
        Try
            Return ConnectWithTimeout(objEcr, CONNECT_SECONDS, iPort)
        Finally
            m_szAppPath = szLogKeep
        End Try
    End Function

    Public Function ConnectWithTimeout(ByVal objEcr As cECRRec, ByVal iTimeOutSeconds As Integer, ByVal iPort As Integer) As Boolean
        If objEcr Is Nothing Then Return False
        Return ConnectWithTimeout(objEcr.IPAddress, iPort, iTimeOutSeconds)
    End Function

    Public Function ConnectWithTimeout(ByVal szIP As String, ByVal iPort As Integer, ByVal iTimeOutSeconds As Integer) As Boolean
        Disconnect()
        If String.IsNullOrEmpty(szIP) Then Return False
        Dim objSocket As Socket = Nothing
        Dim objConnect As New cTCPTimeoutConnect(objSocket, iTimeOutSeconds, szIP, iPort)
        If Not objConnect.Connect() Then
            m_szLastError = "Cannot Connect To " & szIP & ":" & iPort
            If m_szAppPath IsNot Nothing Then cLog.Log(m_szAppPath, cLog.eLogType.eComms, m_szLastError)
            Return False
        End If
        m_objClient = New TcpClient()
        m_objClient.Client = objSocket
        Return True
    End Function

    Public Sub Disconnect()
        If m_objClient IsNot Nothing Then
            Try
                m_objClient.Close()
            Catch ex As Exception
            End Try
            m_objClient = Nothing
        End If
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return m_objClient IsNot Nothing AndAlso m_objClient.Connected
        End Get
    End Property

    ''' <summary>Connected, and the server answers a ping.</summary>
    Public ReadOnly Property ConnectedWithPingBack() As Boolean
        Get
            Return Connected AndAlso Done(DoJob("Ping"))
        End Get
    End Property

#End Region

#Region "Wire"

    ''' <summary>
    ''' Sends one job and reads its answer: Nothing when there was no answer, else the answer's
    ''' fields, its status first.
    ''' </summary>
    Private Function DoJob(ByVal szJob As String, ByVal ParamArray arrValues() As Object) As String()
        If Not Connected Then
            m_szLastError = "Not Connected"
            Return Nothing
        End If
        Try
            Dim arrText(arrValues.Length) As String
            arrText(0) = szJob
            For i As Integer = 0 To arrValues.Length - 1
                arrText(i + 1) = Encode(arrValues(i))
            Next
            Dim objStream As NetworkStream = m_objClient.GetStream()
            objStream.ReadTimeout = Math.Max(TimeOutSeconds, 1) * 1000
            WriteFrame(objStream, Text.Encoding.UTF8.GetBytes(String.Join(FIELD_SEPARATOR, arrText)))
            Dim arrReply() As String = Text.Encoding.UTF8.GetString(ReadFrame(objStream)).Split(FIELD_SEPARATOR)
            If arrReply(0) <> "0" Then m_szLastError = If(arrReply.Length > 1, arrReply(1), "Job Failed")
            Return arrReply
        Catch ex As Exception
            m_szLastError = ex.Message
            cLog.Log(m_szAppPath, cLog.eLogType.eComms, "TCP Job " & szJob & " EX: " & ex.Message)
            Disconnect()
            Return Nothing
        End Try
    End Function

    Public Shared Sub WriteFrame(ByVal objStream As Stream, ByVal arrBytes() As Byte)
        Dim arrLength() As Byte = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(arrBytes.Length))
        objStream.Write(arrLength, 0, 4)
        objStream.Write(arrBytes, 0, arrBytes.Length)
        objStream.Flush()
    End Sub

    Public Shared Function ReadFrame(ByVal objStream As Stream) As Byte()
        Dim iLength As Integer = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(ReadBytes(objStream, 4), 0))
        Return ReadBytes(objStream, iLength)
    End Function

    Private Shared Function ReadBytes(ByVal objStream As Stream, ByVal iCount As Integer) As Byte()
        Dim arrBytes(iCount - 1) As Byte
        Dim iRead As Integer = 0
        Do While iRead < iCount
            Dim iNow As Integer = objStream.Read(arrBytes, iRead, iCount - iRead)
            If iNow <= 0 Then Throw New IOException("Connection Closed")
            iRead += iNow
        Loop
        Return arrBytes
    End Function

    Private Shared Function Done(ByVal arrReply() As String) As Boolean
        Return arrReply IsNot Nothing AndAlso arrReply(0) = "0"
    End Function

    ''' <summary>Answer field iIndex (1 is the first value), or an empty string.</summary>
    Private Shared Function Value(ByVal arrReply() As String, ByVal iIndex As Integer) As String
        If arrReply Is Nothing OrElse iIndex >= arrReply.Length Then Return String.Empty
        Return arrReply(iIndex)
    End Function

    Public Shared Function Encode(ByVal objValue As Object) As String
        If objValue Is Nothing Then Return String.Empty
        If TypeOf objValue Is String Then Return CStr(objValue)
        If TypeOf objValue Is Boolean Then Return If(CBool(objValue), "1", "0")
        If TypeOf objValue Is Date Then Return CDate(objValue).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        If TypeOf objValue Is [Enum] Then Return CStr(Convert.ToInt64(objValue))
        If TypeOf objValue Is Byte() Then Return Convert.ToBase64String(CType(objValue, Byte()))
        If TypeOf objValue Is Stream Then Return Convert.ToBase64String(StreamBytes(CType(objValue, Stream)))
        If TypeOf objValue Is IConvertible Then Return Convert.ToString(objValue, Globalization.CultureInfo.InvariantCulture)
        If TypeOf objValue Is cECRRec Then Return CStr(CType(objValue, cECRRec).EcrNo)
        If TypeOf objValue Is cClerkRec Then Return CStr(CType(objValue, cClerkRec).ClerkID)
        If TypeOf objValue Is cTransaction Then Return CType(objValue, cTransaction).TransactionGUID
        If TypeOf objValue Is IEnumerable Then
            Dim arrItems As New List(Of String)
            For Each objItem As Object In CType(objValue, IEnumerable)
                arrItems.Add(EncodeRecord(objItem))
            Next
            Return String.Join(ITEM_SEPARATOR, arrItems)
        End If
        Return EncodeRecord(objValue)
    End Function

    Private Shared Function StreamBytes(ByVal objStream As Stream) As Byte()
        If objStream.CanSeek Then objStream.Position = 0
        Using objCopy As New MemoryStream
            objStream.CopyTo(objCopy)
            Return objCopy.ToArray()
        End Using
    End Function

    ''' <summary>A record's public fields and properties of simple types as Name=Value pairs.</summary>
    Private Shared Function EncodeRecord(ByVal objRecord As Object) As String
        If objRecord Is Nothing Then Return String.Empty
        Dim arrPairs As New List(Of String)
        For Each objMember As MemberInfo In objRecord.GetType().GetMembers(BindingFlags.Public Or BindingFlags.Instance)
            Dim objType As Type = MemberType(objMember)
            If objType IsNot Nothing AndAlso IsSimple(objType) Then
                Dim objValue As Object = If(TypeOf objMember Is FieldInfo, CType(objMember, FieldInfo).GetValue(objRecord), CType(objMember, PropertyInfo).GetValue(objRecord, Nothing))
                arrPairs.Add(objMember.Name & "=" & Encode(objValue))
            End If
        Next
        Return String.Join(PAIR_SEPARATOR, arrPairs)
    End Function

    ''' <summary>Sets the record's fields and properties from Name=Value pairs; others stay.</summary>
    Public Shared Function DecodeRecord(Of T)(ByVal szText As String, ByVal objRecord As T) As T
        If String.IsNullOrEmpty(szText) Then Return objRecord
        Dim objBoxed As Object = objRecord
        ' A structure's one box is held as a ValueType: VB passes a boxed structure held in an Object as a copy.
        Dim objStruct As ValueType = TryCast(objBoxed, ValueType)
        For Each szPair As String In szText.Split(PAIR_SEPARATOR)
            Dim iEquals As Integer = szPair.IndexOf("="c)
            If iEquals <= 0 Then Continue For
            Dim szName As String = szPair.Substring(0, iEquals)
            For Each objMember As MemberInfo In objBoxed.GetType().GetMember(szName, BindingFlags.Public Or BindingFlags.Instance)
                Dim objType As Type = MemberType(objMember)
                If objType Is Nothing OrElse Not IsSimple(objType) Then Continue For
                Dim objValue As Object = Decode(szPair.Substring(iEquals + 1), objType)
                If TypeOf objMember Is FieldInfo AndAlso objStruct IsNot Nothing Then
                    CType(objMember, FieldInfo).SetValue(objStruct, objValue)
                ElseIf TypeOf objMember Is FieldInfo Then
                    CType(objMember, FieldInfo).SetValue(objBoxed, objValue)
                ElseIf CType(objMember, PropertyInfo).CanWrite Then
                    CType(objMember, PropertyInfo).SetValue(objBoxed, objValue, Nothing)
                End If
            Next
        Next
        Return CType(If(objStruct, objBoxed), T)
    End Function

    Private Shared Function DecodeRecords(Of T As New)(ByVal szText As String) As T()
        If String.IsNullOrEmpty(szText) Then Return Nothing
        Dim arrTexts() As String = szText.Split(ITEM_SEPARATOR)
        Dim arrRecords(arrTexts.Length - 1) As T
        For i As Integer = 0 To arrTexts.Length - 1
            arrRecords(i) = DecodeRecord(arrTexts(i), New T)
        Next
        Return arrRecords
    End Function

    Private Shared Function ToCollection(Of T As New)(ByVal szText As String) As Collection
        Dim colRecords As New Collection
        Dim arrRecords() As T = DecodeRecords(Of T)(szText)
        If arrRecords IsNot Nothing Then
            For Each objRecord As T In arrRecords
                colRecords.Add(objRecord)
            Next
        End If
        Return colRecords
    End Function

    Private Shared Function Decode(ByVal szText As String, ByVal objType As Type) As Object
        If objType Is GetType(String) Then Return szText
        If objType Is GetType(Boolean) Then Return szText = "1"
        If objType Is GetType(Date) Then
            Dim dtValue As Date
            Date.TryParseExact(szText, "yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue)
            Return dtValue
        End If
        If objType.IsEnum Then Return [Enum].ToObject(objType, cUtilities.StringToLong(szText))
        If szText.Length = 0 Then Return Activator.CreateInstance(objType)
        Return Convert.ChangeType(szText, objType, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function MemberType(ByVal objMember As MemberInfo) As Type
        If TypeOf objMember Is FieldInfo Then Return CType(objMember, FieldInfo).FieldType
        If TypeOf objMember Is PropertyInfo AndAlso CType(objMember, PropertyInfo).GetIndexParameters().Length = 0 AndAlso CType(objMember, PropertyInfo).CanRead Then Return CType(objMember, PropertyInfo).PropertyType
        Return Nothing
    End Function

    Private Shared Function IsSimple(ByVal objType As Type) As Boolean
        Return objType.IsPrimitive OrElse objType.IsEnum OrElse objType Is GetType(String) OrElse objType Is GetType(Date) OrElse objType Is GetType(Decimal)
    End Function

    ''' <summary>A received file or transaction, written to a new file under the temp folder.</summary>
    Private Function SaveBytes(ByVal szBase64 As String, ByVal szFileName As String) As Boolean
        Try
            Dim szFolder As String = Path.GetDirectoryName(szFileName)
            If Not String.IsNullOrEmpty(szFolder) Then Directory.CreateDirectory(szFolder)
            File.WriteAllBytes(szFileName, Convert.FromBase64String(szBase64))
            Return True
        Catch ex As Exception
            m_szLastError = ex.Message
            Return False
        End Try
    End Function

    Private Function ReadTransaction(ByVal szBase64 As String, ByRef szError As String) As cTransaction
        If String.IsNullOrEmpty(szBase64) Then Return Nothing
        Dim szFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".Bin")
        If Not SaveBytes(szBase64, szFile) Then
            szError = m_szLastError
            Return Nothing
        End If
        Return cTransaction.Deserialize(szFile, True, szError)
    End Function

#End Region

End Class
