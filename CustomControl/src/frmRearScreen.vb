Public Class frmRearScreen
    Inherits Form
    Public Enum eLineType
        eNormal
        Regular
        eJournalLine
        eTotal
        eLine1
    End Enum

    Public Event OnDblRightClick(ByVal sender As Object, ByVal e As EventArgs)

    Public Property PictureDelay As Object
End Class
