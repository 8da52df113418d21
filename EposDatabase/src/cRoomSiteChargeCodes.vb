''' <summary>The charge codes of the rooms sites' systems (RoomSiteChargeCodes table): codes for items and for medias.</summary>
Public Class cRoomSiteChargeCodes
    Inherits cRecordset

    ' The kind of a code; eGeneral asks for every kind, the other names of a kind share its value.
    Public Enum enumCodeType
        eGeneral = 0
        CCT_ITEM = 1
        PosCodes = 1
        CCT_MEDIA = 2
        MediaCodes = 2
    End Enum

    Public Sub New()
        MyBase.New("RoomSiteChargeCodes")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRoomSiteIds, .Description = "Room Site Charge Codes", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "SiteId"
    End Sub

    ''' <summary>The site's codes of a kind (every kind with eGeneral), in the order they were entered.</summary>
    Public Function GetCodes(ByVal lSiteID As Long, ByVal eType As enumCodeType) As List(Of cRoomSiteChargeCodesRec)
        Dim arrCodes As New List(Of cRoomSiteChargeCodesRec)
        If Query("SELECT * FROM " & TableName & " WHERE SiteId=@p0", True, lSiteID) Then
            Do While Not EOF
                Dim objRec As New cRoomSiteChargeCodesRec
                objRec.InitFromDatabase(Me)
                If eType = enumCodeType.eGeneral OrElse objRec.m_eCodeType = eType Then arrCodes.Add(objRec)
                MoveNext()
            Loop
        End If
        Close()
        Return arrCodes
    End Function

    Public Function DeleteAllForSiteID(ByVal lSiteID As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE SiteId=@p0", False, lSiteID)
    End Function

End Class
