' Shows terminals in RoundedListview1, either for the user to pick one or to browse the terminal
' network. Each Show method fills the list from its own source: a Collection, a Hashtable, or a
' full scan of cIRCFile. Each row's ItemData holds its cECRRec. Where set, m_eMode decides what a
' double-click does: in pick mode, OK or double-click copies the row's record into m_SelectedItem
' and closes with OK, and Cancel clears it. In IRC mode, a double-click opens a diagnostic dialog
' and the form stays open. Callers read SelectedItem after the form closes.
#Region " Imports "

Imports CustomControl.RoundedListview
Imports EposDatabase

#End Region

Public Class frmSelectEcr

#Region " Private Types "

    ''' <summary>
    ''' eNone is the default, and under it a double-click does nothing; only OK or Cancel close the
    ''' form.
    ''' </summary>
    Private Enum eMode
        eNone
        eAllowDblClick
        eIRC
    End Enum

#End Region

#Region " Windows Form Designer Declarations "

    ''' <summary>
    ''' Nothing after Cancel, or after OK with no row selected.
    ''' </summary>
    Private m_SelectedItem As cECRRec
    Private m_eMode As eMode

#End Region

#Region " Load & Show Methods "

    Public ReadOnly Property SelectedItem() As cECRRec
        Get
            Return m_SelectedItem
        End Get
    End Property

    Public Sub ShowEcrs(ByVal collEcrs As Collection)
        With RoundedListview1
            .AddCol(1, 1, "XXXX.", StringAlignment.Near, "")
            .AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "")
            .AddCol(3, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "")
            .AddCol(4, 1, "XXXXXXXXX", StringAlignment.Near, "")
            .SizeToCols(2)
            ' The beep setting is copied only when this terminal's own record is loaded; otherwise
            ' the control keeps its current setting.
            If gblOptions.cThisECR IsNot Nothing Then
                .BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
            End If
            .ItemPadding = 10
            .ClearItems()
            m_eMode = eMode.eAllowDblClick
        End With

        Dim rec As cECRRec
        Dim objItem As RoundedListViewItem
        Dim objLocation As New cLocations
        Dim objLocationRec As cLocationsRec

        ' A location missing from the cache gets a made-up label, so location 3 shows as the
        ' translated "Location" followed by " 3".
        For Each rec In collEcrs
            objLocationRec = objLocation.FindCache(rec.EcrLocation)
            If objLocationRec Is Nothing Then
                objLocationRec = New cLocationsRec
                objLocationRec.m_szDescription = cUsrTxt.Txt("Location") & " " & rec.EcrLocation
            End If

            objItem = New RoundedListViewItem
            objItem.SetItem(1, 1, rec.EcrNo)
            objItem.SetItem(2, 1, rec.Description)
            objItem.SetItem(3, 1, objLocationRec.m_szDescription)
            objItem.SetItem(4, 1, rec.OnLineString)
            objItem.ItemData = rec
            RoundedListview1.AddItem(objItem)
        Next
        ' Widths are set once, after every row is in the list.
        RoundedListview1.AutoSetColWidths()
    End Sub
    ''' <summary>
    ''' Builds the same rows as the Collection overload of ShowEcrs, but with headers shown and a
    ''' fourth column for the last track stored time instead of online status.
    ''' </summary>
    Public Sub ShowMasterEcrs(ByVal collEcrs As Collection)

        RoundedListview1.ShowHeaders = True
        With RoundedListview1
            .AddCol(1, 1, 30, StringAlignment.Near, "Terminal")
            .AddCol(2, 1, 150, StringAlignment.Near, "Description")
            .AddCol(3, 1, 120, StringAlignment.Near, "Location")
            .AddCol(4, 1, 120, StringAlignment.Near, "Last Track Stored")
            If gblOptions.cThisECR IsNot Nothing Then
                .BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
            End If
            .ItemPadding = 10
            .ClearItems()
            m_eMode = eMode.eAllowDblClick
        End With

        Dim rec As cECRRec
        Dim objItem As RoundedListViewItem
        Dim objLocation As New cLocations
        Dim objLocationRec As cLocationsRec

        For Each rec In collEcrs
            objLocationRec = objLocation.FindCache(rec.EcrLocation)
            If objLocationRec Is Nothing Then
                objLocationRec = New cLocationsRec
                objLocationRec.m_szDescription = cUsrTxt.Txt("Location") & " " & rec.EcrLocation
            End If

            objItem = New RoundedListViewItem
            objItem.SetItem(1, 1, rec.EcrNo)
            objItem.SetItem(2, 1, rec.Description)
            objItem.SetItem(3, 1, objLocationRec.m_szDescription)
            ' A year of 1900 or earlier is treated as "never stored" and shows an empty cell.
            If (rec.LastTableStoredTime.Year > 1900) Then
                objItem.SetItem(4, 1, rec.LastTableStoredTime)
            Else
                objItem.SetItem(4, 1, String.Empty)
            End If
            objItem.ItemData = rec
            RoundedListview1.AddItem(objItem)
        Next
        RoundedListview1.AutoSetColWidths()
    End Sub

    ''' <summary>
    ''' Rows appear in Hashtable enumeration order, which is not sorted by terminal number. m_eMode
    ''' is not set here, so a double-click does nothing unless an earlier Show call set it.
    ''' </summary>
    Public Sub ShowEcrs(ByVal collEcrs As Hashtable)
        With RoundedListview1
            .AddCol(1, 1, 30, StringAlignment.Near, "")
            .AddCol(2, 1, 200, StringAlignment.Near, "")
            .AddCol(3, 1, 150, StringAlignment.Near, "")
            .ClearItems()
            If gblOptions.cThisECR IsNot Nothing Then
                .BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
            End If
            .ItemPadding = 10

            Dim objItem As RoundedListViewItem
            Dim varRec As DictionaryEntry
            Dim objRec As cECRRec

            For Each varRec In collEcrs
                objRec = CType(varRec.Value, cECRRec)
                objItem = New RoundedListViewItem
                objItem.SetItem(1, 1, objRec.EcrNo)
                objItem.SetItem(2, 1, objRec.FormattedDescription)
                objItem.SetItem(3, 1, objRec.IPAddress)
                objItem.ItemData = objRec
                RoundedListview1.AddItem(objItem)
            Next
            .AutoSetColWidths()
        End With
    End Sub
    ''' <summary>
    ''' Lists every terminal in cIRCFile except the one whose number equals iDontShow. It leaves
    ''' m_eMode unchanged, like the Hashtable overload.
    ''' </summary>
    Public Sub ShowEcrs(ByVal iDontShow As Integer)
        With RoundedListview1
            .AddCol(1, 1, 30, StringAlignment.Near, "")
            .AddCol(2, 1, 200, StringAlignment.Near, "")
            .AddCol(3, 1, 150, StringAlignment.Near, "")
            .ClearItems()
            If gblOptions.cThisECR IsNot Nothing Then
                .BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
            End If
            .ItemPadding = 10

            Dim rstEcrs As New cIRCFile
            Dim rec As cECRRec
            Dim objItem As New RoundedListViewItem
            ' Rows are read only when Find succeeds, then walked with EOF and MoveNext until the
            ' end.
            If rstEcrs.Find(-1, True) Then
                While Not rstEcrs.EOF
                    rec = New cECRRec
                    rstEcrs.InitEcrRec(rec)
                    If rec.EcrNo <> iDontShow Then
                        objItem = New RoundedListViewItem
                        objItem.SetItem(1, 1, rec.EcrNo)
                        objItem.SetItem(2, 1, rec.FormattedDescription)
                        objItem.SetItem(3, 1, rec.IPAddress)
                        objItem.ItemData = rec
                        RoundedListview1.AddItem(objItem)
                    End If
                    rstEcrs.MoveNext()
                End While
            End If
            ' Close runs whether or not Find found anything.
            rstEcrs.Close()

            .AutoSetColWidths()
        End With
    End Sub

#End Region

#Region " Private Methods "

    Private Sub ListBoxEx1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objItem As RoundedListViewItem = Nothing
        m_SelectedItem = Nothing
        objItem = RoundedListview1.SelectedItem
        If Not (objItem Is Nothing) Then m_SelectedItem = CType(objItem.ItemData, cECRRec)
        CloseForm(DialogResult.OK)
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Clearing the selection first means a cancelled form never hands back a stale record.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        m_SelectedItem = Nothing
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Fills a network status view: eight headed columns, one row per cIRCFile record, no rows
    ''' filtered out. It switches to eIRC mode, so a double-click opens diagnostics instead of
    ''' picking. It also replaces the title set in the constructor.
    ''' </summary>
    Public Sub ShowEcrsForIRCInit()
        With RoundedListview1
            .AddCol(1, 1, "XXXX.", StringAlignment.Near, "No")
            .AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
            .AddCol(3, 1, "XXXXXXXXXX", StringAlignment.Near, "Type")
            .AddCol(4, 1, "XXXXXXXXX", StringAlignment.Near, "Status")
            .AddCol(5, 1, "XXXXX.", StringAlignment.Near, "Licence")
            .AddCol(6, 1, "999.999.999.999", StringAlignment.Near, "IP")
            .AddCol(7, 1, "10.0.0.199", StringAlignment.Near, "Version")
            .AddCol(8, 1, "Windows...", StringAlignment.Near, "Platform")
            .SizeToCols(2)
            .ShowHeaders = True
            .ClearItems()
            If gblOptions.cThisECR IsNot Nothing Then
                .BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
            End If
            m_eMode = eMode.eIRC
            .ItemPadding = 10
            Title = cUsrTxt.Txt("Terminal Network")
            Dim rstEcrs As New cIRCFile
            Dim rec As cECRRec
            Dim objItem As New RoundedListViewItem
            If rstEcrs.Find(-1, True) Then
                While Not rstEcrs.EOF
                    rec = New cECRRec
                    rstEcrs.InitEcrRec(rec)
                    objItem = New RoundedListViewItem
                    objItem.SetItem(1, 1, rec.EcrNo)
                    objItem.SetItem(2, 1, rec.Description)
                    objItem.SetItem(3, 1, rec.MasterSlaveString)
                    objItem.SetItem(4, 1, rec.OnLineString)
                    objItem.SetItem(5, 1, rec.LicenceNo)
                    objItem.SetItem(6, 1, rec.IPAddress)
                    objItem.SetItem(7, 1, rec.PosLinkVersion)
                    objItem.SetItem(8, 1, rec.PlatFormString)
                    ' Offline terminals stand out with a red row.
                    If (rec.OnLine = False) Then
                        objItem.SetRowColour(1, Color.Red)
                    End If
                    objItem.ItemData = rec
                    RoundedListview1.AddItem(objItem)
                    rstEcrs.MoveNext()
                End While
            End If
            rstEcrs.Close()

            .AutoSetColWidths()
        End With
    End Sub
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        ' Any other mode, eNone included, falls through and ignores the double-click.
        Select Case m_eMode
            Case eMode.eAllowDblClick
                Dim objItem As RoundedListViewItem = Nothing
                m_SelectedItem = Nothing
                objItem = RoundedListview1.SelectedItem
                ' With no row selected, the form stays open, but m_SelectedItem has already been
                ' cleared.
                If (objItem Is Nothing) Then Exit Sub

                m_SelectedItem = CType(objItem.ItemData, cECRRec)
                CloseForm(DialogResult.OK)
            Case eMode.eIRC
                Dim objItem As RoundedListViewItem = Nothing
                m_SelectedItem = Nothing
                objItem = RoundedListview1.SelectedItem
                If (objItem Is Nothing = False) Then
                    m_SelectedItem = CType(objItem.ItemData, cECRRec)
                    If (m_SelectedItem Is Nothing = False) Then
                        ' The diagnostic dialog is modal and owned by this form. This form stays
                        ' open after it closes, with m_SelectedItem still set to that row.
                        Dim form As New frmIRCDiag(gblOptions.szAppPath, m_SelectedItem)
                        form.AutoCloseTimeOut = 0
                        form.ShowDialog(Me)
                        form.Dispose()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Closes with OK even when no row is selected, so callers must check SelectedItem for Nothing
    ''' rather than trusting the DialogResult alone.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Dim objItem As RoundedListViewItem = Nothing
        m_SelectedItem = Nothing
        objItem = RoundedListview1.SelectedItem
        If Not (objItem Is Nothing) Then m_SelectedItem = CType(objItem.ItemData, cECRRec)
        CloseForm(DialogResult.OK)
    End Sub

#End Region

    ''' <summary>
    ''' The default "Select Terminal" title holds unless ShowEcrsForIRCInit later sets another.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.SetControlFonts()
        Title = cUsrTxt.Txt("Select Terminal")
    End Sub

End Class
