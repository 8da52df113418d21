Public Class cKitchenVideoRec

    Public Enum eKVBackupMethod
        None
        eKVBackup
        ePrinterBackup
        Local
        Remote
    End Enum

End Class
