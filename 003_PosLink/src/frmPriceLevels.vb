' Edits a single price level, keyed by the offset handed to LoadRecord, through the base program
' form. LoadRecord fills the description box and the prohibited price level list, and starts an
' unsaved record when none exists. The base form's OK and Delete events call SaveRecord and
' DeleteRecord, which write or remove the level together with its ONLY_FOR_OTHER restrictions.
Imports EposDatabase

Public Class frmPriceLevels
    Inherits frmProgramBase

    Private m_rstPriceLevels As New cPricelevels
    Private m_rstPriceLevelRestrictions As New cPriceLevelRestrictions
    ''' <summary>
    ''' Starts as Nothing and is set by LoadRecord, so SaveRecord relies on LoadRecord having run
    ''' first.
    ''' </summary>
    Private objRec As cPriceLevelsRec = Nothing

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstPriceLevels.DeleteALL("PriceLevelNo = " & CStr(m_lCurrentOffset))
        m_rstPriceLevels.RemoveCacheRec(CStr(m_lCurrentOffset))
        m_rstPriceLevelRestrictions.DeleteForPriceLevel(cPriceLevelRestrictionsRec.eNumRestrictionTypes.ONLY_FOR_OTHER, m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        With objRec
            .Description = txtDescription.Text
        End With
        m_rstPriceLevels.Save(objRec)
        m_rstPriceLevelRestrictions.SaveListReverse(cPriceLevelRestrictionsRec.eNumRestrictionTypes.ONLY_FOR_OTHER, m_lCurrentOffset, lstProhibPriceLevels)
        Return True
    End Function

    Public Overrides Function LoadRecord(lOffset As Long, szItemData As String) As Boolean
        m_lCurrentOffset = lOffset

        txtOffset.Text = CStr(m_lCurrentOffset)
        m_rstPriceLevels.Cache()
        objRec = m_rstPriceLevels.FindCache(m_lCurrentOffset)

        ' No stored level has this number, so a new record keyed by the offset is started and
        ' Delete is hidden.
        If objRec Is Nothing Then
            objRec = New cPriceLevelsRec
            With objRec
                .m_PriceLevelNo = m_lCurrentOffset
            End With
            DELETEButtonVisible = False
        End If

        With objRec
            txtDescription.Text = .Description
        End With

        ' SaveRecord writes this same list back through the matching SaveListReverse call.
        m_rstPriceLevelRestrictions.LoadListReverse(cPriceLevelRestrictionsRec.eNumRestrictionTypes.ONLY_FOR_OTHER, m_lCurrentOffset, lstProhibPriceLevels)

        m_rstPriceLevels.Close()
        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub
End Class
