' A three-value status enum, numbered from 0 in declaration order.
Namespace EposFileImportService

    Public Enum enumWindowsUpdateStatus
        eDisabled
        eEnabled
        eUnknown
    End Enum

End Namespace
