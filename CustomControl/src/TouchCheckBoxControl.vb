' A standard CheckBox with one extra integer setting, SpaceLeft, which defaults to 0.
Namespace mirabyte.Mobile.TouchControls2
    Public Class TouchCheckBoxControl
        Inherits CheckBox
        Public Property SpaceLeft As Integer
    End Class
End Namespace
