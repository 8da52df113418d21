''' <summary>The membership schemes: a scheme code (a member's type) and the adjustments its members get.</summary>
Public Class cMembershipSchemes
    Inherits cRecordset

    ''' <summary>
    ''' InitFromDatabase fills only the row's own fields. FindBySchemeCode fills m_arrDetRecs
    ''' afterwards.
    ''' </summary>
    Public Class cMembershipSchemesRec

        Public m_lOffset As Long
        Public m_szDescription As String = String.Empty
        Public m_szSchemeCode As String = String.Empty
        ''' <summary>The scheme's adjustments (cMembershipSchemesAdjustmentsRec), in line order.</summary>
        Public m_arrDetRecs As New ArrayList

        ''' <summary>
        ''' Reads the positioned row and leaves m_arrDetRecs as it is.
        ''' </summary>
        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_szDescription = objRs.StringValue("Description")
            m_szSchemeCode = objRs.StringValue("SchemeCode")
        End Sub

    End Class

    Public Sub New()
        MyBase.New("MembershipSchemes")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMembershipSchemes, .Description = "Membership Schemes", .SetupForm = "frmMembershipSchemes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        ' Offset is the key column, and the adjustment lines use it to point back to their scheme.
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>The schemes of a member type (scheme code, case ignored), each with its adjustments.</summary>
    Public Function FindBySchemeCode(ByVal szSchemeCode As String) As ArrayList
        Dim arrSchemes As New ArrayList
        Dim objRs As New cMembershipSchemes
        ' The code is passed as the parameter @p0. Under SQLite's NOCASE collation, only ASCII
        ' letters match regardless of case.
        If objRs.Query("SELECT * FROM MembershipSchemes WHERE SchemeCode = @p0 COLLATE NOCASE ORDER BY Offset", True, szSchemeCode) Then
            Do While Not objRs.EOF
                Dim objScheme As New cMembershipSchemesRec
                objScheme.InitFromDatabase(objRs)
                arrSchemes.Add(objScheme)
                objRs.MoveNext()
            Loop
        End If
        ' The scheme recordset is closed before the adjustments are read.
        objRs.Close()
        Dim objDet As New cMembershipSchemesAdjustments
        objDet.OrderBy = "Offset, LineNum"
        ' Skipped when no scheme matched. Otherwise each adjustment row Find returns goes to every
        ' scheme with the same Offset. OrderBy keeps each scheme's list in LineNum order.
        If arrSchemes.Count > 0 AndAlso objDet.Find(String.Empty, True) Then
            Do While Not objDet.EOF
                Dim objLine As New cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec
                objLine.InitFromDatabase(objDet)
                For Each objScheme As cMembershipSchemesRec In arrSchemes
                    If objScheme.m_lOffset = objLine.m_lOffset Then objScheme.m_arrDetRecs.Add(objLine)
                Next
                objDet.MoveNext()
            Loop
        End If
        objDet.Close()
        Return arrSchemes
    End Function

End Class
