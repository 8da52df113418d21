Imports EposDatabase


Public Class CurrentProg_Struct

	Public m_lOffset As Long
	Public m_objCurrentProg As cRecordset.cProgInfo
	''' <summary>
	''' Both lists start as Nothing, so whoever fills this class must create them before adding.
	''' </summary>
	Public m_arrSelectedPrograms As ArrayList
	Public m_arrSelectedTills As ArrayList

	''' <summary> Close Screen after Exit button is clicked. i.e not Clerk Summary. </summary>
	Public m_bCloseAfterExit As Boolean

	Public m_szItemData As String
End Class
