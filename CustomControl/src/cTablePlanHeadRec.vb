''' <summary>A level of the table plan: its number, name, the screen size it was laid out on and its background picture.</summary>
Public Class cTablePlanHeadRec
    Public Property BackImage As String = String.Empty
    Public Property Description As Object
    Public m_bIgnoreTableReservations As Boolean
    Public m_Level As Long
    Public m_ScreenHeight As Object
    Public m_ScreenWidth As Object
    ''' <summary>The background picture read from its folder (InitImage), or Nothing.</summary>
    Public ReadOnly Property Image As Bitmap
        Get
            Return m_objImage
        End Get
    End Property
    Private m_objImage As Bitmap

    ''' <summary>Reads BackImage from the folder given (the table plan images folder).</summary>
    Public Sub InitImage(ByVal szFolder As String)
        m_objImage = If(String.IsNullOrEmpty(BackImage), Nothing, cImageCache.ImageFromFile(IO.Path.Combine(If(szFolder, String.Empty), BackImage), True))
    End Sub

    ''' <summary>Forgets the background picture read, before another is chosen.</summary>
    Public Sub ClearImage()
        m_objImage = Nothing
    End Sub
End Class
