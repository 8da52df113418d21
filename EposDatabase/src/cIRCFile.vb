''' <summary>
''' The IRC file: one row a terminal of the site (number, name, address, location, VLAN, master and on-line
''' state, version, mode ...), kept up to date from the terminals' broadcasts. cECRRec reads a row.
''' </summary>
Public Class cIRCFile
    Inherits cRecordset

    ''' <summary>A terminal of the file, as code that holds a terminal by this name takes one: its record.</summary>
    Public Class cTerminalRec

        Public Property Ecr As cECRRec

        ''' <summary>A terminal record (Nothing stays Nothing).</summary>
        Public Shared Widening Operator CType(ByVal objEcr As cECRRec) As cTerminalRec
            If objEcr Is Nothing Then Return Nothing
            Return New cTerminalRec With {.Ecr = objEcr}
        End Operator

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cECRRec)(Function() New cIRCFile, Function(objRec) objRec.EcrNo, Sub(objRec, objRs) objRec.InitFromIRCDatabase(objRs))

    Public Sub New()
        MyBase.New("IRC")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramIRCLocation, .Description = "Terminals", .SetupForm = "frmIRC", .HasOffsets = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "EcrNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>Makes current the row of the terminal, or (lEcrNo -1, as the terminal lists ask) every terminal's by number; False when there is none.</summary>
    Public Overloads Function Find(ByVal lEcrNo As Long, ByVal bReadOnly As Boolean) As Boolean
        Return Query("SELECT * FROM IRC WHERE EcrNo = @p0 OR @p0 = -1 ORDER BY EcrNo", bReadOnly, lEcrNo) AndAlso Not EOF
    End Function

    ''' <summary>Removes the terminal's rows from the IRC file: how many there were (-1 when the delete failed).</summary>
    Public Function RemoveTerminal(ByVal iEcrNo As Integer) As Long
        Dim lCount As Long = 0
        If Query("SELECT COUNT(*) AS RowCount FROM IRC WHERE EcrNo = @p0", True, iEcrNo) AndAlso Not EOF Then lCount = LongValue("RowCount")
        Close()
        m_objCache.Clear()
        If Not Query("DELETE FROM IRC WHERE EcrNo = @p0", False, iEcrNo) Then Return -1
        Return lCount
    End Function

    ''' <summary>The terminal, Nothing when the file holds none.</summary>
    Public Function FindCache(ByVal lEcrNo As Long) As cECRRec
        Return m_objCache.Find(lEcrNo)
    End Function

    ''' <summary>The terminals by number, read again from the file when bReload.</summary>
    Public Function GetCache(ByVal bReload As Boolean) As Hashtable
        If bReload Then m_objCache.Load()
        Return m_objCache.ToHashtable()
    End Function

    ''' <summary>The terminals by number: every one, or (bOnlineOnly) those on line.</summary>
    Public Function GetAllIRCCache(ByVal bOnlineOnly As Boolean) As Hashtable
        Dim colEcrs As Hashtable = m_objCache.ToHashtable()
        If bOnlineOnly Then
            For Each objRec As cECRRec In m_objCache.Items.Values
                If Not objRec.OnLine Then colEcrs.Remove(CLng(objRec.EcrNo))
            Next
        End If
        Return colEcrs
    End Function

    ''' <summary>The terminal of a list item's data: this terminal itself, or its record in the file.</summary>
    Public Shared Function FindTerminal(ByVal objEcrNo As Object, ByVal objThisEcr As cECRRec) As cECRRec
        Dim lEcrNo As Long = CLng(objEcrNo)
        If objThisEcr IsNot Nothing AndAlso objThisEcr.EcrNo = lEcrNo Then Return objThisEcr
        Return New cIRCFile().FindCache(lEcrNo)
    End Function

    ''' <summary>The master terminal of the location (any location when it is 0 or less), Nothing when there is none.</summary>
    Public Function FindMasterTerminal(ByVal iLocation As Integer) As cECRRec
        Return m_objCache.Items.Values.Cast(Of cECRRec).FirstOrDefault(Function(objRec) objRec.IsMaster AndAlso (iLocation <= 0 OrElse objRec.EcrLocation = iLocation))
    End Function

    ''' <summary>Fills a terminal record from the current row.</summary>
    Public Sub InitEcrRec(ByVal objEcr As cECRRec)
        objEcr.InitFromIRCDatabase(Me)
    End Sub

    ''' <summary>
    ''' Opens the terminals that match: one terminal (lEcrNo) or all (-1), only those on line, only those of a
    ''' location (-1 any), only those on this terminal's VLAN, in number order unless bInFileOrder; True when one is found.
    ''' </summary>
    Private Function FindTerminals(ByVal lEcrNo As Long, ByVal bOnlineOnly As Boolean, ByVal lLocation As Long, ByVal objVLanOf As cECRRec, Optional ByVal bInFileOrder As Boolean = False) As Boolean
        Dim szWhere As String = "(@p0 < 0 OR EcrNo = @p0) AND (@p1 = 0 OR EcrOnLine = 1) AND (@p2 < 0 OR Location = @p2) AND (@p3 < 0 OR VLanNo = @p3)"
        Return Query("SELECT * FROM IRC WHERE " & szWhere & If(bInFileOrder, String.Empty, " ORDER BY EcrNo"), True, lEcrNo, bOnlineOnly, lLocation, If(objVLanOf Is Nothing, -1, objVLanOf.VLan)) AndAlso Not EOF
    End Function

    ''' <summary>Opens the terminals on line (one, or all for -1), by number or in file order; True when one is found.</summary>
    Public Function FindOnlineEcrs(Optional ByVal lEcrNo As Long = -1, Optional ByVal bOrderByEcrNo As Boolean = True) As Boolean
        Return FindTerminals(lEcrNo, True, -1, Nothing, Not bOrderByEcrNo)
    End Function

    ''' <summary>Opens the terminals on line in a location; True when one is found.</summary>
    Public Function FindOnlineEcrsByLocation(Optional ByVal lEcrNo As Long = -1, Optional ByVal lLocation As Long = 0) As Boolean
        Return FindTerminals(lEcrNo, True, lLocation, Nothing)
    End Function

    ''' <summary>Opens the terminals of a location (-1 any), on or off line, with bSameVLan only those on this terminal's VLAN.</summary>
    Public Function FindWithLocation(ByVal lEcrNo As Long, ByVal lLocation As Long, ByVal bSameVLan As Boolean, ByVal objThisEcr As cECRRec) As Boolean
        Return FindTerminals(lEcrNo, False, lLocation, If(bSameVLan, objThisEcr, Nothing))
    End Function

    ''' <summary>Writes a terminal's details to the current row.</summary>
    Private Sub WriteEcr(ByVal objEcr As cECRRec)
        SetFields("EcrNo", objEcr.EcrNo)
        SetFields("Description", objEcr.Description)
        SetFields("IpAddress", objEcr.IPAddress)
        SetFields("HostName", objEcr.HostName)
        SetFields("IsMaster", objEcr.IsMaster)
        SetFields("IsHandHeld", objEcr.IsHandHeld)
        SetFields("Location", objEcr.EcrLocation)
        SetFields("VLanNo", objEcr.VLan)
        SetFields("LicenceNo", objEcr.LicenceNo)
        SetFields("PosLinkVersion", objEcr.PosLinkVersion)
        SetFields("ReceiptPrinter", objEcr.ReceiptPrinter)
        SetFields("LastTrackStoredTime", objEcr.LastTableStoredTime)
        SetFields("Platform", objEcr.Platform)
        SetFields("SoftwareFrameWork", objEcr.SoftwareFrameWork)
        SetFields("PosMode", objEcr.PosMode)
        SetFields("DefaultKeyboardLevel", objEcr.DefaultKeyboardLevel)
        SetFields("DefaultPriceLevel", objEcr.DefaultPriceLevel)
    End Sub

    ''' <summary>Writes the terminal to its row (adding it when the file has none), on line or not; True when written.</summary>
    Public Function SaveEcrRec(ByVal objEcr As cECRRec, ByVal bOnLine As Boolean) As Boolean
        If Find(objEcr.EcrNo, False) Then
            Edit()
        Else
            AddNew()
        End If
        WriteEcr(objEcr)
        SetFields("EcrOnLine", bOnLine)
        Dim bOK As Boolean = Update()
        Close()
        m_objCache.Clear()
        Return bOK
    End Function

    ''' <summary>Writes a terminal's details to the current row (made current by Find).</summary>
    Public Function UpdateFromEcrRec(ByVal objEcr As cECRRec) As Boolean
        If EOF Then Return False
        WriteEcr(objEcr)
        SetFields("EcrOnLine", objEcr.OnLine)
        m_objCache.Clear()
        Return Update()
    End Function

    ''' <summary>Stores the terminal a broadcast describes (the fields cECRRec.DecodePacket reads), on line: it has just been heard from.</summary>
    Public Function DecodePacket(ByVal arrFields As IList) As Boolean
        Dim objEcr As New cECRRec
        objEcr.DecodePacket(arrFields)
        If objEcr.EcrNo < 1 Then Return False
        Return SaveEcrRec(objEcr, True)
    End Function

    ''' <summary>No terminal is master any more (a new master is about to be written).</summary>
    Public Function ClearAllMasters() As Boolean
        m_objCache.Clear()
        Return Execute("UPDATE IRC SET IsMaster = 0", True)
    End Function

    ''' <summary>Marks the terminal off line in the file.</summary>
    Public Shared Function TakeOffLine(ByVal objEcr As cECRRec) As Boolean
        Dim objRs As New cIRCFile
        Dim bOK As Boolean = objRs.Find(objEcr.EcrNo, False)
        If bOK Then
            objRs.SetFields("EcrOnLine", False)
            bOK = objRs.Update()
        End If
        objRs.Close()
        m_objCache.Clear()
        Return bOK
    End Function

    ''' <summary>Lists the terminals after szNoneText (ItemData lNoneData); this terminal is listed even before the file holds it.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String, ByVal lNoneData As Long, ByVal objThisEcr As cECRRec)
        StartCombo(objCombo.Items, String.Empty)
        If Not String.IsNullOrEmpty(szNoneText) Then AddComboItem(objCombo.Items, szNoneText, lNoneData)
        Dim colEcrs As SortedList = m_objCache.Sorted()
        If objThisEcr IsNot Nothing AndAlso objThisEcr.EcrNo > 0 AndAlso Not colEcrs.ContainsKey(CLng(objThisEcr.EcrNo)) Then colEcrs.Add(CLng(objThisEcr.EcrNo), objThisEcr)
        For Each objRec As cECRRec In colEcrs.Values
            AddComboItem(objCombo.Items, objRec.EcrNo & " " & objRec.Description, CLng(objRec.EcrNo))
        Next
    End Sub

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal objThisEcr As cECRRec)
        InitCombo(objCombo, String.Empty, 0, objThisEcr)
    End Sub

End Class
