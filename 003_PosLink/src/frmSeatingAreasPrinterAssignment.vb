' Edits one seating area's kitchen routing row: two override flags, sixteen kitchen-printer slots,
' sixteen kitchen-video slots and a bill-divide number, all stored in one row keyed by AreaNo.
' LoadRecord fills the combo lists, records the area number in the inherited m_lCurrentOffset, and
' then either copies the stored row into the controls or resets them when no row exists. The base
' form's OK and Delete events call SaveRecord and DeleteRecord, and both of those use
' m_lCurrentOffset. LoadRecord must therefore run first for the area being edited. The single
' recordset field is shared by all three methods and is closed at the end of loading and of
' saving.
Imports EposDatabase

Public Class frmSeatingAreasPrinterAssignment
    Inherits frmProgramBase
    ''' <summary>
    ''' One recordset object serves load, save and delete. Each of those methods locates its row
    ''' again with Find on "AreaNo = &lt;area&gt;" instead of relying on a position left by an
    ''' earlier call.
    ''' </summary>
    Private m_rstSeatingAreasPrinterAssignment As New cSeatingAreasPrinterAssignment

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Removes the current area's row or rows and then drops the matching cached entry. The
    ''' returned value comes only from DeleteALL, so the cache removal does not affect it.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim nResult As Boolean

        ' The filter is built from the area number stored by LoadRecord. For area 7 the text is
        ' "AreaNo = 7".
        nResult = m_rstSeatingAreasPrinterAssignment.DeleteALL("AreaNo = " & m_lCurrentOffset)

        ' The cache key is the area number as text, so area 7 is removed under the key "7".
        m_rstSeatingAreasPrinterAssignment.RemoveCacheRec(CStr(m_lCurrentOffset))

        Return nResult
    End Function

    ''' <summary>
    ''' Writes every control's value into the row for the current area. It updates the row if one
    ''' exists and inserts one otherwise. It returns True on every path that finishes normally.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        ' The row is searched for again here because LoadRecord closed the recordset after reading
        ' it.
        If m_rstSeatingAreasPrinterAssignment.Find("AreaNo = " & m_lCurrentOffset, False) Then
            m_rstSeatingAreasPrinterAssignment.Edit()
        Else
            ' AreaNo is set only on a new row, since an existing row already carries the key that
            ' Find matched.
            m_rstSeatingAreasPrinterAssignment.AddNew()
            m_rstSeatingAreasPrinterAssignment.SetFields("AreaNo", m_lCurrentOffset)
        End If

        ' Both override flags are saved as the checkbox states, independent of which combo
        ' selections are present.
        m_rstSeatingAreasPrinterAssignment.SetFields("OverRideKPAssignment", chkOverrideKPAssignment.Checked)
        m_rstSeatingAreasPrinterAssignment.SetFields("OverRideKVAssignment", chkOverrideKVAssignment.Checked)
        ' Each KPnnMapsTo column takes the item data of the combo with the same slot number. Slot
        ' 1 goes to KP01MapsTo, and so on through slot 16.
        m_rstSeatingAreasPrinterAssignment.SetFields("KP01MapsTo", comKpMap1.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP02MapsTo", comKpMap2.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP03MapsTo", comKpMap3.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP04MapsTo", comKpMap4.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP05MapsTo", comKpMap5.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP06MapsTo", comKpMap6.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP07MapsTo", comKpMap7.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP08MapsTo", comKpMap8.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP09MapsTo", comKpMap9.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP10MapsTo", comKpMap10.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP11MapsTo", comKpMap11.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP12MapsTo", comKpMap12.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP13MapsTo", comKpMap13.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP14MapsTo", comKpMap14.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP15MapsTo", comKpMap15.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KP16MapsTo", comKpMap16.SelectedItemData)

        ' The kitchen-video slots follow the same one-to-one pattern, from comKvMap1 to KV01MapsTo
        ' through comKvMap16 to KV16MapsTo.
        m_rstSeatingAreasPrinterAssignment.SetFields("KV01MapsTo", comKvMap1.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV02MapsTo", comKvMap2.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV03MapsTo", comKvMap3.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV04MapsTo", comKvMap4.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV05MapsTo", comKvMap5.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV06MapsTo", comKvMap6.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV07MapsTo", comKvMap7.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV08MapsTo", comKvMap8.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV09MapsTo", comKvMap9.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV10MapsTo", comKvMap10.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV11MapsTo", comKvMap11.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV12MapsTo", comKvMap12.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV13MapsTo", comKvMap13.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV14MapsTo", comKvMap14.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV15MapsTo", comKvMap15.SelectedItemData)
        m_rstSeatingAreasPrinterAssignment.SetFields("KV16MapsTo", comKvMap16.SelectedItemData)
        ' The bill-divide value is saved through LongValue, while LoadRecord shows it from
        ' IntValue.
        m_rstSeatingAreasPrinterAssignment.SetFields("UseIfBillDivide", txtBillDivide.LongValue)

        ' Update commits the Edit or AddNew started above. Close then releases the recordset until
        ' the next Find.
        m_rstSeatingAreasPrinterAssignment.Update()

        m_rstSeatingAreasPrinterAssignment.Close()

        Return True
    End Function

    ''' <summary>
    ''' Prepares all controls for the area given by lOffset, which becomes the key for later saves
    ''' and deletes. szItemData is not used, and the method always returns True.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim rstPrinters As New cPrinters
        Dim rstKitchenVideo As New cKitchenVideo

        ' Both sets of sixteen combos are given their lists before any SelectedItemData is
        ' assigned below. The stored values are then applied to populated lists. "Not Mapped" and
        ' "Default" are passed to both initialisers as the extra entries.
        rstPrinters.InitPrinterCombos(comKpMap1, comKpMap2, comKpMap3, comKpMap4, comKpMap5, comKpMap6, comKpMap7, comKpMap8, comKpMap9, comKpMap10, comKpMap11, comKpMap12, comKpMap13, comKpMap14, comKpMap15, comKpMap16, "Not Mapped", "Default")
        rstKitchenVideo.InitKVCombos(comKvMap1, comKvMap2, comKvMap3, comKvMap4, comKvMap5, comKvMap6, comKvMap7, comKvMap8, comKvMap9, comKvMap10, comKvMap11, comKvMap12, comKvMap13, comKvMap14, comKvMap15, comKvMap16, "Not Mapped", "Default")

        ' SaveRecord and DeleteRecord both use this value, so it must be set before either of them
        ' is called.
        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        ' When a row exists, each control takes its stored value. -1 is passed as the second
        ' argument of every GetField call, the same value the no-row branch assigns.
        If m_rstSeatingAreasPrinterAssignment.Find("AreaNo = " & m_lCurrentOffset, False) Then
            chkOverrideKPAssignment.Checked = m_rstSeatingAreasPrinterAssignment.BoolValue("OverRideKPAssignment")
            chkOverrideKVAssignment.Checked = m_rstSeatingAreasPrinterAssignment.BoolValue("OverRideKVAssignment")
            ' Kitchen-printer slot n reads column KPnnMapsTo, so comKpMap1 reads KP01MapsTo
            ' through comKpMap16 reading KP16MapsTo.
            comKpMap1.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP01MapsTo", -1)
            comKpMap2.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP02MapsTo", -1)
            comKpMap3.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP03MapsTo", -1)
            comKpMap4.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP04MapsTo", -1)
            comKpMap5.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP05MapsTo", -1)
            comKpMap6.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP06MapsTo", -1)
            comKpMap7.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP07MapsTo", -1)
            comKpMap8.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP08MapsTo", -1)
            comKpMap9.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP09MapsTo", -1)
            comKpMap10.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP10MapsTo", -1)
            comKpMap11.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP11MapsTo", -1)
            comKpMap12.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP12MapsTo", -1)
            comKpMap13.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP13MapsTo", -1)
            comKpMap14.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP14MapsTo", -1)
            comKpMap15.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP15MapsTo", -1)
            comKpMap16.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KP16MapsTo", -1)
            '
            comKvMap1.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV01MapsTo", -1)
            comKvMap2.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV02MapsTo", -1)
            comKvMap3.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV03MapsTo", -1)
            comKvMap4.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV04MapsTo", -1)
            comKvMap5.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV05MapsTo", -1)
            comKvMap6.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV06MapsTo", -1)
            comKvMap7.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV07MapsTo", -1)
            comKvMap8.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV08MapsTo", -1)
            comKvMap9.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV09MapsTo", -1)
            comKvMap10.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV10MapsTo", -1)
            comKvMap11.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV11MapsTo", -1)
            comKvMap12.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV12MapsTo", -1)
            comKvMap13.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV13MapsTo", -1)
            comKvMap14.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV14MapsTo", -1)
            comKvMap15.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV15MapsTo", -1)
            comKvMap16.SelectedItemData = m_rstSeatingAreasPrinterAssignment.GetField("KV16MapsTo", -1)
            ' The number is shown as text. A stored 2 appears as "2" and is read back through
            ' LongValue on save.
            txtBillDivide.Text = CStr(m_rstSeatingAreasPrinterAssignment.IntValue("UseIfBillDivide"))
        Else
            ' With no row for this area, every control is reset: the flags are cleared, the bill
            ' divide becomes "0" and all thirty-two slots become -1.
            chkOverrideKPAssignment.Checked = False
            chkOverrideKVAssignment.Checked = False
            txtBillDivide.Text = "0"
            comKpMap1.SelectedItemData = -1
            comKpMap2.SelectedItemData = -1
            comKpMap3.SelectedItemData = -1
            comKpMap4.SelectedItemData = -1
            comKpMap5.SelectedItemData = -1
            comKpMap6.SelectedItemData = -1
            comKpMap7.SelectedItemData = -1
            comKpMap8.SelectedItemData = -1
            comKpMap9.SelectedItemData = -1
            comKpMap10.SelectedItemData = -1
            comKpMap11.SelectedItemData = -1
            comKpMap12.SelectedItemData = -1
            comKpMap13.SelectedItemData = -1
            comKpMap14.SelectedItemData = -1
            comKpMap15.SelectedItemData = -1
            comKpMap16.SelectedItemData = -1
            '
            comKvMap1.SelectedItemData = -1
            comKvMap2.SelectedItemData = -1
            comKvMap3.SelectedItemData = -1
            comKvMap4.SelectedItemData = -1
            comKvMap5.SelectedItemData = -1
            comKvMap6.SelectedItemData = -1
            comKvMap7.SelectedItemData = -1
            comKvMap8.SelectedItemData = -1
            comKvMap9.SelectedItemData = -1
            comKvMap10.SelectedItemData = -1
            comKvMap11.SelectedItemData = -1
            comKvMap12.SelectedItemData = -1
            comKvMap13.SelectedItemData = -1
            comKvMap14.SelectedItemData = -1
            comKvMap15.SelectedItemData = -1
            comKvMap16.SelectedItemData = -1

            ' Delete is hidden only when no row exists. Nothing here sets it visible again, so
            ' showing it for an existing row is left to the base form.
            DELETEButtonVisible = False
        End If

        ' The recordset is closed on both branches, so SaveRecord and DeleteRecord start from a
        ' fresh Find.
        m_rstSeatingAreasPrinterAssignment.Close()

        Return True
    End Function

    ''' <summary>
    ''' The Delete press is routed to DeleteRecord, and its Boolean result is not used here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' The OK press saves the current controls for the area loaded by LoadRecord, and the result of
    ''' SaveRecord is not used.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class
