''' <summary>The reports of each batch report, in ReportSeq order.</summary>
Public Class cBatchReportsDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("BatchReportsDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramBatchReports, .Description = "Batch Report Lines", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        ' Rows hang off the batch report's number, registered as a linked item of the same program
        ' that cBatchReportsHead uses.
        m_szOffsetField = "ReportNo"
    End Sub

    ''' <summary>
    ''' eCustomOperator has only the None member, so after the empty entry the combo offers just
    ''' that one.
    ''' </summary>
    Public Sub initCustomOperatorCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cBatchReportsDetRec.eCustomOperator))
    End Sub

End Class
