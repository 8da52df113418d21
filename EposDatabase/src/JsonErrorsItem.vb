''' <summary>A line of an order that couldn't be added to the sale: its key, the kind of error and the error text, as the order's JSON answer lists them.</summary>
Public Class JsonErrorsItem

    Public Property LineKey As String
    Public Property ErrorType As String
    Public Property [Error] As String

    Public Sub New(ByVal szLineKey As String, ByVal szErrorType As String, ByVal szError As String)
        LineKey = If(szLineKey, String.Empty)
        ErrorType = If(szErrorType, String.Empty)
        [Error] = If(szError, String.Empty)
    End Sub

End Class
