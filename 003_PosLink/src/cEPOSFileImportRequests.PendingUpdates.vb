Partial Public Class cEPOSFileImportRequests

  ''' <summary>
  ''' The software updates waiting for this till. Files is Nothing when none came back.
  ''' </summary>
  Public Class PendingUpdatesResult
    Public Property IsError As Boolean
    Public Property ErrorMessage As String
    Public Property UpdatesFound As Long
    Public Property Files As List(Of UpdateFileRec)
  End Class

End Class
