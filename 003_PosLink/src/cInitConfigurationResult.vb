''' <summary>
''' Flags reporting how configuration setup ended: success, reboot, cancel, new install.
''' </summary>
Public Class cInitConfigurationResult
    Public m_bResult As Boolean
    Public m_bReboot As Boolean
    Public m_bCancelPressed As Boolean
    Public m_bNewInstall As Boolean
End Class
