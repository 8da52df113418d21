''' <summary>
''' A command file for head office (.CMD in SalesDataToSend, named as the sales files are for the
''' business day, terminal and session): a header line "H", the command's number and name, the
''' terminal and the business day, then the command's lines, each field ending ChrW(31). It is
''' written as a .{d} file and takes its .CMD name when closed, so it is sent only whole.
''' </summary>
Public Class cPosLinkCommandFile

    Private Shared ReadOnly SEP As String = ChrW(31)

    Private ReadOnly m_szAppPath As String
    Private ReadOnly m_iEcrNo As Integer
    Private ReadOnly m_dtBusDate As Date
    Private ReadOnly m_eCommand As eNumPosLinkCommands
    Private ReadOnly m_objThisEcr As cECRRec
    Private ReadOnly m_szFile As String
    Private m_objWriter As IO.StreamWriter

    Public Sub New(ByVal szAppPath As String, ByVal iEcrNo As Integer, ByVal dtBusDate As Date, ByVal eCommand As eNumPosLinkCommands, ByVal objThisEcr As cECRRec, ByVal iSessionNo As Integer)
        m_szAppPath = szAppPath
        m_iEcrNo = iEcrNo
        m_dtBusDate = dtBusDate
        m_eCommand = eCommand
        m_objThisEcr = objThisEcr
        m_szFile = szAppPath & "SalesDataToSend\" & dtBusDate.ToString("yyyyMMdd") & Math.Max(0, iEcrNo).ToString("000") & Math.Max(0, iSessionNo).ToString("000") &
                   "-" & DateTime.Now.ToString("HHmmssfff") & Guid.NewGuid.ToString("N").Substring(0, 6)
    End Sub

    Private Shared Function Fields(ByVal ParamArray arrFields() As Object) As String
        Return String.Concat(arrFields.Select(Function(o) CStr(If(o, String.Empty)) & SEP))
    End Function

    ''' <summary>Creates the file with its header; True when it is (or already was) open.</summary>
    Public Function Open() As Boolean
        If m_objWriter IsNot Nothing Then Return True
        Try
            cUtilities.CreateFolder(IO.Path.GetDirectoryName(m_szFile))
            m_objWriter = New IO.StreamWriter(m_szFile & ".{d}", False, New Text.UTF8Encoding(False))
            m_objWriter.Write(Fields("H", CInt(m_eCommand), m_eCommand.ToString, m_iEcrNo, If(m_objThisEcr Is Nothing, String.Empty, m_objThisEcr.Description),
                                     m_dtBusDate.Day, m_dtBusDate.Month, m_dtBusDate.Year) & vbCrLf)
            Return True
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.Application, "Command File " & m_eCommand.ToString & ": " & ex.Message, cLog.SeverityLevel.Error)
            m_objWriter = Nothing
            Return False
        End Try
    End Function

    Public Function AddLine(ByVal szLine As String) As Boolean
        If Not Open() Then Return False
        Try
            m_objWriter.Write(szLine & vbCrLf)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Closes the file and gives it its .CMD name; a file never opened leaves nothing.</summary>
    Public Function Close() As Boolean
        If m_objWriter Is Nothing Then Return False
        m_objWriter.Close()
        m_objWriter = Nothing
        Return cUtilities.MoveFileEx(m_szFile & ".{d}", m_szFile & ".CMD")
    End Function

    ''' <summary>
    ''' Records an end of session: one line for the session (format version, the end's id,
    ''' location, session ending, the next session, terminal, business day, one file for all
    ''' terminals) and one for each terminal that ended it (number and whether it was chosen).
    ''' </summary>
    Public Function RecordEOS(ByVal iVersion As Integer, ByVal szEndId As String, ByVal szLocationCode As String, ByVal iSessionNo As Integer, ByVal iNewSession As Integer,
                              ByVal iEcrNo As Integer, ByVal dtBusDate As Date, ByVal arrEcrs As ArrayList, ByVal bSelected As Boolean, ByVal bSingleFileAllEcrs As Boolean) As Boolean
        If Not AddLine(Fields("EOS", iVersion, szEndId, szLocationCode, iSessionNo, iNewSession, iEcrNo, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, If(bSingleFileAllEcrs, 1, 0))) Then Return False
        For Each objEcr As cECRRec In arrEcrs
            If Not AddLine(Fields("ECR", objEcr.EcrNo, objEcr.Description, If(bSelected, 1, 0))) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Records the card terminal cloud link in use: its address, installer and time-out (the API keys stay on the terminal).</summary>
    Public Function RecordPaymentSenseCloudInterface(ByVal objInterface As cInterfaces.cPaymentSenseCloud) As Boolean
        If objInterface Is Nothing Then Return False
        Return AddLine(Fields("PSC", objInterface.URL, objInterface.InstallerId, objInterface.TimeOut))
    End Function

    Public Enum eNumPosLinkCommands
        eEndOfSessionSend
        EFTInfo
        ePaymentSenseCloudInterface
        HostDataDump
        PoleStatus
        PosLink_Cmd_Exchange_Rates
    End Enum

End Class
