Partial Public Class cCashDraw2

    ''' <summary>
    ''' One command for the WinBond driver: the pair of bytes AddWinBondCommand is given.
    ''' </summary>
    Private Class cIOByte
        Public m_byte1 As Byte
        Public m_byte2 As Byte

        Public Sub New(ByVal b1 As Byte, ByVal b2 As Byte)
            m_byte1 = b1
            m_byte2 = b2
        End Sub
    End Class

End Class
