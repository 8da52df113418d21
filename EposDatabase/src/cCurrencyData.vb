''' <summary>An exchange rate: one unit of the target currency in the base currency, on its trade date.</summary>
Public Class cCurrencyData

    Public Property BaseCode As String = String.Empty
    Public Property TargetCode As String = String.Empty
    Public Property Rate As Double
    Public Property TradeDate As Date
    ''' <summary>A rate came back (cCurrencyConverter.GetCurrencyData).</summary>
    <Xml.Serialization.XmlIgnore> Public Property GotData As Boolean

End Class
