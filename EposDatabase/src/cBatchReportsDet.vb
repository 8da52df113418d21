''' <summary>The reports of each batch report, in ReportSeq order.</summary>
Public Class cBatchReportsDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("BatchReportsDet")
    End Sub

    Public Sub initCustomOperatorCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cBatchReportsDetRec.eCustomOperator))
    End Sub

End Class
