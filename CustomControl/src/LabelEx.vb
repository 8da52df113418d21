''' <summary>
''' Offers a smaller set of text alignments than the base label: setting TextAlign stores the chosen
''' value, which the getter returns as given, and maps it onto the base label's ContentAlignment,
''' which is what the drawn text uses.
''' </summary>
Public Class LabelEx
    Inherits Label
    Public Enum eContentAlignment
        MiddleCenter
        MiddleLeft
        MiddleRight
        TopCenter
        vMid_Right
    End Enum

    ''' <summary>Where the text sits in the label; vMid_Right is the same as MiddleRight.</summary>
    Public Shadows Property TextAlign As eContentAlignment
        Get
            Return m_eTextAlign
        End Get
        Set(ByVal value As eContentAlignment)
            m_eTextAlign = value
            Select Case value
                Case eContentAlignment.MiddleLeft
                    MyBase.TextAlign = ContentAlignment.MiddleLeft
                Case eContentAlignment.MiddleRight, eContentAlignment.vMid_Right
                    MyBase.TextAlign = ContentAlignment.MiddleRight
                Case eContentAlignment.TopCenter
                    MyBase.TextAlign = ContentAlignment.TopCenter
                ' MiddleCenter and any value with no case of its own centre the text.
                Case Else
                    MyBase.TextAlign = ContentAlignment.MiddleCenter
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Starts as MiddleCenter, but the base label's own alignment is not changed until TextAlign is
    ''' first assigned.
    ''' </summary>
    Private m_eTextAlign As eContentAlignment = eContentAlignment.MiddleCenter
End Class
