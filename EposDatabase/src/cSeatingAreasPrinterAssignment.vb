''' <summary>The seating areas' own kitchen printer and video mappings (SeatingAreasPrinterAssignment table: a row an area) and their cache.</summary>
Public Class cSeatingAreasPrinterAssignment
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cSeatingAreasPrinterAssignMentRec)(Function() New cSeatingAreasPrinterAssignment, Function(objRec) objRec.m_lAreaNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("SeatingAreasPrinterAssignment")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.OP_EDIT_REDIRECT, .Description = "Seating Area Printer Redirect", .SetupForm = "frmSeatingAreasPrinterAssignment", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Status_SeatingAreaRedirect, .Description = "Seating Area Printer Redirect", .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "AreaNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lAreaNo As Long) As cSeatingAreasPrinterAssignMentRec
        Return m_objCache.Find(lAreaNo)
    End Function

    ''' <summary>The mapping of the first area (by number) whose bill divider divides the bill number, or Nothing.</summary>
    Public Function FindWithBillNo(ByVal lBillNo As Long) As cSeatingAreasPrinterAssignMentRec
        For Each objRec As cSeatingAreasPrinterAssignMentRec In m_objCache.Items.Values
            If objRec.m_iUseIfBillDivide > 0 AndAlso lBillNo Mod objRec.m_iUseIfBillDivide = 0 Then Return objRec
        Next
        Return Nothing
    End Function

End Class
