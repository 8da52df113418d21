''' <summary>
''' The till's background images (cImages.eImageType.eBackground), kept as files under Images (not in
''' a table: a program of them is sent as files).
''' </summary>
Public Class cBackgroundImages
    Inherits cRecordset

    Public Sub New()
        MyBase.New()
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgBackgroundImages, .Description = "Background Images", .CanSend = True, .IsImageProgram = True})
    End Sub
End Class
