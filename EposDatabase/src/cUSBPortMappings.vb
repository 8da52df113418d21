''' <summary>The numbered USB ports printers and devices are set to, and the USB device each is mapped to (USBPortMappings table).</summary>
Public Class cUSBPortMappings
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cUSBPortMappingsRec)(Function() New cUSBPortMappings, Function(objRec) objRec.m_lPortNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("USBPortMappings")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramUSBPortMappings, .Description = "USB Port Mappings", .SetupForm = "frmUSBPortMappings", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PortNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The mapping of a port number, or Nothing when it is not mapped.</summary>
    Public Shared Function GetPort(ByVal lPortNo As Long) As cUSBPortMappingsRec
        Return m_objCache.Find(lPortNo)
    End Function

    ''' <summary>The USB device a port number is mapped to, "" when it is not mapped.</summary>
    Public Function GetDeviceString(ByVal lPortNo As Long) As String
        Dim objRec As cUSBPortMappingsRec = GetPort(lPortNo)
        If objRec Is Nothing Then Return String.Empty
        Return objRec.USBPort
    End Function

    ''' <summary>Lists the mapped ports ("port: device", ItemData the port number) after "None" (ItemData 0).</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, cUsrTxt.Txt("None"))
        For Each objRec As cUSBPortMappingsRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.m_lPortNo & ": " & objRec.USBPort, objRec.m_lPortNo)
        Next
    End Sub

End Class
