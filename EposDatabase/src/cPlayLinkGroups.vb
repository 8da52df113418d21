''' <summary>The PlayLink groups of PLUs (PlayLinkGroups table) and their cache.</summary>
Public Class cPlayLinkGroups
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PlayLinkGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPlayLinkGroups, .Description = "PlayLink Groups", .SetupForm = "frmPlayLinkGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>A PlayLink group of PLUs: the capacity each unit sold takes and the deposit it asks.</summary>
    Public Class cPlayLinkGroupsRec

        ''' <summary>
        ''' This is the group's number. The shared cache is keyed on it and the combo lists it as
        ''' item data.
        ''' </summary>
        Public m_iOffset As Integer
        Public Property Description As String = String.Empty
        Public Property CapacityUnit As Integer
        Public Property DepositType As eDepositType
        Public Property DepositValue As Double

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_iOffset = objRs.IntValue("Offset")
            Description = objRs.StringValue("Description")
            CapacityUnit = objRs.IntValue("CapacityUnit")
            DepositType = CType(objRs.IntValue("DepositType"), eDepositType)
            ' DepositValue is read from the DepositPerc column for every deposit type.
            DepositValue = objRs.DoubleValue("DepositPerc")
        End Sub

        ''' <summary>
        ''' Positions 0 to 4 are the numbers stored in the DepositType column, and
        ''' InitDepositTypeCombo lists the members from this enum.
        ''' </summary>
        Public Enum eDepositType
            eNone
            eAmount
            ePercentage
            ePercentageAmount
            eQty
        End Enum

    End Class

    ''' <summary>
    ''' The groups' cache is shared by every instance. It is keyed by m_iOffset and filled through
    ''' InitFromDatabase.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cPlayLinkGroupsRec)(Function() New cPlayLinkGroups, Function(objRec) objRec.m_iOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' Empties the whole shared cache whatever objKey holds.
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal iOffset As Integer) As cPlayLinkGroupsRec
        Return m_objCache.Find(iOffset)
    End Function

    ''' <summary>Lists how a group's deposit is worked out.</summary>
    Public Shared Sub InitDepositTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        ' An empty none text is passed, so the list holds only the deposit types.
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cPlayLinkGroupsRec.eDepositType))
    End Sub

End Class
