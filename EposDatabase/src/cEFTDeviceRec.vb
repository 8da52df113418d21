Public Class cEFTDeviceRec

    Public Enum eWorldPayType
        ePayAtTable
        ePayPoint
        eTerminal
    End Enum

End Class
