Public Class StatusBarControlItem
End Class
