''' <summary>The currencies a media may take (by ISO 4217 code), their numbers and symbols.</summary>
Public Class cCurrency

    Public Const gszEuroSign As Char = ChrW(&H20AC)
    Public Const gszGBPSign As Char = ChrW(&HA3)

    ''' <summary>
    ''' The table's order is the order GetCurrencyObject searches and InitCombo lists; the numbers
    ''' are ISO 4217 numeric codes, and symbols such as "$", "kr" and "¥" are shared, so a symbol
    ''' alone does not name one currency.
    ''' </summary>
    Private Shared ReadOnly s_arrCurrencies() As cCurrencylist = {
        New cCurrencylist("GBP", 826, gszGBPSign, "Pound Sterling"), New cCurrencylist("EUR", 978, gszEuroSign, "Euro"),
        New cCurrencylist("USD", 840, "$", "US Dollar"), New cCurrencylist("AUD", 36, "$", "Australian Dollar"),
        New cCurrencylist("CAD", 124, "$", "Canadian Dollar"), New cCurrencylist("NZD", 554, "$", "New Zealand Dollar"),
        New cCurrencylist("CHF", 756, "Fr", "Swiss Franc"), New cCurrencylist("DKK", 208, "kr", "Danish Krone"),
        New cCurrencylist("NOK", 578, "kr", "Norwegian Krone"), New cCurrencylist("SEK", 752, "kr", "Swedish Krona"),
        New cCurrencylist("ISK", 352, "kr", "Iceland Krona"), New cCurrencylist("PLN", 985, "zł", "Zloty"),
        New cCurrencylist("CZK", 203, "Kč", "Czech Koruna"), New cCurrencylist("HUF", 348, "Ft", "Forint"),
        New cCurrencylist("RON", 946, "lei", "Romanian Leu"), New cCurrencylist("BGN", 975, "лв", "Bulgarian Lev"),
        New cCurrencylist("TRY", 949, "₺", "Turkish Lira"), New cCurrencylist("JPY", 392, "¥", "Yen"),
        New cCurrencylist("CNY", 156, "¥", "Yuan Renminbi"), New cCurrencylist("HKD", 344, "$", "Hong Kong Dollar"),
        New cCurrencylist("SGD", 702, "$", "Singapore Dollar"), New cCurrencylist("INR", 356, "₹", "Indian Rupee"),
        New cCurrencylist("AED", 784, "د.إ", "UAE Dirham"), New cCurrencylist("ZAR", 710, "R", "Rand")}

    ' The currency of an ISO code (any case), or Nothing.
    Public Function GetCurrencyObject(ByVal szCode As String) As cCurrencylist
        ' The code is trimmed and Nothing treated as empty, so " eur " finds EUR while Nothing,
        ' empty or an unknown code finds none.
        Return s_arrCurrencies.FirstOrDefault(Function(o) String.Equals(o.Code, If(szCode, String.Empty).Trim, StringComparison.OrdinalIgnoreCase))
    End Function

    ' A currency's symbol; empty for a code not known.
    Public Function GetSymbol(ByVal objCode As Object) As String
        ' Any object is taken through ToString, such as a combo item's data holding the code.
        Dim objCurrency As cCurrencylist = GetCurrencyObject(If(objCode Is Nothing, String.Empty, objCode.ToString))
        Return If(objCurrency Is Nothing, String.Empty, objCurrency.Symbol)
    End Function

    ' The currencies, "code - name" (ItemData the code).
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx2)
        ' Cleared first, so calling again lists each currency once.
        objCombo.Items.Clear()
        For Each objCurrency As cCurrencylist In s_arrCurrencies
            ' The item's data is the text code, not the numeric one.
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(objCurrency.Code & " - " & objCurrency.Description, objCurrency.Code))
        Next
    End Sub

End Class
