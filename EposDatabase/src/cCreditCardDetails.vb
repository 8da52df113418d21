''' <summary>
''' A card held for a pre-authorised payment, as a sale's card line carries it: encoded as JSON
''' into the line's text and decoded from it. The CV2 is taken for the terminal only and is
''' never written into the line.
''' </summary>
Public Class cCreditCardDetails

    Public Property CardNumber As String = String.Empty
    Public Property CardHolderName As String = String.Empty
    Public Property StartDate As String = String.Empty
    Public Property CardExpiryDate As String = String.Empty
    <Newtonsoft.Json.JsonIgnore> Public Property CV2 As String = String.Empty
    Public Property IssueNo As Integer
    Public Property Token As String = String.Empty
    ''' <summary>The value authorised on the card.</summary>
    Public Property AuthVal As Double
    ''' <summary>The payment system that took the authorisation.</summary>
    Public Property EftType As cEFTDevices.eEFTSystem

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property EncodedString As String
        Get
            Return Newtonsoft.Json.JsonConvert.SerializeObject(Me)
        End Get
    End Property

    ''' <summary>Takes the details a line's EncodedString holds; other text leaves them as they are.</summary>
    Public Sub DedcodeString(ByVal szEncoded As String)
        cUtilities.PopulateFromJSON(szEncoded, Me)
    End Sub

End Class
