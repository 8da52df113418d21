''' <summary>
''' Holds two cTransItem references, new and original, with no behaviour.
''' </summary>
Public Class cTransferItems

    Public m_objNewItem As cTransItem
    Public m_objOriginalItem As cTransItem

End Class
