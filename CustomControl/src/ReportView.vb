Public Class ReportView
    Inherits UserControl
    Public Event OnPageDownPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnPageUpPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnScroll(ByVal sender As Object, ByVal e As EventArgs)

    Public Property BeepDisabled As Boolean
    Public Property BlockSelectMode As Boolean
    Public Property ButtonTheme As fsButton.Themes
    Public Property DefaultTextColor As Object
    Public Property PageKeysTriggerEvents As Boolean
    Public Property ReportVisible As Boolean
    Public Property ShowScrollKeys As Boolean
End Class
