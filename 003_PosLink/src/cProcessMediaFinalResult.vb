' Collects the final result of processing a media payment: the return code and message, the
' rounded pay and sale totals, and the receipt text. It also carries the end-transaction result,
' tax lines, order JSON and kitchen-printer result.
Imports PosLink.EngineEnums
Imports EposDatabase

Public Class cProcessMediaFinalResult 'Patch 4.2368  Added class
    Public m_iRetCode As eNumRetCode
    Public m_szText As String = String.Empty
    Public m_szMsgBoxTitleText As String = String.Empty ' Optional title
    Public m_bShowTextIfOKResult As Boolean ' Set to show szText if OK result
    Public m_dRoundedPayTotal As Decimal
    Public m_dRoundedSaleTotal As Decimal
    Public m_szReceiptText As String = String.Empty
    Public m_bComplete As Boolean
    Public m_objEndTransResult As cTransaction.cEndTransactionResult
    Public m_arrTaxLines As New System.Collections.ArrayList
    Public m_szOrderJSON As String = String.Empty
    Public m_objKPResult As cPrinting.cSendToKPsResult = Nothing
End Class
