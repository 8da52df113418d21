Public Class cCreditCardDetails
End Class
