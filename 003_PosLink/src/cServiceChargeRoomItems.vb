Imports EposDatabase
Imports EposComms.cValidate
Imports EposComms.cCustomerDisplayMsg
Imports EposComms.cEposTransmit
Imports EposComms.EposComms
Imports EposComms.cSend
Imports EposComms.cUDPSender
Imports EposComms.cUDPSender.eIRCJobTypes


Public Class cServiceChargeRoomItems
	' pos posting code which = clerk code of tip giver
	Public m_szPostingCode As String
	''' <summary>
	''' Decimal keeps the charge free of binary rounding. m_iShiftNo stays 0 until assigned.
	''' </summary>
	Public m_dServiceCharge As Decimal
	Public m_iShiftNo As Integer
End Class
