' Carries the outcome of one verification attempt: the clerk ID, an error flag with its text, the
' match score, the capture quality and a version number. Every value is fixed in the constructor
' and only read afterwards. Unlike the enrollment message, ErrorText returns whatever was passed
' in, Nothing included.
Imports DPFP.Verification

Public Class BioMetricVerifyEventArgs
    Inherits System.EventArgs

    Private m_lClerkID As Long
    Private m_bError As Boolean
    Private m_szErrorText As String
    Private m_iScore As Integer
    Private m_iCaptureQuality As Integer
    Private m_iVersion As Integer

    Public ReadOnly Property VersionNo() As Integer
        Get
            Return m_iVersion
        End Get
    End Property

    Public ReadOnly Property ClerkID() As Long
        Get
            Return m_lClerkID
        End Get
    End Property

    Public ReadOnly Property Score() As Integer
        Get
            Return m_iScore
        End Get
    End Property

    Public ReadOnly Property CaptureQuality() As Integer
        Get
            Return m_iCaptureQuality
        End Get
    End Property

    Public ReadOnly Property HasError() As Boolean
        Get
            Return m_bError
        End Get
    End Property

    Public ReadOnly Property ErrorText() As String
        Get
            Return m_szErrorText
        End Get
    End Property

    ''' <summary>
    ''' The argument order matters: score, capture quality and version are all Integer, so swapping
    ''' them still compiles but misreports the values.
    ''' </summary>
    Public Sub New(ByVal lClerkID As Long, ByVal bError As Boolean, ByVal szErrorText As String, ByVal iScore As Integer, ByVal iCaptureQuality As Integer, ByVal iVerisonNo As Integer)
        MyBase.New()
        m_lClerkID = lClerkID
        m_bError = bError
        m_szErrorText = szErrorText
        m_iScore = iScore
        m_iCaptureQuality = iCaptureQuality
        m_iVersion = iVerisonNo
    End Sub

End Class
