''' <summary>
''' The names the terminals' TCP jobs go by, and the messages a terminal passes on about tracks
''' and kiosk orders that changed on another terminal.
''' </summary>
Public Class cTCPServer2

    Public Enum IRCJobTypes
        eKVSDevice
        eSetTableDisabled
        MasterSearch
        ProfileUpdated
        RequestIsNewMaster
        SendBackupTracks
        H_GET_STATUS
        H_GET_ESN_RESP
        S_GET_STATUS
        RE_NEW_CARD
    End Enum

    Public Enum IRCKV2JobTypes
        eInsertOrAddLines2
        eIRCGetKVLink2
        eIRCGetKVS2
        eIRCUpdateDetail2
        eUpdateKitchenVideos2
    End Enum

    ''' <summary>
    ''' A kiosk order whose status changed on another terminal; the data carries its fields one a
    ''' line: terminal, order reference, kiosk, status.
    ''' </summary>
    Public Class KioskOrderUpdatedEventArgs
        Inherits EventArgs

        Public FromECR As Integer
        Public KioskOrderRef As String
        Public KioskID As String
        Public Status As Integer

        Public Sub New(ByVal iFromECR As Integer, ByVal szKioskOrderRef As String, ByVal szKioskID As String, ByVal iStatus As Integer)
            FromECR = iFromECR
            KioskOrderRef = szKioskOrderRef
            KioskID = szKioskID
            Status = iStatus
        End Sub

        Public Sub Decode(ByVal szData As String)
            Dim arrFields() As String = If(szData, String.Empty).Split(ControlChars.Lf)
            If arrFields.Length > 0 Then FromECR = cUtilities.StringToInt(arrFields(0))
            If arrFields.Length > 1 Then KioskOrderRef = arrFields(1)
            If arrFields.Length > 2 Then KioskID = arrFields(2)
            If arrFields.Length > 3 Then Status = cUtilities.StringToInt(arrFields(3))
        End Sub
    End Class

    ''' <summary>
    ''' A track that changed on another terminal; the data carries its fields one a line:
    ''' terminal, track GUID, job.
    ''' </summary>
    Public Class TrackUpdatedEventArgs
        Inherits EventArgs

        Public FromECR As Integer
        Public TrackGUID As String
        Public JobCode As IRCJobTypes

        Public Sub New(ByVal iFromECR As Integer, ByVal szTrackGUID As String, ByVal eJobCode As IRCJobTypes)
            FromECR = iFromECR
            TrackGUID = szTrackGUID
            JobCode = eJobCode
        End Sub

        Public Sub Decode(ByVal szData As String)
            Dim arrFields() As String = If(szData, String.Empty).Split(ControlChars.Lf)
            If arrFields.Length > 0 Then FromECR = cUtilities.StringToInt(arrFields(0))
            If arrFields.Length > 1 Then TrackGUID = arrFields(1)
            If arrFields.Length > 2 Then JobCode = CType(cUtilities.StringToInt(arrFields(2)), IRCJobTypes)
        End Sub
    End Class

    ''' <summary>
    ''' The text as bytes, one byte a character (characters above 255 become "?").
    ''' </summary>
    Public Shared Function ConvertStringToByteArray(ByVal szData As String) As Byte()
        Return Text.Encoding.GetEncoding(28591).GetBytes(If(szData, String.Empty))
    End Function

End Class
