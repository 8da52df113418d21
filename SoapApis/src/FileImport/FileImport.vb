Namespace FileImport

    Public Class BioTemplateFile
    End Class

    Public Class BioTemplateItem
    End Class

    Public Class CategoryReturnStruct
    End Class

    Public Class CheckForImagesUpdatesResult
    End Class

    Public Class CheckForUpdatesResult
    End Class

    Public Class GetProgramResult
    End Class

    Public Class HeaderInfo
    End Class

    Public Class ProductReturnStruct
    End Class

    Public Class ProxyRequestResult
    End Class

    Public Enum eApplicationID
        ePOS
    End Enum

    Public Enum eApplicationType
        ePosLink
        SalesPOS
    End Enum

    Public Enum eLoginJobCodes
        ClerkMessages
    End Enum

End Namespace
