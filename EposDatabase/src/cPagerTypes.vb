''' <summary>The pager systems (PagerTypes table) and their cache.</summary>
Public Class cPagerTypes
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PagerTypes")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPagerTypes, .Description = "Pager Types", .SetupForm = "frmPagerTypes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PagerTypeOffset"
    End Sub

    ''' <summary>A pager system: a row of PagerTypes.</summary>
    Public Class cPagerTypesRec

        Public m_lOffset As Long
        Public m_eDeviceType As ePagerDeviceType
        Public m_eCommsType As ePagerCommsType
        Public m_iAttachedToDevice As Integer
        Public m_iComPort As Integer
        Public m_iBaudRate As Integer
        Public m_iDataBits As Integer
        Public m_eParity As System.IO.Ports.Parity
        Public m_eStopBits As System.IO.Ports.StopBits
        Public Property Description As String = String.Empty
        Public Property ipAddress As String = String.Empty
        Public Property Token As String = String.Empty
        Public Property PagerModeNo As Integer
        Public Property SystemID As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("PagerTypeOffset")
            Description = objRs.StringValue("Description")
            m_eDeviceType = CType(objRs.IntValue("DeviceType"), ePagerDeviceType)
            m_eCommsType = CType(objRs.IntValue("CommsType"), ePagerCommsType)
            m_iAttachedToDevice = objRs.IntValue("AttachedToDevice")
            m_iComPort = objRs.IntValue("ComPort")
            m_iBaudRate = objRs.IntValue("BaudRate")
            m_iDataBits = objRs.IntValue("DataBits")
            m_eParity = CType(objRs.IntValue("Parity"), System.IO.Ports.Parity)
            m_eStopBits = CType(objRs.IntValue("StopBits"), System.IO.Ports.StopBits)
            ipAddress = objRs.StringValue("IPAddress")
            Token = objRs.StringValue("Token")
            PagerModeNo = objRs.IntValue("PagerMode")
            SystemID = objRs.LongValue("SystemID")
        End Sub

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPagerTypesRec)(Function() New cPagerTypes, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lOffset As Long) As cPagerTypesRec
        Return m_objCache.Find(lOffset)
    End Function

    ''' <summary>Lists the pager systems (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cPagerTypesRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lOffset)
        Next
    End Sub

    ''' <summary>Lists the ways a pager system is reached (ItemData the value), one line a value.</summary>
    Public Shared Sub InitPagerCommsType(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddComboItem(objCombo.Items, cUsrTxt.Txt("Com Port"), CInt(ePagerCommsType.ComPort))
        AddComboItem(objCombo.Items, cUsrTxt.Txt("Network"), CInt(ePagerCommsType.Network))
    End Sub

    ''' <summary>Lists the kinds of pager system (ItemData the value).</summary>
    Public Shared Sub InitPagerTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(ePagerDeviceType))
    End Sub

    ''' <summary>
    ''' Lists the pager modes of a kind of system: none, and for the systems that send the mode as the page's
    ''' message number (PlusPaging, classic pagers) the numbers 1 to MAX_PAGER_MODE.
    ''' </summary>
    Public Shared Sub InitPagerModeCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal eDeviceType As ePagerDeviceType)
        StartCombo(objCombo.Items, String.Empty)
        AddComboItem(objCombo.Items, EnumText(ePagerMode.None), CInt(ePagerMode.None))
        If eDeviceType = ePagerDeviceType.PlusPaging OrElse eDeviceType = ePagerDeviceType.classicPager Then
            For iMode As Integer = 1 To MAX_PAGER_MODE
                AddComboItem(objCombo.Items, cUsrTxt.Txt("Mode") & " " & iMode, iMode)
            Next
        End If
    End Sub

    ' How a pager system is reached; the names of one way share its value.
    Public Enum ePagerCommsType
        ComPort = 0
        ePagerComport = 0
        Network = 1
        ePagerIPAddress = 1
    End Enum

    Public Enum ePagerDeviceType
        classicPager
        CloudGuest
        ePagerHoneyWellGenius
        eSpeedLinkPager
        eUrbanAirship
        PlusPaging
        standardCPG
    End Enum

    ''' <summary>The highest pager mode offered: the mode is sent as the page's message number.</summary>
    Public Const MAX_PAGER_MODE As Integer = 9

    ' 003 names no member of this enum but the zero value; the other modes are numbers.
    Public Enum ePagerMode
        None
    End Enum

    ''' <summary>Deletes the current row (a pager system); False when there is none.</summary>
    Public Function Delete() As Boolean
        If EOF Then Return False
        Dim lOffset As Long = LongValue("PagerTypeOffset")
        m_objCache.Clear()
        Return Query("DELETE FROM " & TableName & " WHERE PagerTypeOffset=@p0", False, lOffset)
    End Function

End Class
