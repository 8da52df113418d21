' Each load runs on its own thread: LoadList asks the terminals for this seating area's parties,
' and ShowList moves itself onto the UI thread before it rebuilds the rows. Each row keeps its
' cWaitingList.cWaitingListRec as ItemData, and the double-click handler reads it back from there.
' Every add, edit or removal that goes ahead ends by calling LoadList, so the list always shows
' what the terminals now hold rather than a local copy.
Imports EposDatabase

''' <summary>
''' Full-screen view of the waiting list of one seating area, hosted in the engine's program panel:
''' the parties every terminal holds for the area (cTracking.GetWaitingList), read on a thread as
''' the form opens. Add New takes a party in frmAddEditWaitingList and keeps it on this terminal; a
''' party double-clicked is edited there and sent to the terminals (UpdateWaitingList), or removed
''' with its Delete (RemoveWaitingList).
''' </summary>
Partial Public Class frmWaitingList
    Private m_objCurrentClerk As EposDatabase.cClerkRec
    Private m_iSeatingArea As Integer
    Private m_iPageType As Integer

    ''' <summary>
    ''' Lets ShowList call itself again through Invoke when the list arrives on the worker thread.
    ''' </summary>
    Private Delegate Sub DelegateShowList(ByVal objResult As cTracking.cGetWaitingListResult)

    Public Sub New(ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal iSeatingArea As Integer, ByVal iPageType As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()

        m_objCurrentClerk = objCurrentClerk
        m_iSeatingArea = iSeatingArea
        m_iPageType = iPageType

        ' The columns are in the order ShowList fills them, SetItem 1 to 6.
        RoundedListview1.AddCol(1, 1, "XX:XX", StringAlignment.Near, cUsrTxt.Txt("Added"))
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Name"))
        RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Phone No"))
        RoundedListview1.AddCol(4, 1, "XXXXXX", StringAlignment.Near, cUsrTxt.Txt("Covers"))
        RoundedListview1.AddCol(5, 1, "XXXXXX", StringAlignment.Near, cUsrTxt.Txt("Table"))
        RoundedListview1.AddCol(6, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Notes"))
        RoundedListview1.ShowHeaders = True
        WantAddNewButton = True
        LoadList()
    End Sub

    Private Sub LoadList()
        ' GetWaitingList runs on the new thread, so the form can open without waiting for every
        ' terminal to answer.
        Dim objThread As New Threading.Thread(Sub() ShowList(New cTracking().GetWaitingList(m_iSeatingArea, gblOptions.cThisECR)))
        objThread.Name = "frmWaitingList.LoadList"
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    ''' <summary>Lists the parties the terminals answered with; a terminal's error shows as the prompt.</summary>
    Private Sub ShowList(ByVal objResult As cTracking.cGetWaitingListResult)
        ' ShowList is called from the worker thread, so it passes itself to the UI thread. If that
        ' Invoke fails, for example because the form's handle is gone, the failure is ignored and
        ' the list stays as it was.
        If InvokeRequired Then
            Try
                Invoke(New DelegateShowList(AddressOf ShowList), objResult)
            Catch
            End Try
            Exit Sub
        End If
        ' Cleared first so that a reload replaces the rows instead of adding to them.
        RoundedListview1.ClearItems()
        ' The overall error is set first, and any terminal that reports its own error replaces it.
        ' For example, if tills 1 and 3 both fail, the prompt shows till 3's error.
        Prompt = If(objResult.m_bError, objResult.m_szError, String.Empty)
        If objResult.m_arrRecords IsNot Nothing Then
            For Each objTill As EposComms.cTCPClient2.cWaitingListTillRec In objResult.m_arrRecords
                ' A till that sent no records is skipped, but its error has still been shown.
                If objTill Is Nothing Then Continue For
                If objTill.m_bError Then Prompt = objTill.m_szError
                If objTill.m_arrRecords Is Nothing Then Continue For
                For Each objRec As cWaitingList.cWaitingListRec In objTill.m_arrRecords
                    Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                    ' The record is kept on the row so that a double-click can edit or remove that
                    ' same party.
                    objItem.ItemData = objRec
                    objItem.SetItem(1, 1, cUtilities.FormatTime(objRec.m_dtAdded, False))
                    objItem.SetItem(2, 1, objRec.m_szCustomerName)
                    objItem.SetItem(3, 1, objRec.m_szPhoneNo)
                    objItem.SetItem(4, 1, CStr(objRec.m_iCovers))
                    objItem.SetItem(5, 1, CStr(objRec.m_lTableNo))
                    objItem.SetItem(6, 1, objRec.m_szNotes)
                    RoundedListview1.AddItem(objItem)
                Next
            Next
        End If
        RoundedListview1.SafeInvalidate()
    End Sub

    Private Sub frmWaitingList_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        Dim objForm As New frmAddEditWaitingList(Nothing)
        objForm.ShowDialog(Me)
        If objForm.DialogResult = DialogResult.OK Then
            Dim objRec As cWaitingList.cWaitingListRec = objForm.WaitingListRec
            ' Each new party gets a fresh GUID and this form's seating area before it is saved.
            objRec.m_szGUID = Guid.NewGuid().ToString()
            objRec.m_iAreaNo = m_iSeatingArea
            objRec.SaveWithGUID()
            LoadList()
        End If
        ' Disposed only after WaitingListRec has been read from it.
        objForm.Dispose()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        ' A row whose ItemData is not a waiting-list record is ignored.
        Dim objRec As cWaitingList.cWaitingListRec = TryCast(e.Item.ItemData, cWaitingList.cWaitingListRec)
        If objRec Is Nothing Then Exit Sub
        Dim objForm As New frmAddEditWaitingList(objRec)
        objForm.ShowDialog(Me)
        ' The result is read before Dispose, because the form is not used after that.
        Dim eResult As DialogResult = objForm.DialogResult
        objForm.Dispose()
        Dim objSend As EposComms.cTCPClient2.cRemoveWaitingListResult = Nothing
        ' OK sends the edit and Abort sends the removal. Both return the same result type, so
        ' objSend covers either case.
        If eResult = DialogResult.OK Then objSend = New cTracking().UpdateWaitingList(objRec, gblOptions.cThisECR)
        If eResult = DialogResult.Abort Then objSend = New cTracking().RemoveWaitingList(objRec, gblOptions.cThisECR)
        ' Any other result, such as Cancel, sends nothing and does not reload the list.
        If objSend Is Nothing Then Exit Sub
        If objSend.m_bError Then Prompt = objSend.m_szError
        LoadList()
    End Sub

    Private Sub frmWaitingList_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
        Close()
    End Sub
End Class
