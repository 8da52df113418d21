''' <summary>
''' The price levels an item may not be used at (PriceLevelRestrictions table: RestrictType,
''' Offset the item, PriceLevel). The item's editor ticks them in a list of the price levels;
''' the reverse lists are for a price level's own editor, where the item is another price level.
''' </summary>
Public Class cPriceLevelRestrictions
    Inherits cRecordset

    Private Const TICK_TEXT As String = "Prohibited"

    Public Sub New()
        MyBase.New("PriceLevelRestrictions")
    End Sub

    ''' <summary>The numbers in szReturn of the rows of that kind whose szMatch column is lValue.</summary>
    Private Function ReadColumn(ByVal eType As cPriceLevelRestrictionsRec.eNumRestrictionTypes, ByVal szMatch As String, ByVal lValue As Long, ByVal szReturn As String) As HashSet(Of Long)
        Dim colValues As New HashSet(Of Long)
        If Query("SELECT * FROM " & TableName & " WHERE RestrictType=@p0 AND " & szMatch & "=@p1", True, eType, lValue) Then
            Do While Not EOF
                colValues.Add(LongValue(szReturn))
                MoveNext()
            Loop
        End If
        Close()
        Return colValues
    End Function

    ''' <summary>Replaces the rows of that kind whose szMatch column is lValue with one a ticked level (in szOther).</summary>
    Private Function WriteColumn(ByVal eType As cPriceLevelRestrictionsRec.eNumRestrictionTypes, ByVal szMatch As String, ByVal lValue As Long, ByVal szOther As String, ByVal objList As CustomControl.RoundedListview) As Boolean
        If Not Query("DELETE FROM " & TableName & " WHERE RestrictType=@p0 AND " & szMatch & "=@p1", False, eType, lValue) Then Return False
        Dim bOK As Boolean = True
        For Each lLevel As Long In cToggleList.Ticked(objList)
            AddNew()
            SetFields("RestrictType", eType)
            SetFields(szMatch, lValue)
            SetFields(szOther, lLevel)
            bOK = Update() AndAlso bOK
        Next
        Close()
        Return bOK
    End Function

    ''' <summary>Lists the price levels, ticking those the item may not be used at.</summary>
    Public Sub LoadList(ByVal eType As cPriceLevelRestrictionsRec.eNumRestrictionTypes, ByVal lOffset As Long, ByVal objList As CustomControl.RoundedListview)
        cToggleList.Fill(objList, TICK_TEXT, cToggleList.ReadNumbers(New cPricelevels, "PriceLevelNo"), ReadColumn(eType, "Offset", lOffset, "PriceLevel"))
    End Sub

    Public Function SaveList(ByVal eType As cPriceLevelRestrictionsRec.eNumRestrictionTypes, ByVal lOffset As Long, ByVal objList As CustomControl.RoundedListview) As Boolean
        Return WriteColumn(eType, "Offset", lOffset, "PriceLevel", objList)
    End Function

    ''' <summary>Lists the price levels, ticking those whose rows name lPriceLevel as the level they may not be used at.</summary>
    Public Sub LoadListReverse(ByVal eType As cPriceLevelRestrictionsRec.eNumRestrictionTypes, ByVal lPriceLevel As Long, ByVal objList As CustomControl.RoundedListview)
        cToggleList.Fill(objList, TICK_TEXT, cToggleList.ReadNumbers(New cPricelevels, "PriceLevelNo"), ReadColumn(eType, "PriceLevel", lPriceLevel, "Offset"))
    End Sub

    Public Function SaveListReverse(ByVal eType As cPriceLevelRestrictionsRec.eNumRestrictionTypes, ByVal lPriceLevel As Long, ByVal objList As CustomControl.RoundedListview) As Boolean
        Return WriteColumn(eType, "PriceLevel", lPriceLevel, "Offset", objList)
    End Function

    ''' <summary>Drops a deleted price level's rows of that kind, on either side.</summary>
    Public Function DeleteForPriceLevel(ByVal eType As cPriceLevelRestrictionsRec.eNumRestrictionTypes, ByVal lPriceLevel As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE RestrictType=@p0 AND (PriceLevel=@p1 OR Offset=@p1)", False, eType, lPriceLevel)
    End Function

End Class
