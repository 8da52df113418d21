''' <summary>
''' Journal search dialog: three checkboxes each switch a pair of from/to controls (dates, times,
''' clerks) on or off, the constructor fills both clerk lists and starts with every filter off, and
''' pressing OK closes it with an OK result.
''' </summary>
Public Class frmJournalQuery

    Private Sub chkSearchDates_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSearchDates.CheckedChanged
        dtFromDate.Enabled = chkSearchDates.Checked
        dtToDate.Enabled = chkSearchDates.Checked
    End Sub

    Private Sub chkSearchTimes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSearchTimes.CheckedChanged
        dtFromTime.Enabled = chkSearchTimes.Checked
        dtToTime.Enabled = chkSearchTimes.Checked
    End Sub

    Private Sub chkSearchClerks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSearchClerks.CheckedChanged
        comFromClerk.Enabled = chkSearchClerks.Checked
        comToClerk.Enabled = chkSearchClerks.Checked
    End Sub

    ''' <summary>
    ''' Only year, month and day are compared, so 09:00 and 17:30 on the same day match.
    ''' </summary>
    Private Function DatesMatch(ByVal dtDate1 As DateTime, ByVal dtDate2 As DateTime) As Boolean
        If (dtDate1.Year = dtDate2.Year AndAlso dtDate1.Month = dtDate2.Month AndAlso dtDate1.Day = dtDate2.Day) Then
            DatesMatch = True
        Else
            DatesMatch = False
        End If
    End Function

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        Dim clsClerk As New EposDatabase.cClerk
        clsClerk.InitCombo(comToClerk, "")
        clsClerk.InitCombo(comFromClerk, "")

        'set defaults
        dtFromDate.Value = Now()
        dtToDate.Value = Now()
        ' The default time window is the last hour, ending now.
        dtFromTime.Value = DateTime.Now.AddHours(-1)
        dtToTime.Value = Now()
        comToClerk.SelectedItemData = 0
        comFromClerk.SelectedItemData = 0
        chkSearchDates.Checked = False
        chkSearchTimes.Checked = False
        chkSearchClerks.Checked = False

        ' Enabled is set directly because assigning an unchanged Checked value raises no
        ' CheckedChanged event, so the handlers may not have run.
        dtFromDate.Enabled = chkSearchDates.Checked
        dtToDate.Enabled = chkSearchDates.Checked
        dtFromTime.Enabled = chkSearchTimes.Checked
        dtToTime.Enabled = chkSearchTimes.Checked
        comFromClerk.Enabled = chkSearchClerks.Checked
        comToClerk.Enabled = chkSearchClerks.Checked

    End Sub


    Private Sub frmJournalQuery_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' The caller reads the OK result to know the search was confirmed.
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub
End Class
