''' <summary>
''' Holds one kitchen video unit's settings. InitFromDatabase copies a recordset row's columns into
''' the public fields and properties, casts the stored model, comms type and backup method numbers
''' to their enums, and splits PrinterFlags1 into the four flag properties.
''' FormattedDescriptionWithNumber builds the display text, and the shared InitBackupMethodCombo
''' lists the backup methods in a combo.
''' </summary>
Public Class cKitchenVideoRec

    Public m_iAttachedToEcr As Integer
    Public m_lBaudRate As Long
    Public m_lCommPort As Long
    Public m_lKVNo As Long
    Public m_lBackupPrinterNo As Long
    Public m_eModelNo As cKitchenVideo.eNumKVModels
    Public m_eCommsType As cKitchenVideo.eNumCommsType
    Public m_eBackupMethod As eKVBackupMethod
    Public Property Description As String = String.Empty
    Public Property IPAddress As String = String.Empty
    Public Property Timeout As Integer
    ' The options of PrinterFlags1, bit 1 first (named by cKitchenVideo.InitFlagDescriptions).
    Public Property MasterKV As Boolean
    Public Property AutoBackupRedirect As Boolean
    Public Property ShowPrice As Boolean
    Public Property DisableKPRedirect As Boolean

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lKVNo = objRs.LongValue("KVNo")
        Description = objRs.StringValue("Description")
        IPAddress = objRs.StringValue("IPAddress")
        ' CType on an Integer accepts any stored number, even one that no enum member has, so an
        ' unknown model, comms type or backup method passes through unchecked.
        m_eModelNo = CType(objRs.IntValue("ModelNo"), cKitchenVideo.eNumKVModels)
        m_eCommsType = CType(objRs.IntValue("CommsType"), cKitchenVideo.eNumCommsType)
        m_iAttachedToEcr = objRs.IntValue("AttachedToECR")
        m_lCommPort = objRs.LongValue("CommPort")
        m_lBaudRate = objRs.LongValue("BaudRate")
        Timeout = objRs.IntValue("Timeout")
        m_eBackupMethod = CType(objRs.IntValue("BackupMethod"), eKVBackupMethod)
        m_lBackupPrinterNo = objRs.LongValue("BackupPrinterNo")
        Dim lFlags As Long = objRs.LongValue("PrinterFlags1")
        MasterKV = BitSet(lFlags, 1)
        AutoBackupRedirect = BitSet(lFlags, 2)
        ShowPrice = BitSet(lFlags, 3)
        DisableKPRedirect = BitSet(lFlags, 4)
    End Sub

    Public ReadOnly Property FormattedDescriptionWithNumber() As String
        Get
            ' With m_lKVNo 3 and Description "Grill" this gives "3 - Grill"; an empty description
            ' leaves "3 - ".
            Return m_lKVNo & " - " & Description
        End Get
    End Property

    Public Shared Sub InitBackupMethodCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eKVBackupMethod))
    End Sub

    ''' <summary>
    ''' Members take the values 0 to 4 in order, and the BackupMethod column stores that number, so
    ''' inserting or reordering members changes what stored rows mean.
    ''' </summary>
    Public Enum eKVBackupMethod
        None
        eKVBackup
        ePrinterBackup
        Local
        Remote
    End Enum

End Class
