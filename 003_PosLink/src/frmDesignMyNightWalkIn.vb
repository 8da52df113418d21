''' <summary>
''' A DesignMyNight walk-in: the party's covers and the areas DesignMyNight has free for them
''' (cResTableInterface.GetNextFreeTables), listed again whenever the covers change. OK takes the
''' area chosen.
''' </summary>
Public Class frmDesignMyNightWalkIn

    ''' <summary>
    ''' The reservation interface from the constructor, queried again each time the covers selection
    ''' changes.
    ''' </summary>
    Private m_objResInterface As cResTableInterface

    Public Sub New(ByVal objResInterface As cResTableInterface, ByVal iMaxCovers As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objResInterface = objResInterface
        ' Column numbers 1 to 3 here must match the SetItem calls in the covers handler: area
        ' number, time, covers.
        RoundedListview1.AddCol(1, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Area"))
        RoundedListview1.AddCol(2, 1, "XXXXXX", StringAlignment.Near, cUsrTxt.Txt("Time"))
        RoundedListview1.AddCol(3, 1, "XXXXXX", StringAlignment.Near, cUsrTxt.Txt("Covers"))
        ' A maximum of zero or below falls back to 20, so the list then offers 1 to 20 covers.
        If iMaxCovers < 1 Then iMaxCovers = 20
        For iCovers As Integer = 1 To iMaxCovers
            ' Each entry carries its cover count as item data, which Covers reads back.
            comCovers.Items.Add(New CustomControl.ComboBoxExItem(CStr(iCovers), iCovers))
        Next
        ' Selecting the first entry lists the areas free for it.
        comCovers.SelectFirstItem()

    End Sub

    Public ReadOnly Property Covers() As Integer
        Get
            Return CInt(comCovers.LongSelectedItemData)
        End Get
    End Property

    ''' <summary>The area chosen, Nothing when none is.</summary>
    Public ReadOnly Property SelectedArea() As cResTableInterface.cTableAvailInfo
        Get
            If RoundedListview1.SelectedItem Is Nothing Then Return Nothing
            ' TryCast gives Nothing if the row's data is not a cTableAvailInfo, so OK is then
            ' ignored too.
            Return TryCast(RoundedListview1.SelectedItem.ItemData, cResTableInterface.cTableAvailInfo)
        End Get
    End Property

    Private Sub comCovers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comCovers.SelectedIndexChanged
        ' Clearing first stops areas listed for the previous cover count from staying on screen.
        RoundedListview1.ClearItems()
        Dim objFree As cResTableInterface.cGetNextFreeTablesResult = m_objResInterface.GetNextFreeTables(Covers)
        If objFree.m_eErrorState = cResTableInterface.eNumErrorState.eError Then
            ' On error the message becomes the empty-list text; a result with no table array
            ' leaves the list empty without one.
            RoundedListview1.NoRecordsText = objFree.m_szError
        ElseIf objFree.m_arrTables IsNot Nothing Then
            For Each objArea As cResTableInterface.cTableAvailInfo In objFree.m_arrTables
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                objItem.ItemData = objArea
                objItem.SetItem(1, 1, objArea.m_szNumber)
                objItem.SetItem(2, 1, EposDatabase.cUtilities.FormatTime(objArea.m_dtTime, False))
                objItem.SetItem(3, 1, CStr(objArea.m_iCovers))
                RoundedListview1.AddItem(objItem)
            Next
        End If
        ' Redraws after every outcome, including the error and empty cases.
        RoundedListview1.SafeInvalidate()
    End Sub

    Private Sub frmDesignMyNightWalkIn_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmDesignMyNightWalkIn_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' OK with no area selected leaves the form open, so a caller that gets OK can rely on
        ' SelectedArea being set.
        If SelectedArea IsNot Nothing Then CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

End Class
