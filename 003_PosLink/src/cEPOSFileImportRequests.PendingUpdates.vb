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

  ''' <summary>
  ''' One update file: its batch, folder, name, size and checksum.
  ''' </summary>
  Public Class UpdateFileRec
    Public Property UpdateID As Long
    Public Property Folder As String
    Public Property FileName As String
    Public Property Size As Long
    Public Property CheckSum As String
  End Class

End Class
