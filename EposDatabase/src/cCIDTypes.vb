''' <summary>The CID totals a media can count towards: a number, a description and a currency symbol.</summary>
Public Class cCIDTypes
    Inherits cRecordset

    Public Sub New()
        MyBase.New("CIDTypes")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramCIDTypes, .Description = "CID Types", .SetupForm = "frmCID", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "CIDNo"
    End Sub

    ''' <summary>Lists the CID totals after szNoneText (ItemData 0); ItemData is the CID number.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        Dim objRs As New cCIDTypes
        objRs.OrderBy = "CIDNo"
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                AddComboItem(objCombo.Items, objRs.StringValue("Description"), objRs.LongValue("CIDNo"))
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
    End Sub

End Class
