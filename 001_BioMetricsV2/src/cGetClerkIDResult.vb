''' <summary>
''' Mutable result holder for a clerk lookup, with a clerk ID, a finger ID, an error flag and error
''' text, each set and read through a property. The IDs start at 0 and the flag starts False.
''' ErrorText returns an empty string instead of Nothing, so callers can concatenate or compare it
''' without a null check.
''' </summary>
Public Class cGetClerkIDResult
    Private m_lClerkID As Long
    Private m_lFingerID As Long
    Private m_bError As Boolean
    Private m_szErrorText As String

    Public Property FingerID() As Long
        Get
            Return m_lFingerID
        End Get
        Set(ByVal value As Long)
            m_lFingerID = value
        End Set
    End Property

    Public Property ClerkID() As Long
        Get
            Return m_lClerkID
        End Get
        Set(ByVal Value As Long)
            m_lClerkID = Value
        End Set
    End Property

    Public Property HasError() As Boolean
        Get
            Return m_bError
        End Get
        Set(ByVal value As Boolean)
            m_bError = value
        End Set
    End Property

    Public Property ErrorText() As String
        Get
            If m_szErrorText Is Nothing Then
                Return String.Empty
            Else
                Return m_szErrorText
            End If
        End Get
        Set(ByVal value As String)
            m_szErrorText = value
        End Set
    End Property
End Class
