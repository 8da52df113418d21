''' <summary>
''' The result of PrintNormal, whose m_bOK is True only when the printer returned 0.
''' </summary>
Public Class cOposRes

    Public m_bOK As Boolean

End Class
