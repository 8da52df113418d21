Public Enum ePluModifiers
    Modifier1
    Modifier10
    Modifier11
    Modifier12
    Modifier13
    Modifier14
    Modifier15
    Modifier16
    Modifier17
    Modifier18
    Modifier2
    Modifier3
    Modifier4
    Modifier5
    Modifier6
    Modifier7
    Modifier8
    Modifier9
End Enum
