''' <summary>
''' Dialog for adding a waiting-list party or editing an existing one. The constructor either loads
''' the given record into the controls and offers Delete, or creates a blank record and turns Delete
''' off. Only OK writes the control values into the held record, which callers read through
''' WaitingListRec. Cancel closes with Cancel, and Delete closes with Abort, so the caller decides
''' what to do from the dialog result.
''' </summary>
Public Class frmAddEditWaitingList
    ''' <summary>
    ''' Set in the constructor and never Nothing after it, because a blank record is created when
    ''' none is passed.
    ''' </summary>
    Private m_objRec As EposDatabase.cWaitingList.cWaitingListRec = Nothing

    ''' <summary>The party edited, or the new one added, with the values taken on OK.</summary>
    Public ReadOnly Property WaitingListRec As EposDatabase.cWaitingList.cWaitingListRec
        Get
            Return m_objRec
        End Get
    End Property

    Public Sub New(ByVal objRec As EposDatabase.cWaitingList.cWaitingListRec)

        ' This call is required by the designer.
        InitializeComponent()
        Me.SetControlFonts()
        m_objRec = objRec
        Dim objPaager As New EposDatabase.cPagers
        objPaager.InitCombo(comPager, "")
        txtPhoneNo.ClearIsBackSpace = True
        ' A record passed in means edit mode, so its values are shown and deletion is allowed.
        If m_objRec IsNot Nothing Then
            txtCustomerName.Text = m_objRec.m_szCustomerName
            txtPhoneNo.Text = m_objRec.m_szPhoneNo
            txtCovers.Text = m_objRec.m_iCovers
            txtNotes.Text = m_objRec.m_szNotes
            txtTableNo.Text = m_objRec.m_lTableNo
            comPager.SelectedItemData = m_objRec.m_lPagerID
            WantDeleteButton = True
        Else
            m_objRec = New EposDatabase.cWaitingList.cWaitingListRec
            WantDeleteButton = False
        End If

    End Sub


    Private Sub frmAddEditWaitingList_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ' The record keeps its earlier values, since only the OK handler writes to it.
        Me.CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmAddEditWaitingList_OnDeleteButtonPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeleteButtonPressed
        ' The form deletes nothing itself and only reports Abort to the caller.
        Me.CloseForm(DialogResult.Abort)
    End Sub

    ''' <summary>
    ''' Every field is overwritten, including unchanged ones; covers and table number come from
    ''' IntValue and LongValue rather than Text.
    ''' </summary>
    Private Sub frmAddEditWaitingList_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        m_objRec.m_szCustomerName = txtCustomerName.Text
        m_objRec.m_szPhoneNo = txtPhoneNo.Text
        m_objRec.m_iCovers = txtCovers.IntValue
        m_objRec.m_szNotes = txtNotes.Text
        m_objRec.m_lTableNo = txtTableNo.LongValue
        m_objRec.m_lPagerID = comPager.SelectedItemData
        Me.CloseForm(DialogResult.OK)
    End Sub

    Private Sub LabelEx7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelEx7.Click

    End Sub

    Private Sub LabelEx5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelEx5.Click

    End Sub

    Private Sub txtTableNo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTableNo.Load

    End Sub

    Private Sub LabelEx6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelEx6.Click

    End Sub

    Private Sub txtNotes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNotes.Load

    End Sub

    Private Sub txtPhoneNo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPhoneNo.Load

    End Sub
End Class
