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
End Class
