Public Enum eTARetCode
    eOK
End Enum
