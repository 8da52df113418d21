' Holds one TCP reply as comma-separated text together with transport status, and derives an error
' message and a numeric error code from fixed fields of that text. When the text has no error
' field, the transport error code supplies a fallback message.
Option Explicit On
Option Strict On
Public Structure TCP_REPLY_STRUCT
    Private m_szData As String
    Property Data() As String
        Get
            ' Never returns Nothing, so callers can split or measure the text directly.
            If m_szData Is Nothing Then Return String.Empty Else Return m_szData

        End Get
        Set(ByVal value As String)
            m_szData = value
        End Set
    End Property

    Public eErrorCode As eTCPErrorCodes
    Public m_arrBytes() As Byte
    Public m_dSaleValue As Double
    Public m_lCommas As Integer
    Public m_bThreadAbort As Boolean
    ''' <summary>
    ''' Reads the eighteenth comma field (index 17). When the reply has fewer fields or that field
    ''' is empty, eErrorCode picks the text, and codes not listed give an empty string.
    ''' </summary>
    Public ReadOnly Property ErrorText() As String
        Get
            Dim szError As String = String.Empty
            If Me.Data IsNot Nothing AndAlso Data.Length > 0 Then
                Dim arrStr As String() = Data.Split(New Char() {CChar(",")})
                If arrStr.Length > 17 Then
                    szError = arrStr(17)
                End If
            End If

            If szError Is Nothing Then
                szError = String.Empty
            End If
            If szError.Length = 0 Then
                Select Case eErrorCode
                    Case eTCPErrorCodes.eException
                        Return "Exception"
                    Case eTCPErrorCodes.eSocketClosed
                        Return "Socket Closed"
                    Case eTCPErrorCodes.eSpecificError
                        Return "Unknown Error"
                    Case eTCPErrorCodes.eTimeOut
                        Return "Timeout"
                End Select

            End If

            Return szError
        End Get
    End Property
    ''' <summary>
    ''' Parses the first comma field after removing any "UNKNOWN MESSAGE" text, so "UNKNOWN
    ''' MESSAGE12,..." gives 12. Blank or non-numeric fields give 0 instead of throwing.
    ''' </summary>
    Public ReadOnly Property ErrorNumberCode() As Integer
        Get
            Dim iError As Integer = 0
            If Me.Data IsNot Nothing AndAlso Data.Length > 0 Then
                Dim arrStr As String() = Data.Split(New Char() {CChar(",")})
                If arrStr.Length >= 1 Then
                    Dim szError As String = arrStr(0)
                    If szError IsNot Nothing Then
                        szError = szError.Replace("UNKNOWN MESSAGE", "")
                    End If
                    Try
                        iError = CInt(szError)
                    Catch ex As Exception
                        iError = 0
                    End Try
                End If
            End If
            Return iError
        End Get

    End Property
End Structure
