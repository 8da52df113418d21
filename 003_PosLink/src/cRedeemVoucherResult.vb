' Returns the result of redeeming a voucher: return code, messages, journal text and voucher
' system. The discount lines it created are summed by TotalDisc.
Imports PosLink.EngineEnums
Imports EposDatabase
Imports EposDatabase.FunctionFlags

Public Class cRedeemVoucherResult
    Public iRetCode As eNumRetCode
    Public szText As String = String.Empty
    Public szMsgBoxTitleText As String = String.Empty ' Optional title
    Public bResetFunctionBarPage As Boolean ' Patch 4.2312
    Public szJournalText As String = String.Empty ' Patch 4.2353
    ' Patch 4.1811
    Public m_arrDiscLines As New ArrayList
    Public m_eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem ' Pach v5.0.5454.23230
    ''' <summary>
    ''' Adds TotalValue across the discount lines, so an empty list gives 0. Each entry is cast to
    ''' cTransItem, so any other type in the list raises an exception.
    ''' </summary>
    Public ReadOnly Property TotalDisc() As Decimal
        Get
            Dim dValue As Decimal = 0
            For Each objItem As cTransItem In m_arrDiscLines
                dValue += objItem.TotalValue
            Next
            Return dValue
        End Get
    End Property
End Class
