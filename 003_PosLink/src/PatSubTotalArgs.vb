''' <summary>
''' Groups the transaction, clerk, ECR record, log type, application path and key-event arguments so
''' they travel together as one object.
''' </summary>
Public Class PatSubTotalArgs
    Public Property Transaction As EposDatabase.cTransaction
    Public Property CurrentClerk As EposDatabase.cClerkRec
    Public Property CurrentEcr As EposDatabase.cECRRec
    Public Property LogId As EposDatabase.cLog.eLogType
    Public Property AppPath As String

    Public Property objKeyEventArgs As PosLinkKeyEventArgs
End Class
