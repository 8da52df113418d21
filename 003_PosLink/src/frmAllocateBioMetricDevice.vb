''' <summary>
''' Assigns the fingers of one clerk on the biometric reader.
''' </summary>
Partial Public Class frmAllocateBioMetricDevice
    Private m_lClerk As Long
    Private m_objDevice As EposDatabase.cExternalDevicesRec
    Private m_iFingers As Integer

    Public Sub New(ByVal lClerk As Long, ByVal objDevice As EposDatabase.cExternalDevicesRec, ByVal iFingers As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_lClerk = lClerk
        m_objDevice = objDevice
        m_iFingers = iFingers
    End Sub
End Class
