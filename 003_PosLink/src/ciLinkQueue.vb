''' <summary>
''' The queue of link records kept across restarts (for example WorldPay bills still being
''' monitored), read back by type.
''' </summary>
Public Class ciLinkQueue

    ''' <summary>
    ''' One queued record: its two references, value, transaction GUID and bill position.
    ''' </summary>
    Public Class ciLinkQueueRec

        Public Enum eType
            eWorldPaySend
        End Enum

        Public Property Ref1 As Long
        Public Property Ref2 As String
        Public Property TransValue As Double
        Public Property TransGUID As String
        Public Property TransPOS As Integer

    End Class

End Class
