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
    End Sub
End Class
