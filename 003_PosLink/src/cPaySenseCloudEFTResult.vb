' Holds the result of a cloud card payment read from a JSON message. DecodeJSON takes the terminal
' id and turns each entry of the params.payments array into a cPaymentItem appended to
' m_arrPayments, and TotalVal then adds up the amounts of the collected items. Each amount read is
' divided by 100, so an amountPaid of 94 becomes 0.94. The string properties here and in
' cPaymentItem return an empty string instead of Nothing. Calling DecodeJSON again on the same
' object appends to the payments already held rather than replacing them.
Imports EposDatabase

Public Class cPaySenseCloudEFTResult
    Private m_szTerminalId As String

    Public Sub New()

    End Sub

    Public Property TerminalId As String
        Get
            If m_szTerminalId Is Nothing Then Return String.Empty
            Return m_szTerminalId
        End Get
        Set(value As String)
            m_szTerminalId = value
        End Set
    End Property


    ''' <summary>
    ''' Starts at 0 and adds m_dAmount of each non-null payment, so it is 0 when nothing was
    ''' decoded; each running Double sum is converted back to Decimal when assigned.
    ''' </summary>
    Public ReadOnly Property TotalVal As Decimal
        Get
            TotalVal = 0
            If m_arrPayments IsNot Nothing Then
                For Each p In m_arrPayments
                    If p IsNot Nothing Then
                        TotalVal = TotalVal + p.m_dAmount
                    End If
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until DecodeJSON reads at least one payment row, then grows by exactly one
    ''' element per row.
    ''' </summary>
    Public m_arrPayments() As cPaymentItem


    '  "params": {
    '	        "payments": [
    '		        {
    '			        "amountPaid": 94,
    '			        "authCode": "ro66077314",
    '			        "authorisedAt": "2020-12-08T11:33:08.586",
    '			        "cardSchemeName": "AmericanExpress",
    '			        "paymentMethod": "Cards",
    '			        "paymentId": "ro66077314",
    '			        "currency": "GBP"
    '		        }
    '	        ],
    '	        "tid": "0000",
    '	        "type": "success"
    '        },
    '
    Public Sub DecodeJSON(objDecoder As cSimpleJSONRead)
        ' The top-level tpi key is tried first, and params.tid is used only when that gives
        ' nothing. The Length test is safe because the TerminalId getter turns Nothing into an
        ' empty string.
        TerminalId = objDecoder.GetString("tpi")
        If TerminalId.Length = 0 Then
            TerminalId = objDecoder.GetString("params.tid")
        End If

        Dim p = objDecoder.GetValue("params")
        ' Each string in ArrayFields is passed back to the decoder as the row argument for reading
        ' that payment's own fields.
        Dim objList As cSimpleJSONRead.cFieldRec = objDecoder.GetValue("params.payments")
        If objList IsNot Nothing Then
            If objList.ArrayFields.Count > 0 Then
                For Each row As String In objList.ArrayFields
                    Dim objItem As New cPaymentItem
                    ' Gratuity and cashback are scaled in the same way, so the 94 in the sample
                    ' gives m_dAmount 0.94.
                    objItem.m_dAmount = objDecoder.GetDouble(row, "amountPaid") / 100
                    objItem.m_dGratuityAmount = objDecoder.GetDouble(row, "amountGratuity") / 100
                    objItem.m_dCashBack = objDecoder.GetDouble(row, "amountCashback") / 100
                    objItem.AuthCode = objDecoder.GetString(row, "authCode")
                    objItem.PaymentType = objDecoder.GetString(row, "paymentMethod")
                    objItem.CardScheme = objDecoder.GetString(row, "cardSchemeName")
                    objItem.Reference = objDecoder.GetString(row, "paymentId")
                    objItem.Currency = objDecoder.GetString(row, "currency")   'GBP if takes from sixtotals table need to convert currency to numeric
                    Dim i As Integer
                    ' Appends the item: the first payment gives i = 0 and a one-element array, and
                    ' a later one gives i = current length, so ReDim Preserve adds exactly one
                    ' slot at the end.
                    If m_arrPayments Is Nothing Then
                        i = 0
                    Else
                        i = m_arrPayments.Length
                    End If

                    ReDim Preserve m_arrPayments(i)
                    m_arrPayments(i) = objItem
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' One payment decoded from the JSON array. Its amounts are public Double fields, and each text
    ''' field goes through a property that never returns Nothing. DecodeJSON never sets
    ''' TransactionType, so it reads as empty.
    ''' </summary>
    Public Class cPaymentItem
        Public m_dAmount As Double
        Private m_szAuthCode As String
        Public m_dGratuityAmount As Double
        Public m_dCashBack As Double
        Private m_szPaymentType As String
        Private m_szCardScheme As String
        Private m_szReference As String
        Private m_szCurrency As String
        Private m_szTransactionType As String


        Public Sub New()

        End Sub

        Public Property AuthCode As String
            Get
                If m_szAuthCode Is Nothing Then Return String.Empty
                Return m_szAuthCode
            End Get
            Set(value As String)
                m_szAuthCode = value
            End Set
        End Property

        Public Property TransactionType As String
            Get
                If m_szTransactionType Is Nothing Then Return String.Empty
                Return m_szTransactionType
            End Get
            Set(value As String)
                m_szTransactionType = value
            End Set
        End Property

        Public Property PaymentType As String
            Get
                If m_szPaymentType Is Nothing Then Return String.Empty
                Return m_szPaymentType
            End Get
            Set(value As String)
                m_szPaymentType = value
            End Set
        End Property

        Public Property CardScheme As String
            Get
                If m_szCardScheme Is Nothing Then Return String.Empty
                Return m_szCardScheme
            End Get
            Set(value As String)
                m_szCardScheme = value
            End Set
        End Property

        Public Property Reference As String
            Get
                If m_szReference Is Nothing Then Return String.Empty
                Return m_szReference
            End Get
            Set(value As String)
                m_szReference = value
            End Set
        End Property

        Public Property Currency As String
            Get
                If m_szCurrency Is Nothing Then Return String.Empty
                Return m_szCurrency
            End Get
            Set(value As String)
                m_szCurrency = value
            End Set
        End Property
    End Class

End Class
