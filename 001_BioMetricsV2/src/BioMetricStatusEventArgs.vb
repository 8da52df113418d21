''' <summary>
''' Read-only event data holding a version number, a status code and a reader count, each fixed by
''' the constructor. The constructor takes them in the order version, status, reader count, which
''' differs from the order of the properties.
''' </summary>
Public Class BioMetricStatusEventArgs
    Inherits System.EventArgs

    Private m_iReaderCount As Integer
    Private m_iVersion As Integer
    Private m_iStatus As Integer

    Public ReadOnly Property VersionNo() As Integer
        Get
            Return m_iVersion
        End Get
    End Property

    Public ReadOnly Property ReaderCount() As Integer
        Get
            Return m_iReaderCount
        End Get
    End Property

    Public ReadOnly Property Status() As Integer
        Get
            Return m_iStatus
        End Get
    End Property

    Public Sub New(ByVal iVersion As Integer, ByVal iStatus As Integer, ByVal iReaderCount As Integer)
        MyBase.New()
        m_iVersion = iVersion
        m_iStatus = iStatus
        m_iReaderCount = iReaderCount
    End Sub

End Class
