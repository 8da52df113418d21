''' <summary>
''' Bundles what an options screen needs: journal, transaction, main item, clerk, key event, options
''' GUID and a Hashtable of existing items.
''' </summary>
Public Class cButtonOptionsScreen
    Public m_objJournal As CustomControl.CustomJournal
    Public m_objTransaction As EposDatabase.cTransaction
    Public m_objMainPlu As EposDatabase.cTransItem
    Public m_objClerk As EposDatabase.cClerkRec
    Public m_objKeyEventArgs As PosLinkKeyEventArgs
    Public m_szOptionsGUID As String
    Public m_arrExistingItems As Hashtable
End Class
