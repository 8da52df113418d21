''' <summary>
''' Chooses programs to print and fills the report viewer passed in; OK prints what it holds.
''' </summary>
Partial Public Class frmPrintProgram
    Private m_objReportViewer As CustomControl.ReportView

    Public Sub New(ByVal objReportViewer As CustomControl.ReportView)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objReportViewer = objReportViewer

        ' The programs are listed as the program list lists them: number and description.
        lstPrograms.AddCol(1, 1, 90, StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Num"))
        lstPrograms.AddCol(2, 1, 600, StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Description"))
        lstPrograms.ItemPadding = 10
        Dim htProgs As New SortedList
        For Each eType As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(eType), EposDatabase.cRecordset).AddProgItem(htProgs, False, 0)
        Next
        For Each objEntry As DictionaryEntry In htProgs
            lstPrograms.AddItem(CType(objEntry.Value, CustomControl.RoundedListview.RoundedListViewItem))
        Next
    End Sub

    Private Sub lstPrograms_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstPrograms.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub lstPrograms_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstPrograms.OnItemDoubleClicked
        PrintProgram(e.Item)
    End Sub

    Private Sub lstPrograms_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstPrograms.OnOkPressed
        PrintProgram(lstPrograms.SelectedItem)
    End Sub

    ''' <summary>
    ''' Puts the chosen program on the report viewer, a heading then a line a row (its description,
    ''' then its number), and closes with OK. No choice leaves it open.
    ''' </summary>
    Private Sub PrintProgram(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        If objItem Is Nothing Then Exit Sub
        Dim objInfo As EposDatabase.cRecordset.cProgInfo = CType(objItem.ItemData, EposDatabase.cRecordset.cProgInfo)
        For Each eType As Type In gblOptions.arrDataBaseTypes
            Dim objRecordSet As EposDatabase.cRecordset = CType(Activator.CreateInstance(eType), EposDatabase.cRecordset)
            Dim htProgs As New SortedList
            objRecordSet.AddProgItem(htProgs, False, 0)
            If htProgs.ContainsKey(CInt(objInfo.ProgramNo)) Then
                Using objRows As New CustomControl.RoundedListview
                    objRecordSet.InitProgramView(objRows, objInfo.ProgramNo, String.Empty, String.Empty, gblOptions.szAppPath)
                    m_objReportViewer.AddHeading(objInfo.Description, String.Empty)
                    For Each objRow As CustomControl.RoundedListview.RoundedListViewItem In objRows.Items
                        m_objReportViewer.AddLine({CStr(objRow.Item(2, 1)), CStr(objRow.Item(1, 1))}, CustomControl.ReportViewLine.enumPrinterLineTypes.ReportDescriptionThenValue)
                    Next
                End Using
                Exit For
            End If
        Next
        CloseForm(DialogResult.OK)
    End Sub
End Class
