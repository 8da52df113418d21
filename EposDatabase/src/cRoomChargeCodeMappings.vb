''' <summary>
''' The hotel charge codes a rooms site posts till sales to (RoomChargeCodeMappings table: SiteId,
''' CodeType, PosChargeCode the till's code (0 the default), SeatingArea and ShiftNumber (0 for
''' any), MappedChargeCode the hotel's code). A posting takes the closest mapping: its code in its
''' area and shift, then in its area, then anywhere; then the default code the same way.
''' </summary>
Public Class cRoomChargeCodeMappings
    Inherits cRecordset

    ''' <summary>A till code's mappings, by seating area.</summary>
    Public Class cPosChargeCode
        Public m_lPosChargeCode As Long
        Public m_arrSeatingAreas As New SortedList(Of Long, cPosSeatingArea)
    End Class

    Public Class cPosSeatingArea

        Public m_lPosSeatingArea As Long
        Public m_lSiteID As Long
        Public m_szMapping As String = String.Empty
        Public m_eType As enumCodeType
        ''' <summary>The area's mappings by shift (shift 0 is the area's own, in m_szMapping).</summary>
        Public m_arrShiftNumbers As New SortedList(Of Long, cPosShiftNumbers)

        ''' <summary>The seating area's name ("All Areas" for 0).</summary>
        Public ReadOnly Property NodeDescription As String
            Get
                If m_lPosSeatingArea = 0 Then Return cUsrTxt.Txt("All Areas")
                Dim objArea As cSeatingAreasRec = (New cSeatingAreas).FindCache(m_lPosSeatingArea)
                Return If(objArea Is Nothing, cUsrTxt.Txt("Seating Area") & " " & m_lPosSeatingArea, objArea.Description)
            End Get
        End Property

    End Class

    Public Class cPosShiftNumbers

        Public m_lPosShiftNo As Long
        Public m_lSiteID As Long
        Public m_szMapping As String = String.Empty
        Public m_eType As enumCodeType

        ''' <summary>The site's name for the shift ("Shift n" when it has none).</summary>
        Public ReadOnly Property NodeDescription As String
            Get
                Dim szName As String = String.Empty
                Dim objRs As New cRoomShiftNumbers
                If objRs.Find(String.Empty, True) Then
                    Do While Not objRs.EOF AndAlso szName.Length = 0
                        If objRs.LongValue("SiteId") = m_lSiteID AndAlso objRs.LongValue("ShiftNumber") = m_lPosShiftNo Then szName = objRs.StringValue("Description")
                        objRs.MoveNext()
                    Loop
                End If
                objRs.Close()
                Return If(szName.Length > 0, szName, cUsrTxt.Txt("Shift") & " " & m_lPosShiftNo)
            End Get
        End Property

    End Class

    Public Enum enumCodeType
        CCT_ITEM
        CCT_MEDIA
        eItem
        eItemMapping
        eMedia
        eMediaMapping
        eServiceCharge
        ItemCode
        Items
        MapToReasonCodeSale
        MediaCode
        MediaType
    End Enum

    Public Sub New()
        MyBase.New("RoomChargeCodeMappings")
    End Sub

    Private Const KEY_WHERE As String = " WHERE SiteId=@p0 AND CodeType=@p1 AND PosChargeCode=@p2 AND SeatingArea=@p3 AND ShiftNumber=@p4"

    ''' <summary>The site's mappings of a kind, by till code.</summary>
    Public Function GetMappings(ByVal lSiteID As Long, ByVal eCodeType As enumCodeType) As SortedList(Of Long, cPosChargeCode)
        Dim arrCodes As New SortedList(Of Long, cPosChargeCode)
        If Query("SELECT * FROM " & TableName & " WHERE SiteId=@p0 AND CodeType=@p1 ORDER BY PosChargeCode, SeatingArea, ShiftNumber", True, lSiteID, eCodeType) Then
            Do While Not EOF
                Dim lCode As Long = LongValue("PosChargeCode")
                Dim lArea As Long = LongValue("SeatingArea")
                Dim lShift As Long = LongValue("ShiftNumber")
                If Not arrCodes.ContainsKey(lCode) Then arrCodes.Add(lCode, New cPosChargeCode With {.m_lPosChargeCode = lCode})
                Dim colAreas As SortedList(Of Long, cPosSeatingArea) = arrCodes(lCode).m_arrSeatingAreas
                If Not colAreas.ContainsKey(lArea) Then colAreas.Add(lArea, New cPosSeatingArea With {.m_lPosSeatingArea = lArea, .m_lSiteID = lSiteID, .m_eType = eCodeType})
                If lShift = 0 Then
                    colAreas(lArea).m_szMapping = StringValue("MappedChargeCode")
                Else
                    colAreas(lArea).m_arrShiftNumbers(lShift) = New cPosShiftNumbers With {.m_lPosShiftNo = lShift, .m_lSiteID = lSiteID, .m_eType = eCodeType, .m_szMapping = StringValue("MappedChargeCode")}
                End If
                MoveNext()
            Loop
        End If
        Close()
        Return arrCodes
    End Function

    ''' <summary>The hotel code a posting of that till code, area and shift goes to; empty when none is mapped.</summary>
    Public Shared Function GetMapping(ByVal lSiteID As Long, ByVal eCodeType As enumCodeType, ByVal lPosChargeCode As Long, ByVal lSeatingArea As Long, ByVal lShiftNo As Long) As String
        Dim arrCodes As SortedList(Of Long, cPosChargeCode) = (New cRoomChargeCodeMappings).GetMappings(lSiteID, eCodeType)
        For Each lCode As Long In {lPosChargeCode, 0L}
            Dim objCode As cPosChargeCode = Nothing
            If Not arrCodes.TryGetValue(lCode, objCode) Then Continue For
            For Each lArea As Long In {lSeatingArea, 0L}
                Dim objArea As cPosSeatingArea = Nothing
                If Not objCode.m_arrSeatingAreas.TryGetValue(lArea, objArea) Then Continue For
                Dim objShift As cPosShiftNumbers = Nothing
                If lShiftNo <> 0 AndAlso objArea.m_arrShiftNumbers.TryGetValue(lShiftNo, objShift) AndAlso objShift.m_szMapping.Length > 0 Then Return objShift.m_szMapping
                If objArea.m_szMapping.Length > 0 Then Return objArea.m_szMapping
            Next
        Next
        Return String.Empty
    End Function

    ''' <summary>Sets the hotel code of a till code in an area and shift (adding the row when there is none).</summary>
    Public Function UpdateItem(ByVal lSiteID As Long, ByVal eCodeType As enumCodeType, ByVal lPosChargeCode As Long, ByVal lSeatingArea As Long, ByVal lShiftNo As Long, ByVal szMapping As String) As Boolean
        If Query("SELECT * FROM " & TableName & KEY_WHERE, False, lSiteID, eCodeType, lPosChargeCode, lSeatingArea, lShiftNo) AndAlso Not EOF Then
            Edit()
        Else
            AddNew()
            SetFields("SiteId", lSiteID)
            SetFields("CodeType", eCodeType)
            SetFields("PosChargeCode", lPosChargeCode)
            SetFields("SeatingArea", lSeatingArea)
            SetFields("ShiftNumber", lShiftNo)
        End If
        SetFields("MappedChargeCode", If(szMapping, String.Empty))
        Dim bOK As Boolean = Update()
        Close()
        Return bOK
    End Function

    Public Function DeleteItem(ByVal lSiteID As Long, ByVal eCodeType As enumCodeType, ByVal lPosChargeCode As Long, ByVal lSeatingArea As Long, ByVal lShiftNo As Long) As Boolean
        Return Query("DELETE FROM " & TableName & KEY_WHERE, False, lSiteID, eCodeType, lPosChargeCode, lSeatingArea, lShiftNo)
    End Function

    Public Function DeleteAllForSiteID(ByVal lSiteID As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE SiteId=@p0", False, lSiteID)
    End Function

End Class
