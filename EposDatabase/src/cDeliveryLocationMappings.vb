''' <summary>The delivery location codes of web orders, each mapped to a table (or another track) by type and number.</summary>
Public Class cDeliveryLocationMappings
    Inherits cRecordset

    Public Class cDeliveryLocationMappingsRec

        Public Enum eMappingType
            eTable
            ValueDeliveryTable
        End Enum

        Public m_lOffset As Long
        Public Property MappingType As eMappingType
        Public Property MappingOffset As Long
        Public Property Code As String = String.Empty
        Public Property DeliveryLocation As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            MappingType = CType(objRs.IntValue("MappingType"), eMappingType)
            MappingOffset = objRs.LongValue("MappingOffset")
            Code = objRs.StringValue("Code")
            DeliveryLocation = objRs.StringValue("DeliveryLocation")
        End Sub

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cDeliveryLocationMappingsRec)(Function() New cDeliveryLocationMappings, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("DeliveryLocationMappings")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramDeliveryLocationMappings, .Description = "Delivery Location Mappings", .SetupForm = "frmDeliveryLocationMappings", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The mapping of a delivery location code (case ignored), Nothing when there is none.</summary>
    Public Function FindCacheFromCode(ByVal szCode As String) As cDeliveryLocationMappingsRec
        If String.IsNullOrEmpty(szCode) Then Return Nothing
        For Each objRec As cDeliveryLocationMappingsRec In m_objCache.Items.Values
            If String.Equals(objRec.Code, szCode, StringComparison.OrdinalIgnoreCase) Then Return objRec
        Next
        Return Nothing
    End Function

    ''' <summary>The mapping of a table (or other track) by its type and number, Nothing when there is none.</summary>
    Public Function FindCacheFromType(ByVal eType As cDeliveryLocationMappingsRec.eMappingType, ByVal lMappingOffset As Long) As cDeliveryLocationMappingsRec
        For Each objRec As cDeliveryLocationMappingsRec In m_objCache.Items.Values
            If objRec.MappingType = eType AndAlso objRec.MappingOffset = lMappingOffset Then Return objRec
        Next
        Return Nothing
    End Function

    ''' <summary>Sets the code and location of a table's mapping, adding the mapping when the table has none and a code is given.</summary>
    Public Function UpdateMappingFromCode(ByVal eType As cDeliveryLocationMappingsRec.eMappingType, ByVal lMappingOffset As Long, ByVal szLocation As String, ByVal szCode As String) As Boolean
        Dim objRec As cDeliveryLocationMappingsRec = FindCacheFromType(eType, lMappingOffset)
        If objRec IsNot Nothing AndAlso MoveToRow(Me, "Offset", objRec.m_lOffset) Then
            Edit()
        ElseIf String.IsNullOrEmpty(szCode) Then
            Return True
        Else
            Dim lOffset As Long = MaxNo("Offset") + 1
            AddNew()
            SetFields("Offset", lOffset)
            SetFields("MappingType", eType)
            SetFields("MappingOffset", lMappingOffset)
        End If
        SetFields("Code", szCode)
        SetFields("DeliveryLocation", szLocation)
        Dim bOK As Boolean = Update()
        Close()
        m_objCache.Clear()
        Return bOK
    End Function

    Public Shared Sub InitTypesCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cDeliveryLocationMappingsRec.eMappingType))
    End Sub

End Class
