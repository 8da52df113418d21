''' <summary>The deposit return charges (DRSValues table: a rate a unit, by its Offset, that a PLU names).</summary>
Public Class cDRSValues
    Inherits cRecordset

    Public Sub New()
        MyBase.New("DRSValues")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramDRSValues, .Description = "DRS Values", .SetupForm = "frmDRSValues", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>The rate of the charge at lOffset, 0 when there is none.</summary>
    Public Function GetRate(ByVal lOffset As Long) As Decimal
        Dim dRate As Decimal = 0
        If lOffset > 0 AndAlso Query("SELECT Rate FROM " & TableName & " WHERE Offset=@p0", True, lOffset) AndAlso Not EOF Then dRate = CDec(DoubleValue("Rate"))
        Close()
        Return dRate
    End Function

End Class
