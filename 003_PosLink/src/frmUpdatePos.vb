''' <summary>
''' Updates the till software to a chosen version.
''' </summary>
Public Class frmUpdatePos
    Inherits Form

    Public Enum eNumUpdateMethod
        eShowQuestions
        eUpdateThisTerminalWithInterface
        eUpdateAllTerminalsWithInterface
    End Enum

End Class
