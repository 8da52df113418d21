''' <summary>
''' Carries one enrollment progress report: a message, a capture-quality number and a version
''' number, all set once in the constructor and read-only after that. Message returns an empty
''' string rather than Nothing when built with a null message. The enrollment class passes version 1
''' with each report.
''' </summary>
Public Class BioMetricEnrollmentEventArgs
    Inherits System.EventArgs

    Private m_szMessage As String = String.Empty
    Private m_iCaptureQuality As Integer
    Private m_iVersionNo As Integer

    Public ReadOnly Property VerisonNo() As Integer
        Get
            Return m_iVersionNo
        End Get
    End Property

    Public ReadOnly Property CaptureQuality() As Integer
        Get
            Return m_iCaptureQuality
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            If m_szMessage Is Nothing Then
                Return String.Empty
            Else
                Return m_szMessage
            End If
        End Get
    End Property

    Public Sub New(ByVal szMessage As String, ByVal iCaptureQuality As Integer, ByVal iVersionNo As Integer)
        MyBase.New()
        m_szMessage = szMessage
        m_iCaptureQuality = iCaptureQuality
        m_iVersionNo = iVersionNo
    End Sub

End Class
