''' <summary>
''' The till's session (the trading period within a business day, numbered from 1): kept in the Session
''' table so that it survives a restart.
''' </summary>
Public Class cSession
    Inherits cRecordset

    Private m_iSessionNo As Integer

    Public Sub New(ByVal szAppPath As String)
        MyBase.New("Session")
        m_iSessionNo = 1
        If Query("SELECT * FROM Session", True) AndAlso Not EOF Then m_iSessionNo = Math.Max(1, IntValue("SessionNo"))
        Close()
    End Sub

    Public Function CurrentSession() As Integer
        Return m_iSessionNo
    End Function

    ' The session ended: the next one starts.
    Public Sub ReInit()
        SetSessionNo(m_iSessionNo + 1)
    End Sub

    Public Sub SetSessionNo(ByVal iSessionNo As Integer)
        m_iSessionNo = iSessionNo
        If Query("SELECT * FROM Session", False) AndAlso Not EOF Then Edit() Else AddNew()
        SetFields("SessionNo", iSessionNo)
        Update()
        Close()
    End Sub

End Class
