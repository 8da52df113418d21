''' <summary>
''' The CCTV text overlay: a line (serial or TCP, as its device record sets it up) the till opens at
''' start-up and on each settings change, and closes when disabled or when its form closes.
''' </summary>
Public Class cCCTVDevice
    Implements IDisposable

    Private m_objLink As cDeviceLink
    Private ReadOnly m_objRec As New cExternalDevicesRec
    Private m_objOwner As Form

    ''' <summary>(Re)opens the line when it is closed or its settings changed; returns the error text, empty when open.</summary>
    Public Function Init(ByVal objRec As cExternalDevicesRec, ByVal szAppPath As String, ByVal objOwner As Form) As String
        If m_objOwner IsNot objOwner AndAlso objOwner IsNot Nothing Then
            AddHandler objOwner.FormClosed, Sub() ClosePort()
            m_objOwner = objOwner
        End If
        If m_objLink IsNot Nothing AndAlso m_objLink.IsOpen AndAlso Not m_objRec.IsDifferent(objRec) Then Return String.Empty
        ClosePort()
        m_objRec.CopyFromRec(objRec)
        m_objLink = New cDeviceLink("cCCTVDevice", szAppPath)
        Dim szError As String = m_objLink.Open(objRec)
        If szError.Length > 0 Then cLog.Log(szAppPath, cLog.eLogType.PortOpenClose, "CCTV: " & szError, cLog.SeverityLevel.Error)
        Return szError
    End Function

    Public Sub ClosePort()
        If m_objLink IsNot Nothing Then
            m_objLink.Close()
            m_objLink = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClosePort()
    End Sub

End Class
