''' <summary>
''' The OK/Cancel prompt's choice of buttons, as the card payment screen names them.
''' </summary>
Public Class frmOkCancel
    Public Enum eButtonsShown
        eOKOnly
    End Enum
End Class
