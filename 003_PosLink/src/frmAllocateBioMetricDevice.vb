''' <summary>
''' Assigns the fingers of one clerk on the biometric reader.
''' </summary>
''' <remarks>
''' One row a finger. Add New puts the reader in enrolment mode, reads the selected finger and saves
''' its template under BioTemplates as clerk-finger-Template.dat (.bin on a V1 reader); Delete marks
''' the selected finger's template to be removed. OK hands the changes to the caller through
''' GetItems, which sends them on and opens the reader for sign-on again.
''' </remarks>
Partial Public Class frmAllocateBioMetricDevice
    Private m_lClerk As Long
    Private m_objDevice As EposDatabase.cExternalDevicesRec
    Private m_iFingers As Integer
    ''' <summary>The changes made, one cAssignment a finger, keyed by the finger number.</summary>
    Private m_hashItems As New Hashtable
    Private WithEvents m_tmrEnrol As New System.Windows.Forms.Timer With {.Interval = 500}
    Private m_lEnrolFinger As Long
    Private m_dtEnrolStarted As Date
    ''' <summary>A reading not complete after this long is given up.</summary>
    Private Const ENROL_TIMEOUT_SECONDS As Integer = 60

    Public Sub New(ByVal lClerk As Long, ByVal objDevice As EposDatabase.cExternalDevicesRec, ByVal iFingers As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_lClerk = lClerk
        m_objDevice = objDevice
        m_iFingers = iFingers

        RoundedListview1.AddCol(1, 1, "XXXXXXXXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Finger"))
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Status"))
        RoundedListview1.ShowHeaders = True
        ' A function set up with no finger count still offers one finger.
        For lFinger As Long = 1 To Math.Max(1, m_iFingers)
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            objItem.SetItem(1, 1, lFinger)
            objItem.SetItem(2, 1, StatusText(lFinger))
            objItem.ItemData = lFinger
            RoundedListview1.AddItem(objItem)
        Next
    End Sub

    ''' <summary>
    ''' The changes made on the form, a cAssignment for each finger assigned or deleted, keyed by
    ''' the finger number.
    ''' </summary>
    Public Function GetItems() As Hashtable
        Return m_hashItems
    End Function

    ''' <summary>
    ''' The finger's template file, named as LoadTemplates reads it: a V2 reader's template is
    ''' encrypted XML (.dat), a V1 reader's the template's own bytes (.bin).
    ''' </summary>
    Private Function TemplateFile(ByVal lFinger As Long) As String
        Return gblOptions.szAppPath & "BioTemplates\" & m_lClerk & "-" & lFinger & "-Template" & If(cBioMetric.Version = cBioMetric.eBioVersion.eV1, ".bin", ".dat")
    End Function

    Private Function StatusText(ByVal lFinger As Long) As String
        If m_hashItems.ContainsKey(lFinger) Then
            If CType(m_hashItems(lFinger), cAssignment).m_eMode = cAssignment.eAllocMode.eAssigned Then
                Return EposDatabase.cUsrTxt.Txt("Assigned")
            End If
            Return EposDatabase.cUsrTxt.Txt("Deleted")
        End If
        If EposDatabase.cUtilities.FileExists(TemplateFile(lFinger)) Then
            Return EposDatabase.cUsrTxt.Txt("Assigned")
        End If
        Return EposDatabase.cUsrTxt.Txt("Not Assigned")
    End Function

    Private Sub ShowStatus(ByVal lFinger As Long)
        For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In RoundedListview1.GetItems()
            If CLng(objItem.ItemData) = lFinger Then
                objItem.SetItem(2, 1, StatusText(lFinger))
            End If
        Next
        RoundedListview1.Invalidate()
    End Sub

    Private Function SelectedFinger() As Long
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem Is Nothing Then Return 0
        Return CLng(objItem.ItemData)
    End Function

    Private Sub SetChange(ByVal lFinger As Long, ByVal eMode As cAssignment.eAllocMode, ByVal szSavedFile As String)
        Dim objAssignment As New cAssignment With {.m_lClerkID = m_lClerk, .m_lFingerID = lFinger, .m_eMode = eMode, .m_szSavedFile = szSavedFile}
        m_hashItems(lFinger) = objAssignment
        ShowStatus(lFinger)
    End Sub

    ''' <summary>
    ''' Starts reading the selected finger; the timer waits for the reader's template. The first
    ''' reading opens the reader in enrolment mode (so the reopen after the form opens it for
    ''' sign-on again); a later one starts the enrolment afresh.
    ''' </summary>
    Private Sub frmAllocateBioMetricDevice_OnAddNewPressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnAddNewPressed
        If m_tmrEnrol.Enabled Then Exit Sub
        Dim lFinger As Long = SelectedFinger()
        If lFinger <= 0 Then
            Title = EposDatabase.cUsrTxt.Txt("Select A Finger")
            Exit Sub
        End If
        Dim objResult As cBioMetric.cBioMetricResult
        If cBioMetric.OpenMode = cBioMetric.eOpenMode.eOpenEnrollment Then
            objResult = cBioMetric.StartReadEnrolment(gblOptions.szAppPath)
        Else
            objResult = cBioMetric.Open(cBioMetric.eOpenMode.eOpenEnrollment, gblOptions.szAppPath, cBioMetric.Version)
        End If
        If objResult.m_bOK Then
            m_lEnrolFinger = lFinger
            m_dtEnrolStarted = Date.Now
            Title = EposDatabase.cUsrTxt.Txt("Place Finger On Reader")
            m_tmrEnrol.Start()
        Else
            Title = objResult.m_szError
        End If
    End Sub

    Private Sub m_tmrEnrol_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrEnrol.Tick
        If cBioMetric.TemplateComplete Then
            m_tmrEnrol.Stop()
            Dim szFile As String = TemplateFile(m_lEnrolFinger)
            EposDatabase.cUtilities.CreateFolder(gblOptions.szAppPath & "BioTemplates")
            If cBioMetric.SaveTemplate(szFile) Then
                SetChange(m_lEnrolFinger, cAssignment.eAllocMode.eAssigned, szFile)
                Title = EposDatabase.cUsrTxt.Txt("Finger Assigned")
            Else
                Title = EposDatabase.cUsrTxt.Txt("Template Not Saved")
            End If
            cBioMetric.ResetTemplate()
        ElseIf Date.Now > m_dtEnrolStarted.AddSeconds(ENROL_TIMEOUT_SECONDS) Then
            m_tmrEnrol.Stop()
            cBioMetric.ResetTemplate()
            Title = EposDatabase.cUsrTxt.Txt("No Finger Read")
        End If
    End Sub

    Private Sub frmAllocateBioMetricDevice_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnDeleteButtonPressed
        If m_tmrEnrol.Enabled Then Exit Sub
        Dim lFinger As Long = SelectedFinger()
        If lFinger > 0 Then
            SetChange(lFinger, cAssignment.eAllocMode.eDeleted, String.Empty)
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        m_tmrEnrol.Stop()
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        m_tmrEnrol.Stop()
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmAllocateBioMetricDevice_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        m_tmrEnrol.Stop()
        m_tmrEnrol.Dispose()
    End Sub
End Class
