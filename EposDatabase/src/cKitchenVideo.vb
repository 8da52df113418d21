Public Class cKitchenVideo
    Inherits cRecordset

    Private Shared ReadOnly m_arrFlags1() As String = {"Master KV", "Auto Backup Redirect", "Show Price", "Disable KP Redirect"}

    Private Shared ReadOnly m_objCache As New cTableCache(Of cKitchenVideoRec)(Function() New cKitchenVideo, Function(objRec) objRec.m_lKVNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("KitchenVideoNetwork")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramKitchenVideo, .Description = "Kitchen Videos", .SetupForm = "frmKitchenVideoNetwork", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "KVNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lKVNo As Long) As cKitchenVideoRec
        Return m_objCache.Find(lKVNo)
    End Function

    ''' <summary>The kitchen videos by number.</summary>
    Public Function GetCache() As Hashtable
        Return m_objCache.ToHashtable()
    End Function

    ''' <summary>The first kitchen video of the model, Nothing when there is none.</summary>
    Public Function GetKVForType(ByVal eModel As eNumKVModels) As cKitchenVideoRec
        Return m_objCache.Items.Values.Cast(Of cKitchenVideoRec).FirstOrDefault(Function(objRec) objRec.m_eModelNo = eModel)
    End Function

    ''' <summary>True while a query's rows are held (between Find or Open and Close).</summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return RecordCount > 0
        End Get
    End Property

    ''' <summary>What a KV slot maps to: its kitchen video's number and name.</summary>
    Public Shared Function GetKVMappingDesc(ByVal lKVNo As Long) As String
        If lKVNo <= 0 Then Return cUsrTxt.Txt("Not Mapped")
        Dim objRec As cKitchenVideoRec = New cKitchenVideo().FindCache(lKVNo)
        If objRec Is Nothing Then Return "KV " & lKVNo
        Return objRec.FormattedDescriptionWithNumber
    End Function

    ''' <summary>Lists the kitchen videos other than lExcludeKVNo, after "None" (ItemData 0) with bAddNone.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal lExcludeKVNo As Long, ByVal bAddNone As Boolean)
        StartCombo(objCombo.Items, If(bAddNone, cUsrTxt.Txt("None"), String.Empty))
        For Each objRec As cKitchenVideoRec In m_objCache.Items.Values
            If objRec.m_lKVNo <> lExcludeKVNo Then AddComboItem(objCombo.Items, objRec.FormattedDescriptionWithNumber, objRec.m_lKVNo)
        Next
    End Sub

    ''' <summary>Fills each combo with "Default" (-1), "Not Mapped" (0) and the kitchen videos; the last two arguments are those two texts.</summary>
    Public Sub InitKVCombos(ByVal ParamArray arrArgs() As Object)
        Dim szNotMapped As String = CStr(arrArgs(arrArgs.Length - 2))
        Dim szDefault As String = CStr(arrArgs(arrArgs.Length - 1))
        For iCombo As Integer = 0 To arrArgs.Length - 3
            Dim objCombo As CustomControl.ComboBoxEx = CType(arrArgs(iCombo), CustomControl.ComboBoxEx)
            StartCombo(objCombo.Items, String.Empty)
            AddComboItem(objCombo.Items, szDefault, -1L)
            AddComboItem(objCombo.Items, szNotMapped, 0L)
            For Each objRec As cKitchenVideoRec In m_objCache.Items.Values
                AddComboItem(objCombo.Items, objRec.FormattedDescriptionWithNumber, objRec.m_lKVNo)
            Next
        Next
    End Sub

    ''' <summary>Lists the kitchen videos a KV slot can map to, after "Not Mapped" (0).</summary>
    Public Sub InitKVMappingsCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitCombo(objCombo, -1, False)
        objCombo.Items.Insert(0, New CustomControl.ComboBoxExItem(cUsrTxt.Txt("Not Mapped"), 0L))
    End Sub

    Public Shared Sub InitPrinterModels(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eNumKVModels))
    End Sub

    ''' <summary>Names the bits of PrinterFlags1.</summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, m_arrFlags1)
    End Sub

    Public Enum eNumCommsType
        eNumTCP
        eRS232
        eTCPIP
        eTCPPort
    End Enum

    Public Enum eNumKVModels
        None
        eKV2
        eKV_INTELLISTREAM
        eKV_QSR_PRP
        eKV_REMOTE
        eKV_TST_PRP
        eKVM2
        eKVQSR
        eLANPLINK_KV
        eLANSpectrum
        eMarotroneModel
        eMobiPrint3
        eModel10X
        eNumModelSTK
        eQSR4
        KV
        KVWithName
        Model2
        XTria
    End Enum

End Class
