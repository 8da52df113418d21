''' <summary>A numbered USB port and the device path it is mapped to: a row of USBPortMappings.</summary>
Public Class cUSBPortMappingsRec

    Public m_lPortNo As Long
    Public Property USBPort As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lPortNo = objRs.LongValue("PortNo")
        USBPort = objRs.StringValue("USBPort")
    End Sub

End Class
