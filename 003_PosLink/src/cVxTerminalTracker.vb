''' <summary>
''' Tracks one Vx handheld terminal in an iLink session: where it is (IP), the waiter signed on
''' (employee code and clerk), the bill it has open and the receipt text waiting for it.
''' </summary>
Public Class cVxTerminalTracker
    Public Property IP As String = String.Empty
    Public Property EmployeeCode As String = String.Empty
    Public Property ClerkID As Long
    Public Property TrackMasterID As Long
    Public Property BillPos As Integer
    Public Property BillReference As String = String.Empty
    Public Property ReceiptText As String = String.Empty

    ''' <summary>The employee code as a sign-on number (0 when it isn't one).</summary>
    Public ReadOnly Property EmployeeCodeAsLong As Long
        Get
            Return EposDatabase.cUtilities.StringToLong(EmployeeCode)
        End Get
    End Property
End Class
