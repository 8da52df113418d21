''' <summary>The loyalty stamp cards (LoyaltyStampCardHeader, by Offset) and their cache.</summary>
Public Class cLoyaltyStampCardHeader
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cLoyaltyStampCardHeaderRec)(Function() New cLoyaltyStampCardHeader, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    ''' <summary>How a card earns stamps (QualifyMethod), as the stamp card screen offers it.</summary>
    Private Shared ReadOnly m_arrQualifyMethods() As String = {"Per Item", "Per Visit"}
    ''' <summary>The period of the reward limits (MaxRewardMethod).</summary>
    Private Shared ReadOnly m_arrRewardPeriods() As String = {"Daily", "Weekly", "Monthly", "Yearly"}

    Public Sub New()
        MyBase.New("LoyaltyStampCardHeader")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramLoyaltyStampCards, .Description = "Loyalty Stamp Cards", .SetupForm = "frmLoyaltyStampCards", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The stamp card, Nothing when there is none.</summary>
    Public Function FindCache(ByVal lOffset As Long) As cLoyaltyStampCardHeaderRec
        Return m_objCache.Find(lOffset)
    End Function

    Public Sub initCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cLoyaltyStampCardHeaderRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lOffset)
        Next
    End Sub

    Public Sub initQualifyMethodCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        FillTexts(objCombo, m_arrQualifyMethods)
    End Sub

    Public Sub initMaxRewardsPeriod(ByVal objCombo As CustomControl.ComboBoxEx)
        FillTexts(objCombo, m_arrRewardPeriods)
    End Sub

    ''' <summary>Lists the texts with their position (from 0) as ItemData.</summary>
    Private Shared Sub FillTexts(ByVal objCombo As CustomControl.ComboBoxEx, ByVal arrTexts() As String)
        StartCombo(objCombo.Items, String.Empty)
        For iIndex As Integer = 0 To arrTexts.Length - 1
            AddComboItem(objCombo.Items, cUsrTxt.Txt(arrTexts(iIndex)), iIndex)
        Next
    End Sub

End Class
