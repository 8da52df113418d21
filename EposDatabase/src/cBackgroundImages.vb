''' <summary>
''' The till's background images (cImages.eImageType.eBackground), kept as files under Images (not in
''' a table: a program of them is sent as files).
''' </summary>
Public Class cBackgroundImages
    Inherits cRecordset

    Public Sub New()
        MyBase.New()
    End Sub
End Class
