''' <summary>The batch reports: a report number, description and how the report is run and shown; its reports are in cBatchReportsDet.</summary>
Public Class cBatchReportsHead
    Inherits cRecordset

    Public Enum eNumViewTypes
        CashDec
        CURRENT_only
        eEMailed
        ePrint
        POS_VIEW
        PRINT_AND_CURRENT_SAVE_ACCOUNTING
        PRINT_ONLY
        Screen
    End Enum

    Public Sub New()
        MyBase.New("BatchReportsHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramBatchReports, .Description = "Batch Reports", .SetupForm = "frmBatchReports", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "ReportNo"
    End Sub

    ''' <summary>Reads each batch report in number order and hands it to addItem with its number and description.</summary>
    Private Sub ForEachReport(ByVal addItem As Action(Of Long, String))
        Dim objRs As New cBatchReportsHead
        objRs.OrderBy = "ReportNo"
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                addItem(objRs.LongValue("ReportNo"), objRs.StringValue("Description"))
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
    End Sub

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ForEachReport(Sub(lNo, szText) AddComboItem(objCombo.Items, szText, lNo))
    End Sub

    ''' <summary>Lists the batch reports (number, description) in a ListView or ListBoxEx.</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        ForEachReport(Sub(lNo, szText) AddListItem(objList, lNo, szText))
    End Sub

End Class
