''' <summary>A seat at a table: its number and the name it is shown and printed with.</summary>
Public Class cSeatInfo

    Private m_szSeatName As String = String.Empty

    Public Sub New(ByVal iSeatNo As Integer)
        SeatNo = iSeatNo
    End Sub

    Public Property SeatNo As Integer

    ' A seat not named is "Seat" and its number.
    Public Property SeatName As String
        Get
            If m_szSeatName.Length > 0 Then Return m_szSeatName
            Return cUsrTxt.Txt("Seat") & " " & SeatNo
        End Get
        Set(ByVal value As String)
            m_szSeatName = If(value, String.Empty)
        End Set
    End Property

End Class
