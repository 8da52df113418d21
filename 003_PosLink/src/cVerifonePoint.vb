''' <summary>
''' Card payments on a Verifone Point terminal over TCP/IP: sale and refund transactions, stage
''' reports and terminal reports.
''' </summary>
Public Class cVerifonePoint

    Public Enum eTransType
        eSale
        eRefund
    End Enum

    Public Event UpdateStatus(ByVal sender As Object, ByVal e As StageEventArgs)

    ''' <summary>The stage a transaction has reached, with its message and (at a receipt stage) the receipt.</summary>
    Public Class StageEventArgs
        Inherits EventArgs

        Public Enum eStage
            eWaitingForCard
            eSignature
            eCallAuthCentre
            eCustomerReceipt
            eMerchantReceipt
            eDuplicateTransaction
            eComplete
        End Enum

        Public m_eStage As eStage
        Public m_szMessage As String = String.Empty
        Public m_objReceipt As cEFTReceipt
        ''' <summary>At eComplete: the transaction failed (m_szMessage says why), else its outcome below.</summary>
        Public m_bError As Boolean
        Public m_dValue As Double
        Public m_dCashBack As Double
        Public m_dGratuity As Double
        Public m_szAuthCode As String = String.Empty
        Public m_szTransRef As String = String.Empty
        Public m_szCardType As String = String.Empty
        Public m_szMaskedCardNo As String = String.Empty
    End Class

    ''' <summary>A terminal report: its title and lines, or the error that stopped it.</summary>
    Public Class cReportResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szTitle As String
        Public m_arrReportLines As New List(Of cReportLine)
    End Class

    ''' <summary>One report line: its columns side by side.</summary>
    Public Class cReportLine
        ''' <summary>A column: its text, width in characters and alignment.</summary>
        Public Class cReportCol
            Public m_szText As String = String.Empty
            Public m_iColWidth As Integer
            Public m_eJustify As StringAlignment = StringAlignment.Near
        End Class

        Public m_arrCols As New List(Of cReportCol)
    End Class

End Class
