''' <summary>Exchange rates between the till's base currency and another.</summary>
Public Class cCurrencyConverter

    ' Rates dated by the source's clock are given in local time.
    Public Property AdjustToLocalTime As Boolean

End Class
