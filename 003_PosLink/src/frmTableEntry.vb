''' <summary>
''' Entry of the table or tab number to open. ReturnString holds the number on OK: the one keyed (OK or the keypad's
''' Enter), or one picked from the open tracks of that kind listed beside the keypad. Cancel answers DialogResult.Cancel.
''' </summary>
Partial Public Class frmTableEntry
    Private m_bIsTabSwitch As Boolean
    Private m_objTrans As EposDatabase.cTransaction
    Private m_bSelectedFromTrackMaster As Boolean = False

    Public Sub New(ByVal bIsTabSwitch As Boolean, ByVal objTrans As EposDatabase.cTransaction)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bIsTabSwitch = bIsTabSwitch
        m_objTrans = objTrans

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Dim eButtonTheme As CustomControl.fsButton.Themes = cGlobalOptions.GetOption.DefaultTheme
        Dim bBeepDisabled As Boolean = False
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.OverrideTheme) Then eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
        End If
        KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bBeepDisabled, _
                                          eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)

        ' The tabs or tables open now, by number.
        Dim eType As cTransaction.eTrackType = cTransaction.eTrackType.eTable
        If m_bIsTabSwitch Then
            eType = cTransaction.eTrackType.eTab
            Title = cUsrTxt.Txt("Enter Tab Number")
        End If
        RoundedListview1.AddCol(1, 1, "XXXXXXXX", StringAlignment.Near, cUsrTxt.Txt(If(m_bIsTabSwitch, "Open Tabs", "Open Tables")))
        RoundedListview1.ShowHeaders = True
        RoundedListview1.BeepDisabled = bBeepDisabled
        ' The open tracks as the track lists read them (the master's with this till's own), each number once, in order.
        Dim objTracking As New cTracking
        Dim objResult As cTracking.GetTracksListResult = objTracking.GetTracksList(eType, False, True, True, cLog.eLogType.eSys, gblOptions.objCurrentClerk, gblOptions.cThisECR, m_objTrans, False, gblOptions.szAppPath, -1L)
        objTracking.Disconnect()
        Dim objOffsets As New SortedList
        If objResult.m_arrTracks IsNot Nothing Then
            For Each objTrack As cTrackMasterRec In objResult.m_arrTracks
                If Not objOffsets.ContainsKey(objTrack.m_Offset) Then objOffsets.Add(objTrack.m_Offset, objTrack)
            Next
        End If
        For Each lOffset As Long In objOffsets.Keys
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            objItem.SetItem(1, 1, lOffset)
            RoundedListview1.AddItem(objItem)
        Next
    End Sub

    ''' <summary>
    ''' True when the number was picked from the track master list rather than keyed.
    ''' </summary>
    Public ReadOnly Property SelectedFromTrackMaster() As Boolean
        Get
            Return m_bSelectedFromTrackMaster
        End Get
    End Property

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ResetActivity()
    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub RoundedListview1_ItemClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.ItemClicked
        If e.Item IsNot Nothing Then
            ReturnString = CStr(e.Item.Item(1, 1))
            m_bSelectedFromTrackMaster = True
            CloseForm(DialogResult.OK)
        End If
    End Sub
End Class
