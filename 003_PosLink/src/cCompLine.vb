''' <summary>
''' Links a transaction item to its journal line and the value comped on it.
''' </summary>
Public Class cCompLine
    Public m_objItem As EposDatabase.cTransItem
    Public m_objJournalItem As CustomControl.CustomJournal.CJournalItem
    Public m_dCompVal As Decimal
End Class
