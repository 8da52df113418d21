Public Class cImageCache
    Private Shared m_objFiles As New Dictionary(Of String, Bitmap)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly m_objLock As New Object

    ''' <summary>An embedded resource (bitmap, image or icon) as a bitmap.</summary>
    Public Shared Function LoadResource(ByVal objResource As Object) As Bitmap
        If TypeOf objResource Is Bitmap Then Return CType(objResource, Bitmap)
        If TypeOf objResource Is Icon Then Return CType(objResource, Icon).ToBitmap()
        If TypeOf objResource Is Image Then Return New Bitmap(CType(objResource, Image))
        Return Nothing
    End Function

    ''' <summary>
    ''' The image in a file, or Nothing when the file is missing or is not an image. With bCache the
    ''' image is read once and shared; the file is not kept open.
    ''' </summary>
    Public Shared Function ImageFromFile(ByVal szFileName As String, ByVal bCache As Boolean) As Bitmap
        If String.IsNullOrEmpty(szFileName) OrElse Not IO.File.Exists(szFileName) Then Return Nothing
        SyncLock m_objLock
            Dim objImage As Bitmap = Nothing
            If bCache AndAlso m_objFiles.TryGetValue(szFileName, objImage) Then Return objImage
            Try
                Using objStream As New IO.MemoryStream(IO.File.ReadAllBytes(szFileName))
                    objImage = New Bitmap(objStream)
                End Using
            Catch ex As ArgumentException
                Return Nothing
            End Try
            If bCache Then m_objFiles(szFileName) = objImage
            Return objImage
        End SyncLock
    End Function
End Class
