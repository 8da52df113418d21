' Event arguments carrying one main-menu option, fixed at construction and exposed only through
' the read-only MenuOption.
Imports PosLink.EngineEnums


Public Class MainMenuSelectionEventArgs
	Inherits System.EventArgs

	Private m_eMenuOption As eNumMainMenuOptions
	Public ReadOnly Property MenuOption() As eNumMainMenuOptions
		Get
			Return m_eMenuOption
		End Get
	End Property

	Public Sub New(ByVal eMenuOption As eNumMainMenuOptions)
		Me.m_eMenuOption = eMenuOption
	End Sub
End Class
