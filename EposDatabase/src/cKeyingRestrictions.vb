''' <summary>
''' Holds a restriction-level enumeration whose only member, NO_LEVEL_SPECIFIED, is 0.
''' </summary>
Public Class cKeyingRestrictions

    Public Enum eNumRestrictionLevel
        NO_LEVEL_SPECIFIED
    End Enum

End Class
