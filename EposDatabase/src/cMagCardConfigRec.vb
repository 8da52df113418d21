''' <summary>
''' A card rule: a swipe from the reader (any reader when not set) whose track TrackNo holds ContainsString
''' between StartCheck and EndCheck (and is FixedLengthOf long when that is set) is a card of RuleType; its
''' number is track TrackForOffset between OffsetStartCheck and OffsetEndCheck (within the number range when
''' one is set), its second number track TrackForOffset2, and a VLAN taken from track TrackForVLAN must be
''' the terminal's. Positions count from 1; 0 is the track's start or end.
''' </summary>
Public Class cMagCardConfigRec

    Public m_lRuleNo As Long
    Public m_szDescription As String = String.Empty
    Public m_eRuleType As cMagCardConfig.eNumCardTypes
    Public m_eReaderType As cKeyboardWedge.ReaderTypes
    Public m_bRuleDisabled As Boolean
    Public m_iTrackNo As Integer
    Public m_szContainsString As String = String.Empty
    Public m_iStartCheck As Integer
    Public m_iEndCheck As Integer
    Public m_iFixedLengthOf As Integer
    Public m_iTrackForOffset As Integer
    Public m_iOffsetStartCheck As Integer
    Public m_iOffsetEndCheck As Integer
    Public m_iTrackForOffset2 As Integer
    Public m_iOffsetStartCheck2 As Integer
    Public m_iOffsetEndCheck2 As Integer
    Public m_lOffsetRangeFrom As Long
    Public m_lOffsetRangeTo As Long
    Public m_iTrackForVLAN As Integer
    Public m_iVLANStartCheck As Integer
    Public m_iVLANEndCheck As Integer

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lRuleNo = objRs.LongValue("RuleNo")
        m_szDescription = objRs.StringValue("Description")
        m_eRuleType = CType(objRs.IntValue("RuleType"), cMagCardConfig.eNumCardTypes)
        m_eReaderType = CType(objRs.IntValue("ReaderType"), cKeyboardWedge.ReaderTypes)
        m_bRuleDisabled = objRs.BoolValue("RuleDisabled")
        m_iTrackNo = objRs.IntValue("TrackNo")
        m_szContainsString = objRs.StringValue("ContainsString")
        m_iStartCheck = objRs.IntValue("StartCheck")
        m_iEndCheck = objRs.IntValue("EndCheck")
        m_iFixedLengthOf = objRs.IntValue("FixedLengthOf")
        m_iTrackForOffset = objRs.IntValue("TrackForOffset")
        m_iOffsetStartCheck = objRs.IntValue("OffsetStartCheck")
        m_iOffsetEndCheck = objRs.IntValue("OffsetEndCheck")
        m_iTrackForOffset2 = objRs.IntValue("TrackForOffset2")
        m_iOffsetStartCheck2 = objRs.IntValue("OffsetStartCheck2")
        m_iOffsetEndCheck2 = objRs.IntValue("OffsetEndCheck2")
        m_lOffsetRangeFrom = objRs.LongValue("OffsetRangeFrom")
        m_lOffsetRangeTo = objRs.LongValue("OffsetRangeTo")
        m_iTrackForVLAN = objRs.IntValue("TrackForVLAN")
        m_iVLANStartCheck = objRs.IntValue("VLANStartCheck")
        m_iVLANEndCheck = objRs.IntValue("VLANEndCheck")
    End Sub

    ''' <summary>Track iTrack (1 to 3) of the swipe; 0 or another number is the first track that holds data.</summary>
    Private Shared Function Track(ByVal arrTracks() As String, ByVal iTrack As Integer) As String
        If iTrack >= 1 AndAlso iTrack <= 3 Then Return If(arrTracks(iTrack - 1), String.Empty)
        Return If(arrTracks.FirstOrDefault(Function(szTrack) Not String.IsNullOrEmpty(szTrack)), String.Empty)
    End Function

    ''' <summary>The characters from iStart to iEnd (from 1, inclusive; 0 the start or end).</summary>
    Private Shared Function Part(ByVal szData As String, ByVal iStart As Integer, ByVal iEnd As Integer) As String
        Dim iFrom As Integer = Math.Max(iStart, 1) - 1
        Dim iTo As Integer = If(iEnd > 0, Math.Min(iEnd, szData.Length), szData.Length)
        If iFrom >= iTo Then Return String.Empty
        Return szData.Substring(iFrom, iTo - iFrom)
    End Function

    ''' <summary>The card number (bSecond: the second number) the rule takes from a swipe.</summary>
    Public Function Offset(ByVal arrTracks() As String, Optional ByVal bSecond As Boolean = False) As String
        If bSecond Then Return Part(Track(arrTracks, m_iTrackForOffset2), m_iOffsetStartCheck2, m_iOffsetEndCheck2).Trim()
        Return Part(Track(arrTracks, m_iTrackForOffset), m_iOffsetStartCheck, m_iOffsetEndCheck).Trim()
    End Function

    ''' <summary>True when the swipe from that reader, on that terminal, is a card of this rule.</summary>
    Public Function Matches(ByVal eReader As cKeyboardWedge.ReaderTypes, ByVal arrTracks() As String, ByVal objEcr As cECRRec) As Boolean
        If m_bRuleDisabled Then Return False
        If m_eReaderType <> 0 AndAlso m_eReaderType <> eReader Then Return False
        Dim szTrack As String = Track(arrTracks, m_iTrackNo)
        If szTrack.Length = 0 OrElse (m_iFixedLengthOf > 0 AndAlso szTrack.Length <> m_iFixedLengthOf) Then Return False
        If m_szContainsString.Length > 0 AndAlso Part(szTrack, m_iStartCheck, m_iEndCheck).IndexOf(m_szContainsString, StringComparison.OrdinalIgnoreCase) < 0 Then Return False
        Dim szOffset As String = Offset(arrTracks)
        If m_lOffsetRangeFrom > 0 OrElse m_lOffsetRangeTo > 0 Then
            If Not IsNumeric(szOffset) Then Return False
            If CDec(szOffset) < m_lOffsetRangeFrom OrElse (m_lOffsetRangeTo > 0 AndAlso CDec(szOffset) > m_lOffsetRangeTo) Then Return False
        End If
        If m_iTrackForVLAN > 0 AndAlso objEcr IsNot Nothing AndAlso Val(Part(Track(arrTracks, m_iTrackForVLAN), m_iVLANStartCheck, m_iVLANEndCheck)) <> objEcr.VLan Then Return False
        Return True
    End Function

End Class
