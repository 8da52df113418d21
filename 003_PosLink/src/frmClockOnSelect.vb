' Lists the time-attendance records of clerks who are clocked on, with clerk number, description,
' job, date and time on. The constructor's bAllowOpen flag picks the mode. In clock-off mode, OK
' on a selected row asks for confirmation, clocks that clerk off at the current time, removes the
' row and can print a confirmation. Otherwise OK simply closes the form with an OK result. Each
' row carries its record in ItemData so the OK handler can recover it. The list is filled once on
' Load and after that rows are only removed.
Imports EposDatabase
Public Class frmClockOnSelect
    Private m_bAllowOpen As Boolean = False
    Private m_bPrintConfirmation As Boolean = False

    Private Sub frmIRCTrackSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RoundedListview1.AddCol(1, 1, "XXXX", StringAlignment.Near, "Clerk")
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
        RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXXXX", StringAlignment.Near, "Job Code")
        RoundedListview1.AddCol(4, 1, "XX/XX/XXXX", StringAlignment.Near, "Date On")
        RoundedListview1.AddCol(5, 1, "XXX:XXX", StringAlignment.Near, "Time On")
        RoundedListview1.ShowHeaders = True
        RoundedListview1.NoRecordsText = "No Records Clocked On"

        ' cThisECR can be Nothing, so the beep flag is read only when a terminal record is
        ' present; otherwise the list keeps its own setting.
        If gblOptions.cThisECR IsNot Nothing Then
            Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eBeepDisabled)
        End If
        Me.RoundedListview1.ItemPadding = 10

        Dim objList As Collection = Nothing

        ' Only records with the clocked-on status are fetched; a Nothing result adds no rows.
        objList = cClockingOnOff.GetTARecords(EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn)
        If (objList IsNot Nothing) Then
            Dim objRec As EposDatabase.cTimeAttendanceRec
            Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
            ' Clerk descriptions and job reasons are looked up through FindCache for each row.
            Dim objClerkData As New EposDatabase.cClerk
            Dim objReasons As New EposDatabase.cReasonCodes
            Dim objRes As EposDatabase.cReasonCodesRec
            Dim objClerk As EposDatabase.cClerkRec

            For Each objRec In objList
                ' Records whose database ID is zero or negative are skipped.
                If (objRec.m_lDataBaseID > 0) Then
                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, objRec.m_lClerkID)

                    ' If the clerk is not found, the description column is left unset.
                    objClerk = objClerkData.FindCache(objRec.m_lClerkID)
                    If (objClerk IsNot Nothing) Then
                        objItem.SetItem(2, 1, objClerk.Description)
                    End If

                    ' A job code of zero or less shows "No Job Specified", while a positive code
                    ' with no matching reason leaves the column blank.
                    If (objRec.m_lJobCode > 0) Then
                        objRes = objReasons.FindCache(cReasonCodes.eReasonCodes.eTAJobTypeReasons, objRec.m_lJobCode)
                        If (objRes IsNot Nothing) Then
                            objItem.SetItem(3, 1, objRes.Description)
                        End If
                    Else
                        objItem.SetItem(3, 1, "No Job Specified")
                    End If
                    objItem.SetItem(4, 1, cUtilities.FormatDateString(objRec.m_dtTimeOn, False, "/"))
                    ' The time is shown in 24-hour form with two-digit parts, for example 9:05
                    ' becomes "09:05".
                    objItem.SetItem(5, 1, objRec.m_dtTimeOn.Hour.ToString.PadLeft(2, "0") & ":" & objRec.m_dtTimeOn.Minute.ToString.PadLeft(2, "0"))
                    ' The record is stored on the row so the OK handler can read it back from the
                    ' selected item.
                    objItem.ItemData = objRec
                    RoundedListview1.AddItem(objItem)
                End If
            Next
        End If

        RoundedListview1.SizeToCols(2)
    End Sub

   
    ''' <summary>
    ''' bAllowOpen sets both the title and whether OK clocks clerks off; bPrintConfirmation is used
    ''' only in that clock-off path.
    ''' </summary>
    Public Sub New(ByVal bAllowOpen As Boolean, ByVal bPrintConfirmation As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        m_bAllowOpen = bAllowOpen
        m_bPrintConfirmation = bPrintConfirmation

        If (m_bAllowOpen) Then
            Me.Title = EposDatabase.cUsrTxt.Txt("Select Clerk")
        Else
            Me.Title = EposDatabase.cUsrTxt.Txt("Clocked On Clerks")
        End If
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        ' In clock-off mode the form stays open after each clock-off, so several clerks can be
        ' clocked off in turn and Cancel closes it.
        If (m_bAllowOpen) Then
            Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem
            If (objItem IsNot Nothing) Then
                Dim objTARec As EposDatabase.cTimeAttendanceRec = objItem.ItemData
                If (objTARec IsNot Nothing) Then

                    ' The prompt identifies the clerk by number, not by description.
                    Dim objMsgBox As New frmMsgBox("Clock Off Clerk", "Do You Want To Clock Off Clerk " & objTARec.m_lClerkID)
                    objMsgBox.initOKCancel()
                    objMsgBox.ShowDialog()
                    Dim objRes As eButtonSelected = objMsgBox.ButtonSelected
                    ' ButtonSelected is read into objRes before the box is disposed.
                    objMsgBox.Dispose()
                    If (objRes = PosLink.frmPopupBase.eButtonSelected.eButton1) Then
                        Dim objReply As cClockingOnOff.cClockOnResult
                        ' The clock-off time comes from the current local date, hour and minute;
                        ' seconds are not passed.
                        objReply = cClockingOnOff.TALogoffByID(objTARec, Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute)
                        ' The row is removed and the confirmation printed only on ResultOK. Any other
                        ' return code leaves the row listed.
                        If (objReply.ReturnCode = cClockingOnOff.cClockOnResult.eNumRetCode.ResultOK) Then
                            Me.RoundedListview1.RemoveItem(objItem)
                            If (m_bPrintConfirmation) Then
                                cPrinting.PrintTAData(objTARec, gblOptions.cThisECR, gblOptions.objCurrentClerk)
                            End If
                        End If

                    End If
                End If
            End If
        Else
            ' Outside clock-off mode, OK closes the form whether or not a row is selected.
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub
End Class
