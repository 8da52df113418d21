''' <summary>
''' The seating areas an item may be used in (SeatingAreaRestrictions table: RestrictType, Offset
''' the item, AreaNo). An item with none may be used in any area. Its editor ticks them in a list
''' of the seating areas.
''' </summary>
Public Class cSeatingAreaRestrictions
    Inherits cRecordset

    Public Class cIsAllowedResult

        Public m_bOK As Boolean
        Public m_szError As String = String.Empty

    End Class

    Public Sub New()
        MyBase.New("SeatingAreaRestrictions")
    End Sub

    Private Function ReadAreas(ByVal eType As cSeatingAreaRestrictionsRec.eNumRestrictionTypes, ByVal lOffset As Long) As HashSet(Of Long)
        Dim colAreas As New HashSet(Of Long)
        If Query("SELECT * FROM " & TableName & " WHERE RestrictType=@p0 AND Offset=@p1", True, eType, lOffset) Then
            Do While Not EOF
                colAreas.Add(LongValue("AreaNo"))
                MoveNext()
            Loop
        End If
        Close()
        Return colAreas
    End Function

    Public Sub InitListView(ByVal lOffset As Long, ByVal objList As CustomControl.RoundedListview, ByVal eType As cSeatingAreaRestrictionsRec.eNumRestrictionTypes)
        cToggleList.Fill(objList, "Allowed", cToggleList.ReadNumbers(New cSeatingAreas, "AreaNo"), ReadAreas(eType, lOffset))
    End Sub

    Public Function DeleteRestriction(ByVal eType As cSeatingAreaRestrictionsRec.eNumRestrictionTypes, ByVal lOffset As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE RestrictType=@p0 AND Offset=@p1", False, eType, lOffset)
    End Function

    ''' <summary>Replaces the item's areas with the ticked ones.</summary>
    Public Function SaveListView(ByVal lOffset As Long, ByVal objList As CustomControl.RoundedListview, ByVal eType As cSeatingAreaRestrictionsRec.eNumRestrictionTypes) As Boolean
        If Not DeleteRestriction(eType, lOffset) Then Return False
        Dim bOK As Boolean = True
        For Each lArea As Long In cToggleList.Ticked(objList)
            AddNew()
            SetFields("RestrictType", eType)
            SetFields("Offset", lOffset)
            SetFields("AreaNo", lArea)
            bOK = Update() AndAlso bOK
        Next
        Close()
        Return bOK
    End Function

    ''' <summary>Whether the item may be used in the seating area; m_szError says why not.</summary>
    Public Function IsAllowed(ByVal eType As cSeatingAreaRestrictionsRec.eNumRestrictionTypes, ByVal lOffset As Long, ByVal lSeatingArea As Long) As cIsAllowedResult
        Dim colAreas As HashSet(Of Long) = ReadAreas(eType, lOffset)
        Dim objRet As New cIsAllowedResult With {.m_bOK = colAreas.Count = 0 OrElse colAreas.Contains(lSeatingArea)}
        If Not objRet.m_bOK Then
            Dim objArea As cSeatingAreasRec = (New cSeatingAreas).FindCache(lSeatingArea)
            objRet.m_szError = cUsrTxt.Txt("Not Allowed In") & " " & If(objArea Is Nothing, CStr(lSeatingArea), objArea.Description)
        End If
        Return objRet
    End Function

End Class
