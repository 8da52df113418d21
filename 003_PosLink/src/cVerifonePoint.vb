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

    Public Class StageEventArgs
        Inherits EventArgs
    End Class

    Public Class cReportResult
    End Class

    Public Class cReportLine
        Public Class cReportCol
        End Class
    End Class

End Class
