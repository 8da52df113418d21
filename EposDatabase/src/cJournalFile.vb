Public Class cJournalFile
End Class
