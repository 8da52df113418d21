Namespace SoapApis

    ''' <summary>
    ''' Values the web services share: the transaction format the gift-card service is asked for.
    ''' </summary>
    Public Class cSoapApisGlobals

        Public Enum eLRTransactionFormat
            eLRTransactionNone = 0
            eLRTransactionWinPosV5
        End Enum

    End Class

End Namespace
