''' <summary>
''' The global options: one row (RowNo 1) of the Options table, read once into a cOptionsRec that
''' GetOption hands out, and written back by SaveOptions.
''' </summary>
Public Class cGlobalOptions
    Inherits cRecordset

    ''' <summary>
    ''' This is one record for the whole process, Nothing until Load runs. Load assigns a new object
    ''' each time, so a caller still holding the previous record keeps its old values.
    ''' </summary>
    Private Shared m_objOptions As cOptionsRec

    Public Sub New()
        MyBase.New("Options")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramGlobalFlagDetails, .Description = "Global Options", .SetupForm = "frmGlobalFlags", .CanSend = True, .CanDelete = True, .CanAddTo = True})
    End Sub

    ''' <summary>True once the options have been read from the database.</summary>
    Public Shared ReadOnly Property OptionsInitalized() As Boolean
        Get
            ' Only Load sets the field, so this turns True on the first GetOption, Cache or
            ' SaveOptions call and then stays True.
            Return m_objOptions IsNot Nothing
        End Get
    End Property

    ''' <summary>The options, read from the database on first use.</summary>
    Public Shared Function GetOption() As cOptionsRec
        Dim objOptions As cOptionsRec = m_objOptions
        ' The field is read once into a local. Only when it is still Nothing does Load read row 1
        ' and store the record, so later calls return the same object without a query.
        If objOptions Is Nothing Then objOptions = Load()
        Return objOptions
    End Function

    ''' <summary>A global flag (the same as cGlobalFlags.GetOption).</summary>
    Public Shared Function GetOption(ByVal eFlag As cGlobalFlags.eFlagOptions) As Boolean
        ' This overload reads cGlobalFlags, not the cOptionsRec held here.
        Return cGlobalFlags.GetOption(eFlag)
    End Function

    Private Shared Function Load() As cOptionsRec
        Dim objOptions As New cOptionsRec
        Dim objRs As New cGlobalOptions
        ' A missing row 1 is not an error: the record keeps a new cOptionsRec's defaults and is
        ' still stored below, so GetOption does not retry the read.
        If objRs.Find("RowNo = 1", True) Then objOptions.InitFromDatabase(objRs)
        ' The recordset is closed whether or not row 1 was found.
        objRs.Close()
        m_objOptions = objOptions
        Return objOptions
    End Function

    ''' <summary>Reads the options again, dropping changes not saved.</summary>
    Public Overrides Sub Cache()
        ' Load's result is discarded; what matters is that the shared record is replaced. Edits
        ' made to the old one through GetOption and not yet saved are no longer what GetOption
        ' returns.
        Load()
    End Sub

    Public Shared Function SaveOptions() As Boolean
        ' When nothing has read the options yet, GetOption loads them first, so this writes back
        ' exactly the values just read.
        Return GetOption().Save()
    End Function

    Public Shared Sub InitKeyGap(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        ' There are eleven entries, each with the same text and data, so a gap of 3 shows "3" with
        ' data 3.
        For iGap As Integer = 0 To 10
            AddComboItem(objCombo.Items, CStr(iGap), iGap)
        Next
    End Sub

    Private Shared Sub InitEnumCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal objEnum As Type)
        ' The Init combo methods below all pass only an enum type, and AddEnumItems fills the list
        ' from its members after the empty start.
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, objEnum)
    End Sub

    Public Shared Sub InitAllergenAndDietarySuitabilityMethod(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eAllergenAndDietarySuitabilityMethod))
    End Sub

    Public Shared Sub InitEmailReceiptTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eEmailReceiptType))
    End Sub

    Public Shared Sub InitEmbeddedBarcodeTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eEmbeddedBarCodeType))
    End Sub

    Public Shared Sub InitFeedBackTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eFeedBackIDType))
    End Sub

    Public Shared Sub InitJournalDisplayCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eJournalDisplay))
    End Sub

    Public Shared Sub InitReceiptSystemCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eReceiptPrintSystem))
    End Sub

    Public Shared Sub InitReceiptTaxFormatCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eNumReceiptTaxFormat))
    End Sub

    Public Shared Sub InitShowTableInfo(ByVal objCombo As CustomControl.ComboBoxEx)
        ' Unlike its neighbours, this one lists an enum of FunctionFlags.cShowTableInfo, not of
        ' cOptionsRec.
        InitEnumCombo(objCombo, GetType(FunctionFlags.cShowTableInfo.eMode))
    End Sub

    Public Shared Sub InitTaxCalcSystem(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eTaxCalcSystem))
    End Sub

    Public Shared Sub InitWIFIManagementCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eWIFIManagementSystem))
    End Sub

    Public Shared Sub InitWebOrdersType(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cOptionsRec.eWebOrdersType))
    End Sub

    ''' <summary>Names each bit of the web order flags after its eNumWebOrderFlags member.</summary>
    Public Shared Sub initWebOrderFlags(ByVal objFlags As CustomControl.FlagsControl)
        ' The descriptions are cleared first, so only the enum's members end up named.
        objFlags.ClearFlagDescriptions()
        For Each eFlag As cOptionsRec.eNumWebOrderFlags In [Enum].GetValues(GetType(cOptionsRec.eNumWebOrderFlags))
            ' The bit number comes from the flag's value: log base 2 gives the bit's position from
            ' 0, and the +1 counts it from 1. A member worth 8 gives log 3 and is named as bit 4.
            objFlags.SetFlagText(CInt(Math.Log(eFlag, 2)) + 1, EnumText(eFlag))
        Next
    End Sub

End Class
