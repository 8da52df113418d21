''' <summary>
''' Keypad entry of a time, such as a collection time; the preset times are those the caller passes.
''' </summary>
Partial Public Class frmTimeEntry
    Private m_arrPresetTimes As SortedList

    Public Sub New(ByVal szTitle As String, ByVal SwipeType As EposDatabase.cMagCardConfig.eNumCardTypes, _
                   ByVal iMaxEntryLength As Integer, ByVal bShowQtyButton As Boolean, ByVal bSwipeOnly As Boolean, ByVal szSwipeText As String, _
                   ByVal arrPresetTimes As SortedList)
        MyBase.New(szTitle, SwipeType, iMaxEntryLength, bShowQtyButton, bSwipeOnly, szSwipeText)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_arrPresetTimes = arrPresetTimes

        ' Each preset time is a key right of the digits, four to a column, showing its text.
        If m_arrPresetTimes IsNot Nothing AndAlso m_arrPresetTimes.Count > 0 Then
            KeyPadControl1.Cols = 3 + (m_arrPresetTimes.Count + 3) \ 4
            Dim iKey As Integer = 0
            For Each objEntry As DictionaryEntry In m_arrPresetTimes
                Dim objPreset As EposDatabase.cPresetItemsDetail.cPresetItemsDetailRec = CType(objEntry.Value, EposDatabase.cPresetItemsDetail.cPresetItemsDetailRec)
                KeyPadControl1.InitKey(4 + iKey \ 4, 1 + iKey Mod 4, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.Value,
                                       objPreset.ItemText, Nothing, CustomControl.Theme.ImagePosition.Center, False, 1, String.Empty, objPreset)
                iKey += 1
            Next
            AddHandler KeyPadControl1.OnButton, AddressOf PresetKey_OnButton
        End If
    End Sub

    ''' <summary>
    ''' A preset key puts its time (its first value, as HHMM) in the entry in place of what was keyed;
    ''' Enter then takes it as any time keyed.
    ''' </summary>
    Private Sub PresetKey_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs)
        Dim objPreset As EposDatabase.cPresetItemsDetail.cPresetItemsDetailRec = TryCast(e.ItemData, EposDatabase.cPresetItemsDetail.cPresetItemsDetailRec)
        If objPreset Is Nothing Then Exit Sub
        KeyPadControl1.Value = objPreset.ItemValueString1.Replace(":", String.Empty)
        e.Cancel = True
    End Sub
End Class
