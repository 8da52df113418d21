Public Class cKPKVOptions
    Inherits cRecordset

    ''' <summary>The kitchen printers and kitchen videos there can be.</summary>
    Public Const MaxKP As Integer = 16
    Public Const MaxKV As Integer = 16

    Private Shared ReadOnly m_objCache As New cTableCache(Of cKPKVOptionsRec)(Function() New cKPKVOptions, Function(objRec) OptionKey(objRec.m_eRecType, objRec.m_lOffset), Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    ''' <summary>The redirects in force, by kind: output number to target (read from the kind's redirect file).</summary>
    Private Shared ReadOnly m_colRedirects As New Dictionary(Of ePrinterRecType, Dictionary(Of Integer, Integer))

    Public Sub New()
        MyBase.New("KPKVOptions")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.KPProgramOptions, .Description = "KP Options", .SetupForm = "frmKPKVOptions", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "RecType=" & CInt(cKPKVOptions.ePrinterRecType.KP)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.KVProgramOptions, .Description = "KV Options", .SetupForm = "frmKPKVOptions", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "RecType=" & CInt(cKPKVOptions.ePrinterRecType.KV)})
        m_szOffsetField = "Offset"
    End Sub

    Private Shared Function OptionKey(ByVal eType As ePrinterRecType, ByVal lOffset As Long) As String
        Return CInt(eType) & ":" & lOffset
    End Function

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The options of output iNo of the kind, Nothing when it has none.</summary>
    Public Function FindCache(ByVal eType As ePrinterRecType, ByVal iNo As Integer) As cKPKVOptionsRec
        Return m_objCache.Find(OptionKey(eType, iNo))
    End Function

    ''' <summary>Where output iNo of the kind goes when nothing is set: the printer or kitchen video of the same number.</summary>
    Public Shared Function DefaultMapping(ByVal eType As ePrinterRecType, ByVal iNo As Integer) As Integer
        Return iNo
    End Function

    ''' <summary>Where output iNo of the kind goes now: its redirect when one is in force, else its option's mapping, else the default.</summary>
    Public Function Mapping(ByVal eType As ePrinterRecType, ByVal iNo As Integer) As Integer
        SyncLock m_colRedirects
            Dim colRedirect As Dictionary(Of Integer, Integer) = Nothing
            If m_colRedirects.TryGetValue(eType, colRedirect) AndAlso colRedirect.ContainsKey(iNo) Then Return colRedirect(iNo)
        End SyncLock
        Dim objRec As cKPKVOptionsRec = FindCache(eType, iNo)
        If objRec IsNot Nothing AndAlso objRec.m_iMapping <> 0 Then Return objRec.m_iMapping
        Return DefaultMapping(eType, iNo)
    End Function

    ''' <summary>The redirect file of a kind: KPRedirect.txt, KVRedirect.txt ... under the app path.</summary>
    Private Shared Function RedirectFile(ByVal szAppPath As String, ByVal eType As ePrinterRecType) As String
        Dim szName As String = If(eType = ePrinterRecType.KP, "KP", If(eType = ePrinterRecType.KV, "KV", eType.ToString()))
        Return szAppPath & szName & "Redirect.txt"
    End Function

    ''' <summary>Reads the kind's redirect file ("output,target" lines) into the redirects in force; none when there is no file.</summary>
    Public Shared Sub ReadRedirectors(ByVal szAppPath As String, ByVal eType As ePrinterRecType)
        Dim colRedirect As New Dictionary(Of Integer, Integer)
        Dim szFile As String = RedirectFile(szAppPath, eType)
        If IO.File.Exists(szFile) Then
            For Each szLine As String In IO.File.ReadAllLines(szFile)
                Dim arrParts() As String = szLine.Split(","c)
                If arrParts.Length = 2 AndAlso IsNumeric(arrParts(0)) AndAlso IsNumeric(arrParts(1)) Then colRedirect(CInt(arrParts(0))) = CInt(arrParts(1))
            Next
        End If
        SyncLock m_colRedirects
            m_colRedirects(eType) = colRedirect
        End SyncLock
    End Sub

    ''' <summary>True when a redirect of the kind is in force.</summary>
    Public Shared Function RedirectActive(ByVal eType As ePrinterRecType) As Boolean
        SyncLock m_colRedirects
            Return m_colRedirects.ContainsKey(eType) AndAlso m_colRedirects(eType).Count > 0
        End SyncLock
    End Function

    ''' <summary>Ends the kind's redirect: deletes its file and forgets it.</summary>
    Public Shared Sub DeleteRedirector(ByVal szAppPath As String, ByVal eType As ePrinterRecType)
        Dim szFile As String = RedirectFile(szAppPath, eType)
        If IO.File.Exists(szFile) Then IO.File.Delete(szFile)
        SyncLock m_colRedirects
            m_colRedirects.Remove(eType)
        End SyncLock
    End Sub

    ''' <summary>Names the bits of an option's Flags1 (bit n + 1 the eFlags1 member of value n).</summary>
    Public Shared Sub InitFlagDescriptions(ByVal eType As ePrinterRecType, ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, [Enum].GetValues(GetType(cKPKVOptionsRec.eFlags1)).Cast(Of Object).Select(Function(objFlag) EnumText(objFlag)).ToArray())
    End Sub

    Public Class cKPKVOptionsRec

        Public Enum eFlags1
            eBannerCovers
            eClerkHasEcrBasedDefaultFloorPlan
            eConsolidateKV
            eNoW_NotAsWaiting
            eOverriddenGlobalVideo
            eSendIgnorePriority
            eWantKPCats
            KpCategory
            KpConsolidate
            KpPrintIfForced
            KpSeatsInSeatingNumberOrder
        End Enum

        Public m_eRecType As ePrinterRecType
        Public m_lOffset As Long
        ''' <summary>Where the output goes: a printer or kitchen video number, -1 the local receipt printer, 0 none.</summary>
        Public m_iMapping As Integer
        Public m_lFlags1 As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_eRecType = CType(objRs.IntValue("RecType"), ePrinterRecType)
            m_lOffset = objRs.LongValue("Offset")
            m_iMapping = objRs.IntValue("Mapping")
            m_lFlags1 = objRs.LongValue("Flags1")
        End Sub

        ''' <summary>A Flags1 option: bit n + 1 holds the eFlags1 member of value n.</summary>
        Public Function GetFlag(ByVal eFlag As eFlags1) As Boolean
            Return BitSet(m_lFlags1, CInt(eFlag) + 1)
        End Function

    End Class

    ''' <summary>
    ''' The kind of output a KP/KV option, mapping or redirect is for: 1 kitchen printers, 2 kitchen videos (the
    ''' numbers 003 passes as they are). The other names 003 gives those kinds share their values.
    ''' </summary>
    Public Enum ePrinterRecType
        ReceiptPrinter
        KP
        KV
        eOrderPrinters
        eInvoicePrinters
        eReceipt = ReceiptPrinter
        eKP = KP
        eKpPrinter = KP
        eprtKP = KP
        eKitchen = KP
        Kitchen1 = KP
        Kitchen_Printer = KP
        eOption_Kitchen_Printer = KP
        ePrinter = KP
        eKV = KV
        eKitchenVideo = KV
        eprtKV = KV
        eKVM2 = KV
        Kitchen_Video = KV
        eOption_KitchenVideo = KV
    End Enum

End Class
