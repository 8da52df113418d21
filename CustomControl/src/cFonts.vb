Public Class cFonts
    Private Shared m_objCache As New Dictionary(Of String, Font)
    Private Shared ReadOnly m_objLock As New Object

    ''' <summary>The face the controls use when none is set: the system's default dialog font.</summary>
    Public Shared ReadOnly Property DefaultFontName As String
        Get
            Return SystemFonts.DefaultFont.Name
        End Get
    End Property

    Public Shared ReadOnly Property DefaultFontSize As Single
        Get
            Return SystemFonts.DefaultFont.Size
        End Get
    End Property

    ''' <summary>
    ''' A font of the face, size and style that is the caller's own: the till's screens dispose the
    ''' fonts they are given (a popup its prompt font, a key layout its measuring font), so each gets a
    ''' copy of the shared one.
    ''' </summary>
    Public Shared Function GetFont(ByVal szName As String, ByVal fSize As Single, ByVal eStyle As FontStyle) As Font
        Return CType(SharedFont(szName, fSize, eStyle).Clone(), Font)
    End Function

    ''' <summary>One shared Font per face, size and style, so that the controls do not create a font each paint; never disposed.</summary>
    Friend Shared Function SharedFont(ByVal szName As String, ByVal fSize As Single, ByVal eStyle As FontStyle) As Font
        If String.IsNullOrEmpty(szName) Then szName = DefaultFontName
        If fSize <= 0 Then fSize = DefaultFontSize
        Dim szKey As String = szName & "|" & fSize.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CInt(eStyle)
        SyncLock m_objLock
            Dim objFont As Font = Nothing
            If Not m_objCache.TryGetValue(szKey, objFont) Then
                objFont = New Font(szName, fSize, eStyle)
                m_objCache(szKey) = objFont
            End If
            Return objFont
        End SyncLock
    End Function

    Public Shared Function GetDefaultFont(Optional ByVal fSize As Single = 0) As Font
        Return GetFont(DefaultFontName, fSize, FontStyle.Regular)
    End Function

    ''' <summary>Gives the control and every control on it the default face, keeping each one's size and style.</summary>
    Public Shared Sub SetAllDefaultFont(ByVal objControl As Control)
        If objControl Is Nothing Then Exit Sub
        objControl.Font = SharedFont(DefaultFontName, objControl.Font.Size, objControl.Font.Style)
        For Each objChild As Control In objControl.Controls
            SetAllDefaultFont(objChild)
        Next
    End Sub
End Class
