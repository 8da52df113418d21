''' <summary>The manager's (engineer's) settings a key can open: the terminal configuration options a manager may change.</summary>
Public Class cManagerProgOptions

    ''' <summary>Lists the options (number and name; the number is the key's offset).</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        For Each eOption As cECRRec.eChangeFlagOptions In [Enum].GetValues(GetType(cECRRec.eChangeFlagOptions))
            If eOption = cECRRec.eChangeFlagOptions.eNone Then Continue For
            AddListItem(objList, CInt(eOption), EnumText(eOption))
        Next
    End Sub

End Class
