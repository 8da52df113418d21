Public Class cKitchenVideoRec

    Public m_iAttachedToEcr As Integer
    Public m_lBaudRate As Long
    Public m_lCommPort As Long
    Public m_lKVNo As Long

    Public Enum eKVBackupMethod
        None
        eKVBackup
        ePrinterBackup
        Local
        Remote
    End Enum

End Class
