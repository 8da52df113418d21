Partial Public Class frmGlobalFlags
    Inherits PosLink.frmProgramBase

End Class
