''' <summary>
''' Enumerates return codes; its one member, eOK, has the value zero.
''' </summary>
Public Enum eTARetCode
    eOK = 0
End Enum
