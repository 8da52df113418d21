Public Class CalendarControl
    Inherits UserControl
    Public Class CalanderApointMentEventArgs
        Inherits EventArgs
        Public Property ApointMent As Object
    End Class

    Public Class CalanderControlEventArgs
        Inherits EventArgs
        Public Property DateSelected As Date
    End Class

    Public Event OnChangeDay(ByVal sender As Object, ByVal e As CalanderControlEventArgs)
    Public Event OnDoubleClickApointMent(ByVal sender As Object, ByVal e As CalanderApointMentEventArgs)

    Public Property BeepDisabled As Boolean
    Public Property DetailRows As Integer
    Public Property SelectedDate As Date
    Public Property ThemeColor As Color
End Class
