''' <summary>
''' Event arguments with public fields for a timeout flag and a bill number.
''' </summary>
Public Class kioskModeSaleCompleteEventArgs
    Inherits System.EventArgs

    Public m_bTimeout As Boolean
    Public m_lBillNo As Long
End Class
