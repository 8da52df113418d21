''' <summary>
''' Edits one CID type record, keyed by CIDNo, through the load, save and delete overrides.
''' LoadRecord must run first, since it sets m_lCurrentOffset, which SaveRecord and DeleteRecord use
''' as the CIDNo filter. The OK and Delete events call SaveRecord and DeleteRecord.
''' </summary>
Public Class frmCID

    Private m_rstCID As New EposDatabase.cCIDTypes()

#Region "Form broad efective events"


    Public Overrides Function DeleteRecord() As Boolean

        ' The return value reflects only the database delete; the cache entry is removed either
        ' way.
        Dim bReturn As Boolean = m_rstCID.DeleteALL("CIDNo = " & m_lCurrentOffset)
        m_rstCID.RemoveCacheRec(m_lCurrentOffset)
        Return bReturn

    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' An existing row is edited in place; otherwise a new one is added with CIDNo set to the
        ' current offset.
        If m_rstCID.Find("CIDNo = " & m_lCurrentOffset, False) Then
            m_rstCID.Edit()
        Else
            m_rstCID.AddNew()
            m_rstCID.SetFields("CIDNo", m_lCurrentOffset)
        End If

        m_rstCID.SetFields("Description", txtDescription.Text)
        m_rstCID.SetFields("CurrencySymbol", txtCurrencySymbol.Text)
        m_rstCID.Update()
        m_rstCID.Close()

        Return True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        Dim globalSettings As New EposDatabase.cGlobalSettings
        ' The global currency symbol is used only as the default for a new record.
        Dim CurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = globalSettings.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings)
        'Load a record into the screen
        If m_rstCID.Find("CIDNo = " & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstCID.Fields("Description")
            txtCurrencySymbol.Text = m_rstCID.Fields("CurrencySymbol")

        Else
            ' For example, offset 5 with no row shows "CID Type 5".
            txtDescription.Text = "CID Type " & m_lCurrentOffset
            txtCurrencySymbol.Text = CurrencySettings.CurrencySymbol

            ' No row exists yet, so deleting is not offered.
            DELETEButtonVisible = False
        End If
        m_rstCID.Close()

        Return True

    End Function
#End Region
#Region "Form Events"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

#End Region
End Class
