' Field-only result shapes for file, update, image, program and proxy requests. Two naming styles
' coexist: CategoryReturnStruct and ProductReturnStruct use bError and szError, while the other
' result classes use m_bError and m_szError. Categories nest SubCategoryStruct rows, update checks
' nest UpdateFileInfo rows, and image checks nest ImageFileInfo rows tagged with eImageFileType
' and eImageUpdateType.
Namespace FileImport

    Public Class BioTemplateFile

        Public m_arrBioTemplateItems As BioTemplateItem()
        Public m_lClerkID As Long
    End Class

    Public Class BioTemplateItem

        Public m_lFingerID As Long
        Public m_szExistingHash As String
    End Class

    Public Class CategoryReturnStruct

        Public arrSubCategories As SubCategoryStruct()
        Public bError As Boolean
        Public lCategory As Long
        Public szDescription As String
        Public szError As String
    End Class

    Public Class CheckForImagesUpdatesResult

        Public m_arrFiles As ImageFileInfo()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class CheckForUpdatesResult

        Public m_arrFiles As UpdateFileInfo()
        Public m_bError As Boolean
        ''' <summary>
        ''' m_lUpdatesFound is a separate count. Nothing ties it to the length of m_arrFiles, which
        ''' stays Nothing until assigned.
        ''' </summary>
        Public m_lUpdatesFound As Long
        Public m_szError As String
    End Class

    Public Class GetProgramResult

        ''' <summary>
        ''' Program data arrives as two separate arrays, field names and types in m_arrFields and
        ''' raw byte rows in m_arrDataLines, plus m_lLastID.
        ''' </summary>
        Public m_arrDataLines As ProgramDataLine()
        Public m_arrFields As ProgramField()
        Public m_bError As Boolean
        Public m_lLastID As Long
        Public m_szError As String
    End Class

    Public Class HeaderInfo

        Public m_szName As String
        Public m_szVal As String
    End Class

    Public Class ProductReturnStruct

        Public arrProducts As ProductStruct()
        Public bError As Boolean
        Public szError As String
    End Class

    Public Class ProductStruct

        Public dRSize As Double
        Public dSKCost As Double
        Public dSKSize As Double
        Public lCategory As Long
        Public lID As Long
        Public lProductNo As Long
        Public lSubCat As Long
        Public szDescription As String
        Public szRUnit As String
        Public szSKUnit As String
        Public szStockDescription As String
    End Class

    Public Class ProgramDataLine

        Public m_arrBytes As Byte()
    End Class

    Public Class ProgramField

        Public m_szField As String
        Public m_szType As String
    End Class

    Public Class ProxyRequestResult

        ''' <summary>
        ''' The body can be held twice, as m_arrBytes and as m_szData. Failure is spread across
        ''' separate Boolean flags that can each be set on their own, with m_iStatusCode and
        ''' m_dSeconds alongside.
        ''' </summary>
        Public m_arrBytes As Byte()
        Public m_bConnectError As Boolean
        Public m_bError As Boolean
        Public m_bSSLError As Boolean
        Public m_bTimeOut As Boolean
        Public m_bTLSError As Boolean
        Public m_bUnsupportedContentType As Boolean
        Public m_bWebException As Boolean
        Public m_dSeconds As Double
        Public m_iStatusCode As Integer
        Public m_szData As String
        Public m_szError As String
    End Class

    Public Class SubCategoryStruct

        Public lCategory As Long
        Public lSubCatNo As Long
        Public szDescription As String
    End Class

    Public Enum eApplicationID
        ePOS
    End Enum

    ''' <summary>
    ''' A separate type from EposDataImport.eApplicationType; here ePosLink is 0 and SalesPOS is 1.
    ''' </summary>
    Public Enum eApplicationType
        ePosLink
        SalesPOS
    End Enum

    Public Enum eLoginJobCodes
        ClerkMessages
    End Enum

    Public Class ImageFileInfo

        Public m_eImageType As eImageFileType
        Public m_eUpdateType As eImageUpdateType
        Public m_lFileSize As Long
        Public m_szCheckSum As String
        Public m_szFileName As String
    End Class

    Public Class UpdateFileInfo

        Public m_lFileSize As Long
        Public m_lUpdateID As Long
        Public m_szFileName As String
        Public m_szUpdateFolder As String
    End Class

    ''' <summary>
    ''' After the explicit None = 0, each member is one more than the one before it, so PrinterLogo
    ''' is 1 and PLUNotes is 9. Inserting a member shifts every later number.
    ''' </summary>
    Public Enum eImageFileType
        None = 0
        PrinterLogo
        RearDisplay
        ScreenSaver
        TablePlan
        Backdrop
        Kiosk
        KioskScreenSaver
        KeyboardImage
        PLUNotes
    End Enum

    ''' <summary>
    ''' Values are explicit, so an unset m_eUpdateType reads None.
    ''' </summary>
    Public Enum eImageUpdateType
        None = 0
        Update = 1
        Delete = 2
    End Enum

End Namespace
