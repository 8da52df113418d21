''' <summary>The card types an EFT payment can move to another media by: the card type text, the media and options.</summary>
Public Class cEFTCardMappings
    Inherits cRecordset

    Public Class CheckSwapMediaResult

        Public m_lSwapMedia As Long
        Public m_szGuestName As String = String.Empty

    End Class

    ''' <summary>A card mapping as cached: Flags1 bit 1 matches card types that contain the text, else only the whole text (case ignored).</summary>
    Private Class cCardMappingRec
        Public m_lMappingNo As Long
        Public m_lMediaNo As Long
        Public m_szMediaString As String = String.Empty
        Public m_bContains As Boolean
    End Class

    Private Shared ReadOnly m_arrFlags1() As String = {"Card Type Contains Text"}

    Private Shared ReadOnly m_objCache As New cTableCache(Of cCardMappingRec)(Function() New cEFTCardMappings, Function(objRec) objRec.m_lMappingNo,
        Sub(objRec, objRs)
            objRec.m_lMappingNo = objRs.LongValue("MappingNo")
            objRec.m_lMediaNo = objRs.LongValue("MediaNo")
            objRec.m_szMediaString = objRs.StringValue("MediaString")
            objRec.m_bContains = BitSet(objRs.LongValue("Flags1"), 1)
        End Sub)

    Public Sub New()
        MyBase.New("EFTCardMappings")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramEFTCardMappings, .Description = "EFT Card Mappings", .SetupForm = "frmEFTCardMappings", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "MappingNo"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The media that payments of the card type move to (m_lSwapMedia 0 when no mapping takes the card type).</summary>
    Public Function CheckSwapMedia(ByVal szAppPath As String, ByVal szCardType As String, Optional ByVal eLogType As cLog.eLogType = cLog.eLogType.eEFT) As CheckSwapMediaResult
        Dim objResult As New CheckSwapMediaResult
        If String.IsNullOrEmpty(szCardType) Then Return objResult
        For Each objRec As cCardMappingRec In m_objCache.Items.Values
            If objRec.m_szMediaString.Length > 0 AndAlso If(objRec.m_bContains, szCardType.IndexOf(objRec.m_szMediaString, StringComparison.OrdinalIgnoreCase) >= 0, String.Equals(szCardType.Trim(), objRec.m_szMediaString.Trim(), StringComparison.OrdinalIgnoreCase)) Then
                objResult.m_lSwapMedia = objRec.m_lMediaNo
                cLog.Log(szAppPath, eLogType, "Card Type " & szCardType & " Mapped To Media " & objRec.m_lMediaNo)
                Exit For
            End If
        Next
        Return objResult
    End Function

    Public Sub InitFlags(ByVal iFlagsNo As Integer, ByVal objFlags As CustomControl.FlagsControl)
        If iFlagsNo = 1 Then SetFlagTexts(objFlags, m_arrFlags1)
    End Sub

End Class
