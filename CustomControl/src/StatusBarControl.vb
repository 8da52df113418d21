Public Class StatusBarControl
    Inherits UserControl
    Public Enum eStatusTypes
        ePrinterError
        eAll
        eSignOn
        eNoComms
        eSystemTime
        eConnectionStatus
        eConnectionInfo
        eLeftCustomable
        eRightCustomable
        eLeftCustomable2
        eCashManagement
        eBatteryStatus
        eSmallLogo
        eGprsStatus
        eValueString1
        eNoCommsImage
        eAirTime
        eConnectionType
        eCurrentOperator
        eWIFI
        eBattery
        NormalText
        eInternetComms
        eCommsImage
        eFullScreenCommsImage
        ePalmSearch
        ePrinter1
        ePrinter2
        eUSBAlert
        ePrinter3
        eLogo
        eIPAddress
        stMode
        stNumTrans
        stClerk
        stTable
        stFloatTotal
        stTransCount
        stCovers
        stSpare
        stBatteryPercentText
        stBatteryLevel
        stDate
        stTime
        stPrinterStatus
        stShift
        stTerminal
        stDrawer
    End Enum

    Public Class StatusBarControlEventArgs
        Inherits EventArgs
        Public Property Item As StatusBarControlItem
    End Class

    Public Event LongPaneClick(ByVal sender As Object, ByVal e As StatusBarControlEventArgs)

    Public Property BackPaneColor1 As Color
    Public Property BackPaneColor2 As Color
    Public Property BeepDisabled As Object
    Public Property ShortDate As Boolean
    Public Property StatusTheme As Object
    Public Property WinDblBuffer As Boolean
    Private m_objItems As New Dictionary(Of eStatusTypes, StatusBarControlItem)

    Public Sub AddItem(ByVal eType As eStatusTypes, ByVal objItem As StatusBarControlItem)
        objItem.StatusType = eType
        m_objItems(eType) = objItem
        SafeInvalidate()
    End Sub

    Public Function HasItem(ByVal eType As eStatusTypes) As Boolean
        Return m_objItems.ContainsKey(eType)
    End Function

    ''' <summary>The pane of the given type, or Nothing when the bar has none.</summary>
    Public Function Item(ByVal eType As eStatusTypes) As StatusBarControlItem
        Dim objItem As StatusBarControlItem = Nothing
        m_objItems.TryGetValue(eType, objItem)
        Return objItem
    End Function

    Public Sub SetPosition(ByVal eType As eStatusTypes, ByVal iPosition As Integer)
        If HasItem(eType) Then m_objItems(eType).Position = iPosition : SafeInvalidate()
    End Sub

    Public Sub SetItemWidth(ByVal eType As eStatusTypes, ByVal iWidth As Integer)
        If HasItem(eType) Then m_objItems(eType).Width = iWidth : SafeInvalidate()
    End Sub

    Public Sub SetPaneText(ByVal eType As eStatusTypes, ByVal szText As String)
        If HasItem(eType) Then m_objItems(eType).Text = szText : SafeInvalidate()
    End Sub

    Public Sub SetAltPaneText(ByVal eType As eStatusTypes, ByVal szText As String)
        If HasItem(eType) Then m_objItems(eType).AltText = szText : SafeInvalidate()
    End Sub

    Public Sub SetPaneBitMap(ByVal eType As eStatusTypes, ByVal objImage As Image)
        If HasItem(eType) Then m_objItems(eType).Image = objImage : SafeInvalidate()
    End Sub

    Public Sub SetFlashImage(ByVal eType As eStatusTypes, ByVal bFlash As Boolean)
        If HasItem(eType) Then m_objItems(eType).FlashImage = bFlash : SafeInvalidate()
    End Sub

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub
End Class
