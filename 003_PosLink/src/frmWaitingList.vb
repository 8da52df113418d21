''' <summary>
''' Full-screen view of the waiting list of one seating area, hosted in the engine's program panel.
''' </summary>
Partial Public Class frmWaitingList
    Private m_objCurrentClerk As EposDatabase.cClerkRec
    Private m_iSeatingArea As Integer
    Private m_iPageType As Integer

    Public Sub New(ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal iSeatingArea As Integer, ByVal iPageType As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objCurrentClerk = objCurrentClerk
        m_iSeatingArea = iSeatingArea
        m_iPageType = iPageType
    End Sub
End Class
