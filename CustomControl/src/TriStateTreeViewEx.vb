Public Class TriStateTreeViewEx
    Inherits TreeView
    Public Property ColStartPosition As Integer
    Public Property ToggleChecks As Boolean
End Class
