' Plain holder of public fields with no behaviour of its own; code elsewhere fills it and reads
' it.
Imports EposDatabase
Imports EposDatabase.cFunctionsRec.eSpecFx
Imports EposDatabase.cGlobalFlags.eFlagOptions
Imports EposDatabase.cGlobalFlags
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog
Imports EposComms.cCustomerDisplayMsg
Imports EposComms.EposComms
Imports EposComms.cSend
Imports EposComms.cUDPSender.eIRCJobTypes
Imports EposDatabase.cGlobalVariables
Imports EposDatabase.Eposs
Imports EposDatabase.cPayPalCMS
Imports EposDatabase.cRecordset.cRegInfo
Imports EposDatabase.cStock
Imports EposDatabase.cStock.cNote
Imports EposDatabase.cTransaction.eTrackType
Imports EposComms.cUDPSender
Imports PosLink.EngineEnums


Public Class CurrentSplitBill_Struct
    ''' <summary>
    ''' Both enum fields hold their zero value until something assigns them.
    ''' </summary>
    Public m_eReturnMode As eMode
    Public m_eMode As eContainterForm
    Public m_lOffset As Long
    Public m_objTrans As cTransaction
    Public m_lStockCat As Long
    ''' <summary>
    ''' The three string fields start as empty strings rather than Nothing, so their Length can be
    ''' read before any assignment.
    ''' </summary>
    Public m_szLocation As String = ""
    Public m_szNoteNumber As String = ""
    Public m_szSupplier As String = ""
    Public m_objFunctionsRec As cFunctionsRec
    Public m_objCurrentClerk As cClerkRec
End Class
