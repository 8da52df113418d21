''' <summary>
''' Declares eFunctionTypes, whose only member is eKeyTopUpCard.
''' </summary>
Public Class cModuleDets

    Public Enum eFunctionTypes
        eKeyTopUpCard
    End Enum

End Class
