''' <summary>The medias (ways of payment): type, drawer, tender limits, currency, rounding and the Flags2 options.</summary>
Public Class cMedia
    Inherits cRecordset

    ''' <summary>What a tender over the amount due becomes.</summary>
    Public Enum eOverTenderingType
        eGiveChange
        eTreatAsTip
        eNotAllowed
    End Enum

    ''' <summary>The payment kinds of the online store a media can be mapped to.</summary>
    Public Enum eLiveStoreMedia
        eNone
        eCash
        eCard
        eVoucher
        eAccount
    End Enum

    ''' <summary>The option each bit of a media's Flags2 holds, bit 1 first (read by cMediaRec).</summary>
    Private Shared ReadOnly m_arrFlags2() As String = {"Auto Populate Cash Declaration", "Dont Show In Cash Lift", "Third Party Payment", "Web Order Media",
        "No Move On Split Bill", "Remove All Adjustments", "Not Allowed With Deposit Received", "Not Allowed With Ledger Settlements", "Prohibit Cash Drawer",
        "No EFT Device Selection"}

    Private Shared ReadOnly m_objCache As New cTableCache(Of cMediaRec)(Function() New cMedia, Function(objRec) objRec.m_lMediaNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Medias")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMedias, .Description = "Medias", .SetupForm = "frmMedias", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "MediaNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lMediaNo As Long) As cMediaRec
        Return m_objCache.Find(lMediaNo)
    End Function

    ''' <summary>The medias by number.</summary>
    Public Function GetCache() As Hashtable
        Return m_objCache.ToHashtable()
    End Function

    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    ''' <summary>The first media of the type, Nothing when there is none.</summary>
    Public Function FindMediaType(ByVal eType As cMediaRec.eNumMediaTypes) As cMediaRec
        Return m_objCache.Items.Values.Cast(Of cMediaRec).FirstOrDefault(Function(objRec) objRec.MediaType = eType)
    End Function

    ''' <summary>True when a media has a drawer lift value, so the drawer totals must be checked for a cash lift.</summary>
    Public Function CashLiftCheckRequired() As Boolean
        Return m_objCache.Items.Values.Cast(Of cMediaRec).Any(Function(objRec) objRec.m_dDrawerLiftValue > 0)
    End Function

    ''' <summary>Writes a new exchange rate and its date to the current row; True when written.</summary>
    Public Function UpdateCurrencyData(ByVal dRate As Double, ByVal dtTradeDate As Date) As Boolean
        SetFields("ExchRate", dRate)
        SetFields("ExchUpdateDate", dtTradeDate)
        m_objCache.Clear()
        Return Update()
    End Function

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cMediaRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lMediaNo)
        Next
    End Sub

    ''' <summary>Lists the medias (number, description) in a ListView or ListBoxEx.</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        For Each objRec As cMediaRec In m_objCache.Items.Values
            AddListItem(objList, objRec.m_lMediaNo, objRec.Description)
        Next
    End Sub

    Private Shared Sub InitEnumCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal objEnum As Type)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, objEnum)
    End Sub

    Public Sub InitMediaTypesCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cMediaRec.eNumMediaTypes))
    End Sub

    Public Sub InitMediaRoundingCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cMediaRec.eNumMediaRounding))
    End Sub

    Public Sub InitSaleTypesCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(cMediaRec.enumRefundUsage))
    End Sub

    Public Sub InitOverTenderingCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(eOverTenderingType))
    End Sub

    Public Sub InitLiveStoreMediaCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitEnumCombo(objCombo, GetType(eLiveStoreMedia))
    End Sub

    Public Sub InitFlagDescriptions(ByVal iFlagsNo As Integer, ByVal objFlags As CustomControl.FlagsControl)
        If iFlagsNo = 2 Then SetFlagTexts(objFlags, m_arrFlags2)
    End Sub

End Class
