''' <summary>
''' The common layout of a reply from the card terminal's integration service: comma fields, the
''' result code first (0 or more is success), "1" in field 1 when the service ends the link, and
''' the message in field 17. ACK characters are dropped before reading.
''' </summary>
Friend Class cOciusReply
    Public ReadOnly m_iCode As Integer
    Public ReadOnly m_bIsTerminate As Boolean
    Public ReadOnly m_szMessage As String = String.Empty

    Public Sub New(ByVal szData As String)
        Dim arrFields() As String = EposDatabase.cUtilities.StringtoString(szData).Replace(ChrW(6), String.Empty).TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(","c)
        m_iCode = CInt(Val(arrFields(0)))
        m_bIsTerminate = arrFields.Length > 1 AndAlso arrFields(1) = "1"
        If arrFields.Length > 17 Then m_szMessage = arrFields(17)
    End Sub

    ''' <summary>The message, or the code when the service gave no text.</summary>
    Public ReadOnly Property ErrorText As String
        Get
            Return If(m_szMessage.Length > 0, m_szMessage, "Error " & m_iCode)
        End Get
    End Property
End Class
