''' <summary>A file in one of the image folders, and what kind of file a name is.</summary>
Public Class cFileItem
    Public Enum eFileType
        ftUnknown
        ftImage
    End Enum

    ''' <summary>ftImage for the picture files the controls can show (by extension), else ftUnknown.</summary>
    Public Shared Function GetFileType(ByVal szFileName As String) As eFileType
        Select Case IO.Path.GetExtension(If(szFileName, String.Empty)).ToLowerInvariant()
            Case ".bmp", ".jpg", ".jpeg", ".png", ".gif", ".ico", ".tif", ".tiff"
                Return eFileType.ftImage
        End Select
        Return eFileType.ftUnknown
    End Function
End Class
