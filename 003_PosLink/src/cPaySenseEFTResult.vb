' Holds the outcome of a card transaction decoded from delimited text lines. DecodeHeader fills
' the summary fields from one line, and each DecodeDetail call appends one split payment to
' m_arrSplitTrans; TotalVal adds up their amounts. Both decoders split on Chr(4) and choose the
' target field by position. They skip empty fields, so a value already held is kept. StatusOK is
' derived from the Status text set by the header. DecodeHeader writes the private fields directly,
' and the properties turn any text field left unset into an empty string.
Imports EposDatabase

Public Class cPaySenseEFTResult
    Public m_bTransactionOK As Boolean
    Private m_szTerminalId As String
    Private m_szAuthCode As String
    Private m_szCurrency As String
    Public m_dGratuityAmount As Double
    Public m_dCashBack As Double
    Private m_szInputType As String
    Public m_bIsSplitBill As Boolean
    Public m_dOriginalAmount As Double
    Private m_szStatus As String
    Public m_dUnpaidAmount As Double
    Private m_szPaymentType As String
    Private m_szTransactionType As String

    Public m_lTrackMasterID As Long
    Public m_lBillPos As Long

    Public m_arrSplitTrans() As cSplitTrans

    Public m_lClerkID As Long


    Public Sub New()

    End Sub

    Public Property InputType As String
        Get
            If m_szInputType Is Nothing Then Return String.Empty
            Return m_szInputType
        End Get
        Set(value As String)
            m_szInputType = value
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

    Public Property AuthCode As String
        Get
            If m_szAuthCode Is Nothing Then Return String.Empty
            Return m_szAuthCode
        End Get
        Set(value As String)
            m_szAuthCode = value
        End Set
    End Property


    Public Property TerminalId As String
        Get
            If m_szTerminalId Is Nothing Then Return String.Empty
            Return m_szTerminalId
        End Get
        Set(value As String)
            m_szTerminalId = value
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

    ''' <summary>
    ''' Only the status texts "1" and "10" count as success. Any other value gives False, including
    ''' the empty string returned when no status was decoded.
    ''' </summary>
    Public ReadOnly Property StatusOK As Boolean
        Get
            Select Case Status
                Case "1"
                    Return True
                Case "10"   'ADVICE
                    Return True
            End Select
            Return False

        End Get
    End Property

    Public Property Status As String
        Get
            If m_szStatus Is Nothing Then Return String.Empty
            Return m_szStatus
        End Get
        Set(value As String)
            m_szStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Adds m_dAmount of each non-null split, starting from 0, so it is 0 until DecodeDetail has
    ''' appended at least one line.
    ''' </summary>
    Public ReadOnly Property TotalVal As Decimal
        Get
            TotalVal = 0
            If m_arrSplitTrans IsNot Nothing Then
                For Each p In m_arrSplitTrans
                    If p IsNot Nothing Then
                        TotalVal = TotalVal + p.m_dAmount
                    End If
                Next
            End If
        End Get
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


    ''' <summary>
    ''' Expects a non-null line. Positions map as 0 transaction flag, 1 terminal id, 2 auth code, 3
    ''' currency, 4 gratuity, 5 input type, 6 split flag, 7 original amount, 8 status, 9 unpaid
    ''' amount, 10 payment type, 11 transaction type, 12 track master id, 13 bill position, 14 clerk
    ''' id. Fields past index 14 are ignored, and a shorter line leaves the remaining fields
    ''' untouched.
    ''' </summary>
    Public Sub DecodeHeader(szLine As String)
        Dim p() As String
        p = szLine.Split(Chr(4))
        Dim iFields As Integer = p.Length
        Dim s As String
        Dim i As Integer
        For i = 0 To (iFields - 1)
            s = p(i)
            If s IsNot Nothing Then
                ' An empty field skips its assignment. For example, an empty field 0 leaves
                ' m_bTransactionOK False on a new object.
                If s.Length > 0 Then
                    Select Case i
                        Case 0
                            ' Any non-empty first field marks the transaction OK; its content is
                            ' never inspected.
                            m_bTransactionOK = True 'Not needed
                        Case 1
                            m_szTerminalId = s
                        Case 2
                            m_szAuthCode = s
                        Case 3
                            m_szCurrency = s
                        Case 4
                            m_dGratuityAmount = cUtilities.DoubleFromLongString(s)
                        Case 5
                            m_szInputType = s
                        Case 6
                            ' The split flag is True for any field whose converted value is
                            ' nonzero.
                            m_bIsSplitBill = (cUtilities.DoubleFromLongString(s) <> 0)
                        Case 7
                            m_dOriginalAmount = cUtilities.DoubleFromLongString(s)
                        Case 8
                            m_szStatus = s
                        Case 9
                            m_dUnpaidAmount = cUtilities.DoubleFromLongString(s)
                        Case 10
                            m_szPaymentType = s
                        Case 11
                            m_szTransactionType = s
                        Case 12
                            m_lTrackMasterID = cUtilities.StringToLong(s)
                        Case 13
                            m_lBillPos = cUtilities.StringToLong(s)
                        Case 14
                            m_lClerkID = cUtilities.StringToLong(s)

                    End Select
                End If
            End If

        Next
    End Sub


    ''' <summary>
    ''' Nothing, an empty line, or a line with fewer than 5 fields adds nothing. Any other line
    ''' always appends one cSplitTrans, even when its fields are empty. Positions 0 and 1 are
    ''' skipped; then 2 amount, 3 auth code, 4 gratuity, 5 payment type, 6 transaction type. So a
    ''' 5-field line leaves both type texts empty.
    ''' </summary>
    Public Sub DecodeDetail(szLine As String)
        If szLine Is Nothing Then Exit Sub
        If szLine.Length = 0 Then Exit Sub
        Dim objRec As New cSplitTrans


        Dim p() As String
        p = szLine.Split(Chr(4))
        Dim iFields As Integer = p.Length
        Dim s As String
        Dim i As Integer
        If iFields < 5 Then Exit Sub
        For i = 0 To (iFields - 1)
            s = p(i)
            If s IsNot Nothing Then
                If s.Length > 0 Then
                    Select Case i
                        Case 0
                            'line number
                            Continue For
                        Case 1
                            'index
                            Continue For
                        Case 2
                            objRec.m_dAmount = cUtilities.StringToDouble(s)
                        Case 3
                            objRec.AuthCode = s
                        Case 4
                            objRec.m_dGratuityAmount = cUtilities.StringToDouble(s)
                        Case 5
                            objRec.PaymentType = s
                        Case 6
                            objRec.TransactionType = s
                    End Select
                End If
            End If

        Next


        Dim iPos As Integer
        ' Appends the record at the end: index 0 for the first line, otherwise the current length,
        ' after ReDim Preserve adds one slot.
        If m_arrSplitTrans Is Nothing Then
            iPos = 0
        Else
            iPos = m_arrSplitTrans.Length
        End If

        ReDim Preserve m_arrSplitTrans(iPos)
        m_arrSplitTrans(iPos) = objRec


    End Sub

    ''' <summary>
    ''' One split payment built by DecodeDetail. DecodeDetail never assigns m_dCashBack, so it stays
    ''' 0.
    ''' </summary>
    Public Class cSplitTrans
        Public m_dAmount As Double
        Private m_szAuthCode As String
        Public m_dGratuityAmount As Double
        Public m_dCashBack As Double
        Private m_szPaymentType As String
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
    End Class
End Class
