''' <summary>
''' Carries two settable values, FromMacro and SecurityClerkOverride, as plain properties over
''' private fields, which read False and 0 until assigned.
''' </summary>
Public Class PosLinkKeyEventArgs

	Private m_lSecurityClerkOverride As Long
	Private m_bFromMacro As Boolean

	Public Property FromMacro() As Boolean
		Get
			Return m_bFromMacro
		End Get
		Set(ByVal Value As Boolean)
			m_bFromMacro = Value
		End Set
	End Property

	Public Property SecurityClerkOverride() As Long
		Get
			Return m_lSecurityClerkOverride
		End Get
		Set(ByVal Value As Long)
			m_lSecurityClerkOverride = Value
		End Set
	End Property
End Class
