''' <summary>The lines of the preset lists (PresetItemsDetail table: PresetType, LineNum, ItemText, ItemValue1, ItemValue2) and their cache.</summary>
Public Class cPresetItemsDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PresetItemsDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPresetItems, .Description = "Preset Item Lines", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PresetType"
    End Sub

    ''' <summary>A line of a preset list: its text and up to two values.</summary>
    Public Class cPresetItemsDetailRec

        Public m_iLineNum As Integer
        Public m_ePresetType As cPresetItemsHead.eNumType
        Public Property ItemText As String = String.Empty
        Public Property ItemValueString1 As String = String.Empty
        Public Property ItemValueString2 As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_ePresetType = CType(objRs.IntValue("PresetType"), cPresetItemsHead.eNumType)
            m_iLineNum = objRs.IntValue("LineNum")
            ItemText = objRs.StringValue("ItemText")
            ItemValueString1 = objRs.StringValue("ItemValue1")
            ItemValueString2 = objRs.StringValue("ItemValue2")
        End Sub

        Public ReadOnly Property ItemValueInt1 As Integer
            Get
                Return CInt(Val(ItemValueString1))
            End Get
        End Property

        Public ReadOnly Property ItemValueLong2 As Long
            Get
                Return CLng(Val(ItemValueString2))
            End Get
        End Property

        ''' <summary>Adds the line to its list (the screen deletes the list's lines before it writes them again).</summary>
        Public Function UpdateRec() As Boolean
            Dim objRs As New cPresetItemsDetail
            objRs.AddNew()
            objRs.SetFields("PresetType", CInt(m_ePresetType))
            objRs.SetFields("LineNum", m_iLineNum)
            objRs.SetFields("ItemText", ItemText)
            objRs.SetFields("ItemValue1", ItemValueString1)
            objRs.SetFields("ItemValue2", ItemValueString2)
            Dim bOK As Boolean = objRs.Update()
            objRs.Close()
            Return bOK
        End Function

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPresetItemsDetailRec)(Function() New cPresetItemsDetail, Function(objRec) CInt(objRec.m_ePresetType) & ":" & objRec.m_iLineNum, Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>Line lLineNum of a preset list, or Nothing.</summary>
    Public Function FindCache(ByVal eType As cPresetItemsHead.eNumType, ByVal lLineNum As Long) As cPresetItemsDetailRec
        Return m_objCache.Find(CInt(eType) & ":" & lLineNum)
    End Function

    ''' <summary>The lines of a preset list by line number.</summary>
    Public Function GetCacheArray(ByVal eType As cPresetItemsHead.eNumType) As SortedList
        Dim colLines As New SortedList
        For Each objRec As cPresetItemsDetailRec In m_objCache.Items.Values
            If objRec.m_ePresetType = eType Then colLines(objRec.m_iLineNum) = objRec
        Next
        Return colLines
    End Function

End Class
