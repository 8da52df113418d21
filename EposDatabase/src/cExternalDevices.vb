''' <summary>The external devices of the terminal (scanners, card readers, drawers, displays, scales ...): one row a device type with its comms settings.</summary>
Public Class cExternalDevices
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ExternalDevices")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramExtDevices, .Description = "External Devices", .SetupForm = "frmExternalDevices", .HasOffsets = True, .CanAddTo = True})
        m_szOffsetField = "DeviceType"
    End Sub

    ''' <summary>The settings of the device type; a device not set up comes back with comms mode eNone.</summary>
    Public Function GetDeviceRec(ByVal eType As cExternalDevicesRec.eDeviceType) As cExternalDevicesRec
        Dim objRec As New cExternalDevicesRec
        objRec.m_eDeviceType = eType
        Dim objRs As New cExternalDevices
        If MoveToRow(objRs, "DeviceType", CInt(eType), True) Then objRec.InitFromDatabase(objRs)
        objRs.Close()
        Return objRec
    End Function

End Class
