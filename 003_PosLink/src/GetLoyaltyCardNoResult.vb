' Plain result holder; the card number starts empty rather than Nothing.
Imports EposDatabase


Public Class GetLoyaltyCardNoResult

	Public m_szCardNo As String = ""
	Public m_bManualEntry As Boolean
	Public m_eReaderType As cKeyboardWedge.ReaderTypes
	Public m_bCancel As Boolean
End Class
