Partial Public Class frmBase

    ''' <summary>
    ''' Whether the till is showing its wait cursor.
    ''' </summary>
    Public Enum eCursorState
        eNormal
        eWait
    End Enum

    ''' <summary>
    ''' The receipt printer state shown on the status bar.
    ''' </summary>
    Public Enum enumPrinterStatus
        ePrinterOK
        ePrinterError
    End Enum

    ''' <summary>
    ''' Why the till is closing, as ExitApp logs it.
    ''' </summary>
    Public Enum eExitType
        eUnknown
        eUser
        eMainFormClose
        ePower
    End Enum

End Class
