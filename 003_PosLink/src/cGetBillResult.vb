''' <summary>
''' Result of a bill lookup. String getters never return Nothing; they return an empty string
''' instead, so callers can test Length directly. Setters store whatever they are given, including
''' Nothing.
''' </summary>
Public Class cGetBillResult
    Public m_bError As Boolean
    Private m_szData As String    'Hold data that came back (For info only)
    Public m_iBillPos As Integer   'Position in string of 1st character of bill text (Zero = not found, -1 means interpret data as just a rescan and not a ticket number)
    Public m_bNotFound As Boolean   'Set True if the Bill was not found in the Cashiers File
    Private m_szBillText As String
    Private m_szBILLRef As String
    ''' <summary>
    ''' Negative values are refunds.
    ''' </summary>
    Public m_dValue As Double    'Value of bill, negative for refund
    Private m_szCurrency As String  'Not in FO bill, could be in sharp bill.
    Public m_lTrackMasterID As Long

    Public Property Currency() As String
        Get
            If (m_szCurrency Is Nothing) Then
                Return String.Empty
            End If
            Return m_szCurrency
        End Get
        Set(ByVal Value As String)
            m_szCurrency = Value
        End Set
    End Property
    Public Property DataString() As String
        Get
            If (m_szData Is Nothing) Then
                Return String.Empty
            End If
            Return m_szData
        End Get
        Set(ByVal Value As String)
            m_szData = Value
        End Set
    End Property
    Public Property BillText() As String
        Get
            If (m_szBillText Is Nothing) Then
                Return String.Empty
            End If
            Return m_szBillText
        End Get
        Set(ByVal Value As String)
            m_szBillText = Value
        End Set
    End Property
    Public Property BILLRef() As String
        Get
            If (m_szBILLRef Is Nothing) Then
                Return String.Empty
            End If
            Return m_szBILLRef
        End Get
        Set(ByVal Value As String)
            m_szBILLRef = Value
        End Set
    End Property
End Class
