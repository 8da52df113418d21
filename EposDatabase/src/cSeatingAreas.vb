''' <summary>The seating areas (SeatingAreas table) and their cache.</summary>
Public Class cSeatingAreas
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cSeatingAreasRec)(Function() New cSeatingAreas, Function(objRec) objRec.AreaNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("SeatingAreas")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramSeatingAreas, .Description = "Seating Areas", .SetupForm = "frmSeatingAreas", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "AreaNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>How many seating areas there are.</summary>
    Public Shared Function CacheCount() As Integer
        Return m_objCache.Items.Count
    End Function

    Public Function FindCache(ByVal lAreaNo As Long) As cSeatingAreasRec
        Return m_objCache.Find(lAreaNo)
    End Function

    ''' <summary>Lists the seating areas (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cSeatingAreasRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.AreaNo)
        Next
    End Sub

    ''' <summary>Lists when an area's transactions print a receipt.</summary>
    Public Sub InitTransactionPrintType(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cSeatingAreasRec.eTransactionReceiptPrint))
    End Sub

    ''' <summary>Names the bits of Flags1 (iFlagNo 1: printing) or Flags2 (2: prompts and orders).</summary>
    Public Sub InitFlagDescriptions(ByVal objFlags As CustomControl.FlagsControl, ByVal iFlagNo As Integer)
        If iFlagNo = 1 Then
            SetFlagTexts(objFlags, New String() {"Print In Red", "Print Double Height", "Dont Print On KP", "Dont Print On Receipt", "Dont Send To KPs On Store"})
        Else
            SetFlagTexts(objFlags, New String() {"Prompt For Name", "Prompt For Phone", "Prompt For Collection Time", "Prompt For Loyalty Card", "Allocate Order Number", "Send To Tab", "Prohibit Track Transfer", "Adjust Previous Areas"})
        End If
    End Sub

End Class
