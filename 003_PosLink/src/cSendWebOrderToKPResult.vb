' Plain result holder: an error flag with its message, which starts empty rather than Nothing, and
' two further flags, m_bSendit and m_bSentAnything, all False until set.
Imports System.Windows.Forms
Imports EposComms.cEposTransmit
Imports EposDatabase
Imports EposDatabase.cGlobalFlags
Imports EposDatabase.cUtilities
Imports EposComms.cCustomerDisplayMsg
Imports EposDatabase.cGlobalVariables
Imports EposComms.cUDPSender.eIRCJobTypes
Imports EposDatabase.cGlobalFlags.eFlagOptions
Imports EposComms.EposComms
Imports EposComms.cSend
Imports EposComms.cUDPSender
Imports EposDatabase.cLog
Imports EposDatabase.cEnums

Public Class cSendWebOrderToKPResult
	Public m_bError As Boolean
	Public m_szError As String = String.Empty
	Public m_bSendit As Boolean
	Public m_bSentAnything As Boolean
End Class
