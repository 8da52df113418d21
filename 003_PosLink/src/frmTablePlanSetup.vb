' Edits one level of a table plan: the level's header (description, background image, reservation
' flag) and the tables placed on it, shown in the TablePlan1 control and driven by buttons on
' KeyboardControl1. LoadRecord reads the header and detail rows for the level in m_lCurrentOffset
' into the plan control. Touch buttons then add, remove, move, resize and edit tables in the
' control only. Nothing reaches the database until SaveRecord, on OK, or the copy handler writes
' the control's headers and tables back. The table list from the waiter tracks, fetched once in
' the constructor, decides which tables cannot be removed.
Imports EposDatabase
Imports CustomControl

Public Class frmTablePlanSetup

    ''' <summary>
    ''' Recordset for the level header rows. LoadRecord, SaveRecord, DeleteRecord and the copy
    ''' handler each reuse it, opening or finding a row and closing it again before the next use.
    ''' </summary>
    Private m_rstTableHead As New cTablePlanHead
    ''' <summary>
    ''' Recordset for the per-table detail rows. It is also queried when a table is added, to reject
    ''' a table number already placed on another level.
    ''' </summary>
    Private m_rstTablePlanDet As New cTablePlanDet
    ''' <summary>
    ''' Maps table numbers to delivery codes and locations. LoadRecord reads the mappings from its
    ''' cache, and SaveDetails writes them back for each table saved.
    ''' </summary>
    Private m_rstDeliveryLocations As New cDeliveryLocationMappings

    ''' <summary>
    ''' Table last reported by the plan control's TableSelected event, or Nothing after a deselect
    ''' or removal. Remove, edit, move and size actions all act on this table.
    ''' </summary>
    Private m_objCurrentTable As TablePlanDetRec
    Private m_szImageFileName As String = ""
    Private m_bIgnoreTableReservations As Boolean
    Private m_ButtonColor As Color = Color.FromArgb(166, 202, 240)
    Private m_eSizeMode As eSizeMode
    ''' <summary>
    ''' Table number most recently added through the picker, passed back to the picker the next time
    ''' it opens.
    ''' </summary>
    Private m_lLastAddedTableNo As Long = 0

    ''' <summary>
    ''' Snapshot of the waiter tracks taken when the form is built. IsOpenTable scans it, so tracks
    ''' opened after that moment are not seen.
    ''' </summary>
    Private m_objTracksResult As cTracking.GetTracksListResult
    Private m_objResInterface As cResTableInterface

    ''' <summary>
    ''' Each value is the KeyOffset a keyboard button carries. OnButtonUp and OnRepeatKey cast the
    ''' pressed key's offset to this enum to pick an action. Buttons reset by ClearSpecificButtons
    ''' carry offset 0, which matches no member, so pressing them does nothing.
    ''' </summary>
    Private Enum eTableOptions
        eRemoveTable = 1
        eAddNewTable = 2
        ePosition = 9
        eTableProperties = 10
        eSize = 11
        eLeft = 12
        eRight = 13
        eUp = 14
        eDown = 15
    End Enum

    ''' <summary>
    ''' Mode chosen by the sticky Position and Size buttons. It decides whether the arrow buttons
    ''' move the selected table or resize it.
    ''' </summary>
    Private Enum eSizeMode
        eNone = 0
        ePosition = 1
        eSize = 2
    End Enum

    ''' <summary>
    ''' Setting this to True hides the description, offset and ignore-reservations controls, their
    ''' two labels and the copy button. The user can then only rearrange tables, not change the
    ''' level header. Setting it to False shows them again.
    ''' </summary>
    Public WriteOnly Property UserEditMode() As Boolean
        Set(ByVal value As Boolean)
            txtDescription.Visible = Not value
            chkIgnoreTableReservations.Visible = Not value
            txtOffset.Visible = Not value
            Label5.Visible = Not value
            Label6.Visible = Not value
            COPYButtonVisible = Not value
        End Set
    End Property

    ''' <summary>
    ''' Loads the level numbered lOffset. The header row becomes the plan control's header for that
    ''' level; if there is none, a default "Table Plan N" header is built from the control's current
    ''' size. Every detail row for the level is then placed in the control with its delivery
    ''' mapping. Any level a row names that has no header in the control gets one created and saved
    ''' on the spot. Always returns True.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        ' Reset per-record state so values from a previously loaded level do not leak into this
        ' one when the row is missing.
        m_szImageFileName = String.Empty
        m_bIgnoreTableReservations = False

        ' Lets the plan control be edited rather than only used for selection.
        TablePlan1.ProgramMode = True
        Dim objTableHeadRec As cTablePlanHeadRec = New cTablePlanHeadRec
        ' The header query is built from the numeric level, so it matches at most the rows for
        ' that one level.
        If m_rstTableHead.Open("SELECT * From TablePlanHead Where LevelNo=" & m_lCurrentOffset, True) Then
            If Not m_rstTableHead.EOF Then
                m_rstTableHead.InitHeadRec(objTableHeadRec)

                m_szImageFileName = objTableHeadRec.BackImage
                m_bIgnoreTableReservations = objTableHeadRec.m_bIgnoreTableReservations

                TablePlan1.AddHeader(gblOptions.szAppPath, CInt(objTableHeadRec.m_Level), _
                                         objTableHeadRec.m_ScreenHeight, objTableHeadRec.m_ScreenWidth, objTableHeadRec.BackImage, _
                                         objTableHeadRec.Description, objTableHeadRec.m_bIgnoreTableReservations)
            Else
                ' No header row exists yet, so defaults are built: for level 4 the description is
                ' "Table Plan 4", and the plan control's width and height become the stored screen
                ' size. The delete button is hidden because there is no saved record to delete.
                txtDescription.Text = "Table Plan " & m_lCurrentOffset
                objTableHeadRec.m_Level = m_lCurrentOffset
                objTableHeadRec.m_ScreenWidth = TablePlan1.Width
                objTableHeadRec.m_ScreenHeight = TablePlan1.Height
                objTableHeadRec.Description = txtDescription.Text
                objTableHeadRec.m_bIgnoreTableReservations = chkIgnoreTableReservations.Checked
                TablePlan1.AddHeader(gblOptions.szAppPath, CInt(objTableHeadRec.m_Level), _
                                             objTableHeadRec.m_ScreenHeight, objTableHeadRec.m_ScreenWidth, _
                                             objTableHeadRec.BackImage, objTableHeadRec.Description, objTableHeadRec.m_bIgnoreTableReservations)
                DELETEButtonVisible = False
            End If
        End If
        m_rstTableHead.Close()

        ' These copies run even when the Open call fails. In that case objTableHeadRec is the
        ' freshly constructed record, and the fields show its defaults.
        txtDescription.Text = objTableHeadRec.Description
        txtOffset.Text = objTableHeadRec.m_Level
        chkIgnoreTableReservations.Checked = objTableHeadRec.m_bIgnoreTableReservations
        comImage.SelectedItemData = objTableHeadRec.BackImage

        ' Find is given the level filter, and the loop walks every matching detail row, copying
        ' each column into a TablePlanDetRec for the control.
        If m_rstTablePlanDet.Find("LevelNo=" & m_lCurrentOffset, False) Then
            While Not m_rstTablePlanDet.EOF
                Dim objTable As New TablePlanDetRec

                objTable.m_lTableNo = m_rstTablePlanDet.LongValue("TableNo")
                objTable.m_lLevelNo = m_rstTablePlanDet.LongValue("LevelNo")
                objTable.m_X1 = m_rstTablePlanDet.IntValue("xPos")
                objTable.m_Y1 = m_rstTablePlanDet.IntValue("yPos")
                objTable.m_lHeight = m_rstTablePlanDet.IntValue("Height")
                objTable.m_lWidth = m_rstTablePlanDet.IntValue("Width")
                objTable.m_TblType = m_rstTablePlanDet.IntValue("TableType")
                objTable.Caption = m_rstTablePlanDet.StringValue("Description")
                objTable.m_iSeatsAccross = m_rstTablePlanDet.IntValue("SeatsAccross")
                objTable.m_iSeatsDown = m_rstTablePlanDet.IntValue("SeatsDown")
                objTable.m_bAutoSizeTable = m_rstTablePlanDet.BoolValue("AutoSizeTable")
                objTable.m_lJoinedToTableNo = m_rstTablePlanDet.LongValue("TableJoinNo")
                objTable.ResTableRef = m_rstTablePlanDet.StringValue("ResTableRef")

                Dim objMapping As cDeliveryLocationMappings.cDeliveryLocationMappingsRec
                ' Delivery mappings are keyed by mapping type and table number. A table with no
                ' mapping gets empty code and location strings rather than Nothing, so later
                ' string use such as the Length test in SaveDetails does not hit a null.
                objMapping = m_rstDeliveryLocations.FindCacheFromType(cDeliveryLocationMappings.cDeliveryLocationMappingsRec.eMappingType.eTable, objTable.m_lTableNo)
                If objMapping IsNot Nothing Then
                    objTable.DeliveryCode = objMapping.Code
                    objTable.DeliveryLocation = objMapping.DeliveryLocation
                Else
                    objTable.DeliveryCode = String.Empty
                    objTable.DeliveryLocation = String.Empty
                End If

                ' A detail row can name a level whose header the control does not yet hold. That
                ' level is given a header here, before SetTable, so the table has a level to
                ' attach to.
                objTableHeadRec = TablePlan1.Header(objTable.m_lLevelNo)

                If objTableHeadRec Is Nothing Then
                    ' Upsert of the missing header: an existing row is edited, otherwise a new row
                    ' is keyed by the level number. Either way it gets the description "Level N"
                    ' and the control's current size. The row is copied into objTableHeadRec,
                    ' added to the control, then saved.
                    If m_rstTableHead.Find("LevelNo=" & objTable.m_lLevelNo, False) Then
                        m_rstTableHead.Edit()
                    Else
                        m_rstTableHead.AddNew()
                        m_rstTableHead.SetFields("LevelNo", objTable.m_lLevelNo)
                    End If

                    m_rstTableHead.SetFields("Description", "Level " & objTable.m_lLevelNo)
                    m_rstTableHead.SetFields("ScreenHeight", TablePlan1.Height)
                    m_rstTableHead.SetFields("ScreenWidth", TablePlan1.Width)
                    objTableHeadRec = New cTablePlanHeadRec
                    m_rstTableHead.InitHeadRec(objTableHeadRec)
                    TablePlan1.AddHeader(gblOptions.szAppPath, CInt(objTableHeadRec.m_Level), _
                                             objTableHeadRec.m_ScreenHeight, objTableHeadRec.m_ScreenWidth, _
                                             objTableHeadRec.BackImage, objTableHeadRec.Description, objTableHeadRec.m_bIgnoreTableReservations)

                    m_rstTableHead.Update()
                    m_rstTableHead.Close()
                End If
                ' Places the table in the control under its own level and table number. The third
                ' argument is always 0 in this form.
                TablePlan1.SetTable(objTable.m_lLevelNo, objTable.m_lTableNo, 0, objTable)
                m_rstTablePlanDet.MoveNext()
            End While
        End If
        m_rstTablePlanDet.Close()

        ' Switch the control to the level just loaded, so the tables shown are the ones for
        ' m_lCurrentOffset.
        TablePlan1.CurrentLevel = m_lCurrentOffset


        ' Redraw the button panel so buttons set up in the Load handler are shown.
        KeyboardControl1.DrawKeyboard(False, 1, 1)

        Return True

    End Function

    ''' <summary>
    ''' Double-clicking a table opens the same properties dialog as the Edit Table button.
    ''' </summary>
    Private Sub TablePlan1_TableDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.TablePlan.TablePlanEventArgs) Handles TablePlan1.TableDoubleClicked
        ShowTableProperties(e.Table)
    End Sub

    ''' <summary>
    ''' When a table is selected, the remove, edit, size, position and four arrow buttons get their
    ''' action offsets and the table number in their captions. A deselect, with a Nothing table,
    ''' blanks them through ClearSpecificButtons. The selection is stored last, so the remove and
    ''' edit handlers see the table just clicked.
    ''' </summary>
    Private Sub TablePlan1_TableSelected(ByVal sender As Object, ByVal e As CustomControl.TablePlan.TablePlanEventArgs) Handles TablePlan1.TableSelected
        If (e.Table Is Nothing) = False Then
            KeyboardControl1.UpdateButton(1, 3, 1, "Remove Table: " & e.Table.m_lTableNo, KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.eRemoveTable)
            KeyboardControl1.UpdateButton(1, 5, 1, "Edit Table: " & e.Table.m_lTableNo, KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.eTableProperties)


            KeyboardControl1.UpdateButton(1, 7, 1, "Size", KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.eSize)
            KeyboardControl1.UpdateButton(2, 7, 1, "Position", KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.ePosition)
            ' Arrow buttons get empty captions because the Load handler gave them arrow images.
            KeyboardControl1.UpdateButton(1, 9, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.eLeft)
            KeyboardControl1.UpdateButton(2, 9, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.eRight)
            KeyboardControl1.UpdateButton(1, 10, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.eUp)
            KeyboardControl1.UpdateButton(2, 10, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.WaiterOption, eTableOptions.eDown)
        Else
            ClearSpecificButtons()
        End If


        m_objCurrentTable = e.Table
    End Sub

    ''' <summary>
    ''' Removes the level's header and detail rows from the database and drops the cached records
    ''' for the level. Only the detail delete's outcome is returned. The plan control's contents are
    ''' left as they are.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        m_rstTableHead.DeleteALL("LevelNo = " & m_lCurrentOffset)
        DeleteRecord = m_rstTablePlanDet.DeleteALL("LevelNo = " & m_lCurrentOffset)
        m_rstTableHead.RemoveCacheRec(m_lCurrentOffset)
        m_rstTablePlanDet.RemoveCacheRec(m_lCurrentOffset)
    End Function

    ''' <summary>
    ''' Copies the form's header values onto the current row of objRecSetHeader. The caller must
    ''' already have called Edit or AddNew, and must call Update afterwards. The stored screen size
    ''' is the plan control's current size, not the size loaded from the row.
    ''' </summary>
    Private Sub DoDataExchange(ByVal objRecSetHeader As cRecordset)
        objRecSetHeader.SetFields("Description", txtDescription.Text)
        objRecSetHeader.SetFields("ScreenHeight", TablePlan1.Height)
        objRecSetHeader.SetFields("ScreenWidth", TablePlan1.Width)
        objRecSetHeader.SetFields("ImageFileName", m_szImageFileName)
        objRecSetHeader.SetFields("IgnoreTableReservations", chkIgnoreTableReservations.Checked)
    End Sub

    ''' <summary>
    ''' Writes every table held by the plan control as a detail row under level lOffset. Each
    ''' table's own level number is not used. The level's existing rows are deleted first, and
    ''' nothing is written if that delete reports failure. Each table is then found-and-edited or
    ''' added, filled in, and its delivery mapping is saved alongside.
    ''' </summary>
    Private Sub SaveDetails(ByVal objRecSetDetail As cRecordset, ByVal lOffset As Long)
        If objRecSetDetail.DeleteALL("LevelNo=" & lOffset) Then
            For Each objTable As TablePlanDetRec In TablePlan1.Tables
                ' Rows are matched on level and table number together, so the same table number
                ' may exist on different levels.
                If objRecSetDetail.Find("LevelNo=" & lOffset & " AND TableNo=" & objTable.m_lTableNo, False) Then
                    objRecSetDetail.Edit()
                Else
                    objRecSetDetail.AddNew()
                    objRecSetDetail.SetFields("LevelNo", lOffset)
                    objRecSetDetail.SetFields("TableNo", objTable.m_lTableNo)
                End If
                objRecSetDetail.SetFields("xPos", objTable.m_X1)
                objRecSetDetail.SetFields("yPos", objTable.m_Y1)
                objRecSetDetail.SetFields("Height", objTable.m_lHeight)
                objRecSetDetail.SetFields("Width", objTable.m_lWidth)
                objRecSetDetail.SetFields("TableType", objTable.m_TblType)
                objRecSetDetail.SetFields("Description", objTable.Caption)
                objRecSetDetail.SetFields("SeatsAccross", objTable.m_iSeatsAccross)
                objRecSetDetail.SetFields("SeatsDown", objTable.m_iSeatsDown)
                objRecSetDetail.SetFields("AutoSizeTable", objTable.m_bAutoSizeTable)
                objRecSetDetail.SetFields("TableJoinNo", objTable.m_lJoinedToTableNo)
                objRecSetDetail.SetFields("ResTableRef", objTable.ResTableRef)

                Dim szLocation As String = objTable.DeliveryLocation
                ' A table with no delivery location is mapped under a generated name: table 12
                ' becomes "Table 12". The mapping is stored with the table's delivery code, which
                ' may be empty.
                If szLocation.Length = 0 Then szLocation = "Table " & objTable.m_lTableNo

                m_rstDeliveryLocations.UpdateMappingFromCode(cDeliveryLocationMappings.cDeliveryLocationMappingsRec.eMappingType.eTable, objTable.m_lTableNo, szLocation, objTable.DeliveryCode)

                ' Each table's row is committed and the recordset closed inside the loop, so the
                ' next table starts with a fresh Find.
                objRecSetDetail.Update()
                objRecSetDetail.Close()

            Next
        End If
    End Sub

    ''' <summary>
    ''' Saves every header the plan control holds, including any created by LoadRecord for other
    ''' levels, then the level's tables. Each header is updated if its row exists or added under its
    ''' level number, and takes the form's description, image and reservation flag through
    ''' DoDataExchange. The result is False if any header Update fails. The outcome of SaveDetails
    ''' does not affect the result.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        Dim fOK As Boolean = True

        For Each objHeader As cTablePlanHeadRec In TablePlan1.Headers
            If m_rstTableHead.Open("SELECT * From TablePlanHead Where LevelNo=" & objHeader.m_Level, False) Then
                If Not m_rstTableHead.EOF Then
                    m_rstTableHead.Edit()
                Else
                    m_rstTableHead.AddNew()
                    m_rstTableHead.SetFields("LevelNo", objHeader.m_Level)
                End If

                DoDataExchange(m_rstTableHead)
                If m_rstTableHead.Update() = False Then fOK = False
            End If
            ' Close runs even when Open failed, so each pass of the loop starts from a closed
            ' recordset.
            m_rstTableHead.Close()
        Next

        SaveDetails(m_rstTablePlanDet, m_lCurrentOffset)
        Return fOK
    End Function

    ''' <summary>
    ''' Lays out the form and builds the fixed buttons. The width is split into 3 + KeyboardCols +
    ''' FunctionCols equal slots, and the keyboard takes two of them. For example, Width 1200 with
    ''' 10 and 2 columns gives slots of 80, a keyboard 160 wide and a plan 1040 wide. Each button is
    ''' taken from the keyboard if it already exists, otherwise created, then styled from the global
    ''' options and registered with InitFromButton.
    ''' </summary>
    Private Sub frmFunctionBarSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tableSpace As Double = (Width / (3 + cGlobalFlags.KeyboardCols + cGlobalFlags.FunctionCols))

        KeyboardControl1.Width = CInt(tableSpace * 2)
        KeyboardControl1.Left = Width - KeyboardControl1.Width
        TablePlan1.Width = Width - KeyboardControl1.Width
        TablePlan1.Left = 0

        KeyboardControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoSound)
        m_ButtonColor = cGlobalOptions.GetOption.m_ButtonColour
        KeyboardControl1.DefaultFontName = cGlobalOptions.GetOption.DefaultFontName
        KeyboardControl1.DefaultFontSize = cGlobalOptions.GetOption.DefaultFontSize
        KeyboardControl1.DefaultFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyboardControl1.DefaultFontColor = cGlobalOptions.GetOption.m_ButtonTextColour
        KeyboardControl1.DefaultButtonColor = cGlobalOptions.GetOption.m_ButtonColour

        ' The level is set again here because m_lCurrentOffset may have been set by LoadRecord
        ' before the form loaded.
        TablePlan1.CurrentLevel = m_lCurrentOffset

        Dim objButton As KeyboardControl.cButton = KeyboardControl1.ButtonObject(1, 1, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)

        ' The only button with a fixed action. KeyOffset 2 is eTableOptions.eAddNewTable, so
        ' pressing it reaches the add-table branch of OnButtonUp without any table being selected.
        objButton.KeyText = "Add New Table"

        objButton.KeysRight = 2
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.KeyOffset = 2
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        ' Buttons at (1,3), (1,4) and (1,5) get only styling and width here. Their caption and
        ' action offset are set by TablePlan1_TableSelected when a table is picked.
        objButton = KeyboardControl1.ButtonObject(1, 3, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 3, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeysRight = 2
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(1, 4, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 4, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.KeysRight = 2
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(1, 5, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 5, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeysRight = 2
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(1, 7, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 7, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeysRight = 1
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        ' Size and Position are sticky keys. OnButtonUp reads the sticky state to turn the
        ' matching mode on or off, and SetStickyKey keeps the two from being latched together.
        objButton.StickyKey = True

        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(2, 7, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 2, 7, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        objButton.StickyKey = True

        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(1, 9, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 9, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeyText = ""
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        ' Arrow buttons repeat while held, so OnRepeatKey fires over and over and the table keeps
        ' moving or growing. OnButtonUp then records a single snapshot when the button is
        ' released.
        objButton.RepeatKey = True
        objButton.SetImageFileName(gblOptions.szAppPath, "LeftArrow.bmp")
        objButton.ImagePosition = Theme.ImagePosition.ImageCentreTextBottom
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(2, 9, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 2, 9, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeyText = ""
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        objButton.RepeatKey = True
        objButton.SetImageFileName(gblOptions.szAppPath, "RightArrow.bmp")
        objButton.ImagePosition = Theme.ImagePosition.ImageCentreTextBottom
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(1, 10, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 10, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeyText = ""
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        objButton.RepeatKey = True
        objButton.SetImageFileName(gblOptions.szAppPath, "UpArrow.bmp")
        objButton.ImagePosition = Theme.ImagePosition.ImageCentreTextBottom
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        objButton = KeyboardControl1.ButtonObject(2, 10, 1)
        If objButton Is Nothing Then objButton = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 2, 10, 1, 1, KeyboardControl.cButton.eKeyBoardType.EposKeyboard)
        objButton.KeyText = ""
        objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.WaiterOption
        objButton.FontName = cGlobalOptions.GetOption.DefaultFontName
        objButton.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objButton.FontSize = cGlobalOptions.GetOption.DefaultFontSize
        objButton.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        objButton.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        objButton.RepeatKey = True
        objButton.SetImageFileName(gblOptions.szAppPath, "DownArrow.bmp")
        objButton.ImagePosition = Theme.ImagePosition.ImageCentreTextBottom
        KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, objButton)

        ' Draw once, after all buttons are registered, so the panel shows the final layout.
        KeyboardControl1.DrawKeyboard(False, 1, 1)

    End Sub

    ''' <summary>
    ''' Blanks the table-specific buttons and makes them Standard keys with offset 0, so they
    ''' trigger no action until another table is selected. It also clears (1,4), (1,6), (1,8) and
    ''' (2,8), which TableSelected does not fill.
    ''' </summary>
    Private Sub ClearSpecificButtons()
        KeyboardControl1.UpdateButton(1, 3, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(1, 4, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(1, 5, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(1, 6, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(1, 7, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(2, 7, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(1, 8, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(2, 8, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(1, 10, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(2, 10, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(1, 9, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
        KeyboardControl1.UpdateButton(2, 9, 1, String.Empty, KeyboardControl.cButton.enumKeyTypes.Standard, 0)
    End Sub

    ''' <summary>
    ''' Renumbers objTable to lNewTableNo. Any table already numbered lNewTableNo takes the old
    ''' number instead, swapping the two. Both lists are collected before anything changes, so the
    ''' swap is not applied twice. Example: renaming 5 to 7 when 7 exists makes 5 become 7 and 7
    ''' become 5. Captions are rewritten only when they read as the old number, so a custom caption
    ''' such as "Window" is kept.
    ''' </summary>
    Private Sub ChangeTableNo(ByVal objTable As TablePlanDetRec, ByVal lNewTableNo As Long)
        Dim objMoveToList As New ArrayList
        Dim objMoveToListRev As New ArrayList

        Dim lOldTable As Long = objTable.m_lTableNo

        '' check to see if we are just swapping tables.....
        For Each objThis As TablePlanDetRec In TablePlan1.Tables

            If objThis.m_lTableNo = lNewTableNo Then
                objMoveToList.Add(objThis)
            End If

            If objThis.m_lTableNo = objTable.m_lTableNo Then
                objMoveToListRev.Add(objThis)
            End If

        Next

        ' The swap back to the old number runs only when a table with the old number was found in
        ' the control.
        If objMoveToListRev.Count > 0 Then
            For Each objThis As TablePlanDetRec In objMoveToListRev
                If cUtilities.StringToLong(objThis.Caption) = objThis.m_lTableNo Then
                    ' The Long is converted to its decimal text, so a caption "5" becomes "7".
                    objThis.Caption = lNewTableNo
                End If

                objThis.m_lTableNo = lNewTableNo
            Next

            If objMoveToList.Count > 0 Then
                For Each objThis As TablePlanDetRec In objMoveToList
                    If cUtilities.StringToLong(objThis.Caption) = objThis.m_lTableNo Then
                        objThis.Caption = lOldTable
                    End If
                    objThis.m_lTableNo = lOldTable
                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' Opens the properties dialog for one table. On OK it copies the dialog's seats, caption,
    ''' shape, auto-size flag, reservation reference and delivery details into the table through the
    ''' plan control. It then applies any new table number, recomputes the size if auto-size is on,
    ''' and redraws the table. On cancel the table is left alone. The dialog is disposed either way.
    ''' </summary>
    Private Sub ShowTableProperties(ByVal objTable As TablePlanDetRec)
        If objTable Is Nothing = False Then
            Dim objFrm As frmTableProperties = New frmTableProperties(objTable, m_objResInterface)
            objFrm.ShowDialog()
            If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                TablePlan1.setSeats(objTable, objFrm.txtSeatsAccross.IntValue, objFrm.txtSeatsDown.IntValue)
                TablePlan1.setCaption(objTable, objFrm.txtDescription.Text)


                TablePlan1.setType(objTable, CInt(objFrm.comShape.SelectedItemData))
                TablePlan1.setAutoScale(objTable, objFrm.chkAutoSizeTable.Checked)

                TablePlan1.setResTableRef(objTable, objFrm.txtReservationTableNo.Text)

                TablePlan1.setDeliveryCode(objTable, objFrm.txtDeliveryCode.Text, objFrm.txtDeliveryLocation.Text)

                ' A NewTableNo of 0 or less means the number was not changed in the dialog.
                If objFrm.NewTableNo > 0 Then
                    ChangeTableNo(objTable, objFrm.NewTableNo)
                End If

                ''do auto size bit 
                If objTable.m_bAutoSizeTable Then
                    ' Each seat takes SeatSize plus 5 units of table edge. Every shape has a floor
                    ' of four grid spacings per side. With SeatSize 20 the margin is 25, and with
                    ' GridSpacing 10 the floor is 40.
                    Dim iMargin As Integer = TablePlan1.SeatSize + 5
                    Select Case objTable.m_TblType
                        Case TablePlanDetRec.TableType.Circular
                            If objTable.m_iSeatsAccross > 0 Then
                                Dim iWidthMargin As Integer = CInt(iMargin / 2)
                                Dim iHeightMargin As Integer = CInt(iMargin / 2)
                                Dim lAct As Integer = CInt(((objTable.m_lWidth / 2) + iWidthMargin))
                                Dim lAct1 As Integer = CInt(((objTable.m_lHeight / 2) + iHeightMargin))
                                Dim lHalfWidth As Integer = lAct
                                Dim lHalfHeight As Integer = lAct1
                                Dim ldfLength As Integer = CInt(2 * Math.PI * lHalfWidth)
                                ' Diameter chosen so the seats fit around the edge: 2 × (seats ×
                                ' margin / 2π − margin / 2). For 8 seats and a margin of 25 this
                                ' gives 2 × (31.83 − 12.5) ≈ 39. That is not above the 40 floor,
                                ' so the table becomes 40 × 40. A circular table with no seats
                                ' across keeps its size.
                                Dim lRequiredSize As Integer = CInt((2 * ((((objTable.m_iSeatsAccross * iMargin) / (2 * Math.PI)) - (iMargin / 2)))))
                                If lRequiredSize > (TablePlan1.GridSpacing * 4) Then
                                    objTable.m_lWidth = lRequiredSize
                                    objTable.m_lHeight = objTable.m_lWidth
                                Else
                                    objTable.m_lWidth = (TablePlan1.GridSpacing * 4)
                                    objTable.m_lHeight = objTable.m_lWidth
                                End If
                                TablePlan1.setWidthHeight(objTable, objTable.m_lWidth, objTable.m_lHeight)
                            End If
                        ' The width comes from seats across and the height from seats down. For
                        ' example, 4 seats across with a margin of 25 gives a width of 100. A
                        ' count of 0 keeps the current side, but that side is still raised to the
                        ' four-grid floor.
                        Case TablePlanDetRec.TableType.Square
                            Dim lNewWidth As Integer = objTable.m_lWidth
                            Dim lNewHeight As Integer = objTable.m_lHeight
                            ''two sides
                            If objTable.m_iSeatsAccross > 0 Then
                                lNewWidth = (iMargin * objTable.m_iSeatsAccross)
                            End If

                            If objTable.m_iSeatsDown > 0 Then
                                lNewHeight = (iMargin * objTable.m_iSeatsDown)
                            End If

                            If lNewWidth > (TablePlan1.GridSpacing * 4) Then
                                objTable.m_lWidth = lNewWidth
                            Else
                                objTable.m_lWidth = (TablePlan1.GridSpacing * 4)
                            End If

                            If lNewHeight > (TablePlan1.GridSpacing * 4) Then
                                objTable.m_lHeight = lNewHeight
                            Else
                                objTable.m_lHeight = (TablePlan1.GridSpacing * 4)
                            End If

                            TablePlan1.setWidthHeight(objTable, objTable.m_lWidth, objTable.m_lHeight)


                        ' Same sizing rule as square tables. The shape value differs only in how
                        ' the plan control draws it.
                        Case TablePlanDetRec.TableType.Rectangular
                            Dim lNewWidth As Integer = objTable.m_lWidth
                            Dim lNewHeight As Integer = objTable.m_lHeight
                            ''two sides
                            If objTable.m_iSeatsAccross > 0 Then
                                lNewWidth = (iMargin * objTable.m_iSeatsAccross)
                            End If

                            If objTable.m_iSeatsDown > 0 Then
                                lNewHeight = (iMargin * objTable.m_iSeatsDown)
                            End If

                            If lNewWidth > (TablePlan1.GridSpacing * 4) Then
                                objTable.m_lWidth = lNewWidth
                            Else
                                objTable.m_lWidth = (TablePlan1.GridSpacing * 4)
                            End If

                            If lNewHeight > (TablePlan1.GridSpacing * 4) Then
                                objTable.m_lHeight = lNewHeight
                            Else
                                objTable.m_lHeight = (TablePlan1.GridSpacing * 4)
                            End If

                            TablePlan1.setWidthHeight(objTable, objTable.m_lWidth, objTable.m_lHeight)

                    End Select
                End If

                ' Redraw after all the property and size changes, so the control shows the final
                ' state once.
                TablePlan1.RefreshTable(objTable)
            End If
            objFrm.Dispose()
            objFrm = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Runs when a keyboard button is released. The button's KeyOffset is cast to eTableOptions to
    ''' choose the action. Offsets that match no member, such as the 0 on cleared buttons, fall
    ''' through and do nothing.
    ''' </summary>
    Private Sub KeyboardControl1_OnButtonUp(ByVal sender As Object, ByVal e As CustomControl.KeyboardControl.cKeyboardEventArgs) Handles KeyboardControl1.OnButtonUp

        Dim eOp As eTableOptions = CInt(e.Key.KeyOffset)

        Select Case eOp
            Case eTableOptions.eAddNewTable

                ' The picker is given the control and the last number added. It returns a table
                ' number, shape and optional size only on OK; otherwise lSelectedTable stays 0 and
                ' nothing is added.
                Dim objFrmPickTable As frmPickTableForPlan = New frmPickTableForPlan(TablePlan1, m_lLastAddedTableNo)
                Dim lSelectedTable As Long = 0
                Dim eTableShape As TablePlanDetRec.TableType

                Dim objSelectedSize As TablePlanDetRec = Nothing

                Dim lLevel As Long = 0

                objFrmPickTable.StartPosition = FormStartPosition.CenterScreen
                objFrmPickTable.ShowDialog()
                If objFrmPickTable.DialogResult = Windows.Forms.DialogResult.OK Then
                    lSelectedTable = objFrmPickTable.SelectedTable
                    eTableShape = objFrmPickTable.SelectedShape
                    objSelectedSize = objFrmPickTable.SelectedSize
                End If
                objFrmPickTable.Dispose()
                objFrmPickTable = Nothing

                ' A MaxTableNo of 0 or less means there is no limit. Otherwise a number above it
                ' is rejected with an error and treated as not chosen.
                If lSelectedTable > 0 AndAlso _
                    cGlobalOptions.GetOption.MaxTableNo > 0 AndAlso _
                    lSelectedTable > cGlobalOptions.GetOption.MaxTableNo Then
                    ShowError("Error", "Maximum Table Number Is " & cGlobalOptions.GetOption.MaxTableNo)
                    lSelectedTable = 0
                End If

                If lSelectedTable > 0 Then

                    If lSelectedTable > 0 Then
                        Dim objTableDet As TablePlanDetRec
                        ' Duplicate check on the level being edited, using the control's in-memory
                        ' tables, which may hold unsaved additions. A match clears the selection
                        ' and records the level for the error message.
                        objTableDet = TablePlan1.Table(TablePlan1.CurrentLevel, lSelectedTable, 0)
                        If objTableDet Is Nothing = False Then
                            lSelectedTable = 0
                            lLevel = objTableDet.m_lLevelNo
                        End If
                    End If

                    If lSelectedTable > 0 Then
                        ' Duplicate check on every other level, using the saved detail rows.
                        ' Tables added on other levels but not yet saved are not in these rows.
                        If m_rstTablePlanDet.Find("LevelNo<>" & m_lCurrentOffset & " AND TableNo=" & lSelectedTable, False) Then
                            lSelectedTable = 0
                            lLevel = m_rstTablePlanDet.Fields("LevelNo")
                        End If
                        m_rstTablePlanDet.Close()
                    End If

                    If lSelectedTable > 0 Then
                        m_lLastAddedTableNo = lSelectedTable

                        Dim objTableDet As New TablePlanDetRec
                        ' With no size from the picker, both sides default to GridSpacing ×
                        ' m_lDefaultSize.
                        If objSelectedSize Is Nothing Then
                            objTableDet.m_lHeight = TablePlan1.GridSpacing * TablePlan1.m_lDefaultSize
                            objTableDet.m_lWidth = TablePlan1.GridSpacing * TablePlan1.m_lDefaultSize
                        Else
                            objTableDet.m_lHeight = objSelectedSize.m_lHeight
                            objTableDet.m_lWidth = objSelectedSize.m_lWidth
                        End If


                        objTableDet.m_X1 = TablePlan1.GridSpacing
                        objTableDet.m_Y1 = TablePlan1.GridSpacing
                        objTableDet.m_X2 = objTableDet.m_lWidth + objTableDet.m_X1
                        objTableDet.m_Y2 = objTableDet.m_lHeight + objTableDet.m_Y1

                        ' Finds a free spot, starting at one grid spacing from the top-left
                        ' corner. A spot counts as taken only if some table's top-left corner
                        ' matches it exactly; the new table then moves just past that table. Past
                        ' the control's width it wraps to the left edge, dropping by the blocker's
                        ' height plus a spacing. Example: GridSpacing 10 and a 40-wide table at
                        ' (10,10) give X = 10 + 40 + 10 = 60. After 1000 tries the last spot is
                        ' used.
                        For iLoop As Integer = 1 To 1000
                            Dim objCurrentBot As TablePlanDetRec = Nothing

                            For Each objTable As TablePlanDetRec In TablePlan1.Tables
                                If objTable.m_X1 = objTableDet.m_X1 AndAlso objTable.m_Y1 = objTableDet.m_Y1 Then
                                    objCurrentBot = objTable
                                    Exit For
                                End If
                            Next

                            If objCurrentBot Is Nothing Then
                                Exit For
                            End If

                            objTableDet.m_X1 = objCurrentBot.m_X1 + objCurrentBot.m_lWidth + TablePlan1.GridSpacing

                            If (objTableDet.m_X1 + objTableDet.m_lWidth) > TablePlan1.Width Then
                                objTableDet.m_X1 = TablePlan1.GridSpacing
                                objTableDet.m_Y1 += objCurrentBot.m_lHeight + TablePlan1.GridSpacing
                            End If
                        Next

                        ' New tables start with no seats and are placed on whichever level the
                        ' control is currently showing.
                        objTableDet.m_lTableNo = lSelectedTable
                        objTableDet.m_iSeatsDown = 0
                        objTableDet.m_iSeatsAccross = 0
                        objTableDet.m_TblType = eTableShape
                        objTableDet.m_lLevelNo = TablePlan1.CurrentLevel

                        TablePlan1.SetTable(objTableDet.m_lLevelNo, objTableDet.m_lTableNo, 0, objTableDet)
                        ' Each completed edit records a snapshot in the plan control.
                        TablePlan1.SaveNewSnapshot()

                    Else
                        ' lLevel holds the level where the duplicate number was found, from either
                        ' the in-memory check or the database check.
                        Dim objMsg As frmMsgBox = New frmMsgBox("Error", "Table Already Exists On Level: " & lLevel)
                        objMsg.initOK()
                        objMsg.ShowDialog()
                        objMsg.Dispose()
                    End If
                End If


            Case eTableOptions.eRemoveTable
                If m_objCurrentTable Is Nothing = False Then
                    ' A table with an open waiter track in the snapshot taken at construction
                    ' cannot be removed. Otherwise it is removed from the control only, and the
                    ' selection and its buttons are cleared.
                    If IsOpenTable(m_objCurrentTable.m_lTableNo) = False Then
                        TablePlan1.RemoveTable(m_objCurrentTable.m_lTableNo)
                        ClearSpecificButtons()
                        m_objCurrentTable = Nothing
                    Else
                        Dim objMsg As frmMsgBox = New frmMsgBox("Error", "Table Is An Open Track")
                        objMsg.initOK()
                        objMsg.ShowDialog()
                        objMsg.Dispose()
                    End If
                End If
            Case eTableOptions.ePosition
                ' The key's sticky state after the press decides the mode: latched turns position
                ' mode on, released turns it off.
                If e.Key.ButtonState = CustomControl.Theme.States.Sticky Then
                    m_eSizeMode = eSizeMode.ePosition
                Else
                    m_eSizeMode = eSizeMode.eNone
                End If
                KeyboardControl1.SetStickyKey(e.Key)

            Case eTableOptions.eSize
                If e.Key.ButtonState = CustomControl.Theme.States.Sticky Then
                    m_eSizeMode = eSizeMode.eSize
                Else
                    m_eSizeMode = eSizeMode.eNone
                End If
                KeyboardControl1.SetStickyKey(e.Key)

            Case eTableOptions.eTableProperties
                If m_objCurrentTable Is Nothing = False Then
                    ShowTableProperties(m_objCurrentTable)
                    TablePlan1.SaveNewSnapshot()
                End If
            ' Arrow moves happen during OnRepeatKey; here, on release, a single snapshot is
            ' recorded for the whole move.
            Case eTableOptions.eLeft
                TablePlan1.SaveNewSnapshot()
            Case eTableOptions.eRight
                TablePlan1.SaveNewSnapshot()
            Case eTableOptions.eUp
                TablePlan1.SaveNewSnapshot()
            Case eTableOptions.eDown
                TablePlan1.SaveNewSnapshot()
        End Select

    End Sub

    ''' <summary>
    ''' Copies the level on screen to a new level number entered by the user. Input that is not a
    ''' positive number is ignored. An existing number is reported as an error. Otherwise a header
    ''' row is added from the form's values and the plan control's tables are written under the new
    ''' number. The success message reflects only whether the header Update worked.
    ''' </summary>
    Private Sub frmTablePlanSetup_OnCopyPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCopyPressed
        Dim frmEntry As frmEntry = New frmEntry("Enter New Level Number", cMagCardConfig.eNumCardTypes.WaiterNo, 6, False, False, String.Empty)
        Dim lNewLevel As Long = 0
        Dim fAlreadyExists As Boolean = False

        frmEntry.ShowDialog()
        If frmEntry.DialogResult = Windows.Forms.DialogResult.OK Then
            Try
                ' CLng throws on text that is not numeric, and that case is treated as level 0,
                ' which is skipped below.
                lNewLevel = CLng(frmEntry.ReturnValue)
            Catch ex As System.Exception
                lNewLevel = 0
            End Try
            If lNewLevel > 0 Then
                fAlreadyExists = m_rstTableHead.Find("LevelNo=" & lNewLevel, False)
                m_rstTableHead.Close()
            End If
        End If
        frmEntry.Dispose()
        frmEntry = Nothing

        If lNewLevel > 0 Then
            If fAlreadyExists = True Then
                Dim msg As frmMsgBox = New frmMsgBox("Error", lNewLevel & " Already Exists")
                msg.initOK()
                msg.ShowDialog()
                msg.Dispose()
            Else
                Dim fSuccessAddHead As Boolean = True
                ' Checks again that the level is free before adding it. When the level is found
                ' here, it is reported as a failed copy.
                If m_rstTableHead.Find("LevelNo=" & lNewLevel, False) = False Then
                    m_rstTableHead.AddNew()
                    m_rstTableHead.SetFields("LevelNo", lNewLevel)
                    DoDataExchange(m_rstTableHead)

                    If m_rstTableHead.Update() = False Then
                        fSuccessAddHead = False
                    End If
                    SaveDetails(m_rstTablePlanDet, lNewLevel)
                Else
                    fSuccessAddHead = False
                End If

                m_rstTableHead.Close()


                If fSuccessAddHead Then
                    Dim msg As frmMsgBox = New frmMsgBox("Copy Complete", "Item Copied To Number " & lNewLevel)
                    msg.initOK()
                    msg.ShowDialog()
                    msg.Dispose()
                Else
                    Dim msg As frmMsgBox = New frmMsgBox("Error", "Failed To Copy To Number " & lNewLevel)
                    msg.initOK()
                    msg.ShowDialog()
                    msg.Dispose()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' The base form's delete and OK buttons are routed to DeleteRecord and SaveRecord. Their
    ''' return values are not used here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' True when any track in the snapshot has an m_Offset equal to the table number. False when
    ''' the snapshot or its track list is Nothing, or when nothing matches.
    ''' </summary>
    Private Function IsOpenTable(ByVal lTableNo As Long) As Boolean
        If m_objTracksResult Is Nothing = False AndAlso m_objTracksResult.m_arrTracks Is Nothing = False Then
            For Each objTrack As cTrackMasterRec In m_objTracksResult.m_arrTracks
                If objTrack Is Nothing = False AndAlso objTrack.m_Offset = lTableNo Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds the form and everything it needs before any level is loaded. It fetches the open
    ''' waiter tracks once for IsOpenTable, sets the button panel width and sound options, and opens
    ''' the table reservation interface passed to the properties dialog. It also fills the
    ''' background image list from the TablePlan image folder.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim objTracking As cTracking = New cTracking
        m_objTracksResult = objTracking.GetTracksList(cTransaction.eTrackType.WaiterTrack, _
                                   False, True, False, _
                                   cLog.eLogType.VoidOnTable, _
                                   gblOptions.objCurrentClerk, _
                                   gblOptions.cThisECR, gblOptions.objCurrentTransaction, _
                                   False, gblOptions.szAppPath, -1)
        objTracking.Disconnect()

        KeyboardControl1.KeysAccross = cGlobalFlags.FunctionCols

        If gblOptions.cThisECR Is Nothing = False Then
            KeyboardControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoSound)
            TablePlan1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoSound)
        End If

        Dim objInterfaceTableRes As cInterfaces.cTableResInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.TableResInterface), cInterfaces.cTableResInterface)
        Dim szLocationCode As String = objInterfaceTableRes.Location
        ' An empty location code on the reservation interface falls back to the global location
        ' code.
        If szLocationCode.Length = 0 Then
            szLocationCode = cGlobalOptions.GetOption.LocationCode
        End If

        If m_objResInterface Is Nothing Then m_objResInterface = New cResTableInterface(gblOptions.szAppPath, gblOptions.szVersionString)
        m_objResInterface.OpenInterface(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, objInterfaceTableRes.InterfaceType, objInterfaceTableRes.Port, objInterfaceTableRes.URL, szLocationCode, objInterfaceTableRes.SecondSecret, objInterfaceTableRes.AppID, cGlobalOptions.GetOption.LocationCode, objInterfaceTableRes, gblOptions.szVersionString)

        comImage.Items.Clear()
        comImage.AddCol(1, 500)

        Dim objItem As CustomControl.ComboBoxExItem = New CustomControl.ComboBoxExItem
        ' The first entry carries empty item data, so choosing it sets no background image.
        objItem.SetItem(1, "<NO IMAGE>")
        objItem.ItemData = String.Empty
        comImage.Items.Add(objItem)
        Dim szExt As String = String.Empty

        If IO.Directory.Exists(gblOptions.szImageFolders & "TablePlan") Then
            For Each szFileName As String In EposDatabase.cUtilities.GetFilesEx(gblOptions.szImageFolders & "TablePlan", "*.*")
                ' The extension is lower-cased before the test, so "Plan.JPG" is accepted. Only
                ' the file name, not the full path, is stored, because the header resolves it
                ' against the TablePlan folder.
                szExt = IO.Path.GetExtension(szFileName).ToLower
                Dim fValid As Boolean
                Select Case szExt
                    Case ".bmp" : fValid = True
                    Case ".jpg" : fValid = True
                    Case ".jpeg" : fValid = True
                    Case Else : fValid = False
                End Select

                If fValid Then

                    objItem = New CustomControl.ComboBoxExItem
                    objItem.SetItem(1, IO.Path.GetFileName(szFileName))
                    objItem.ItemData = IO.Path.GetFileName(szFileName)
                    comImage.Items.Add(objItem)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Applies the chosen image to the header of the level being edited. The image is reloaded and
    ''' a snapshot recorded only when the name actually changes. m_szImageFileName is updated either
    ''' way and is what DoDataExchange saves.
    ''' </summary>
    Private Sub comImage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comImage.SelectedIndexChanged
        If comImage.SelectedItemData Is Nothing = False Then
            m_szImageFileName = comImage.SelectedItemData

            Dim objHeader As cTablePlanHeadRec = TablePlan1.Header(CInt(m_lCurrentOffset))

            If objHeader Is Nothing = False Then
                If objHeader.BackImage <> m_szImageFileName Then
                    objHeader.ClearImage()
                    objHeader.BackImage = m_szImageFileName
                    objHeader.InitImage(gblOptions.szImageFolders & "TablePlan\")
                    TablePlan1.SaveNewSnapshot()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs repeatedly while an arrow button is held, moving or resizing the selected table one
    ''' step per call according to m_eSizeMode. With mode eNone the arrows do nothing. In size mode,
    ''' left and right shrink and grow the right edge, and up and down grow and shrink through the
    ''' top edge.
    ''' </summary>
    Private Sub KeyboardControl1_OnRepeatKey(ByVal sender As Object, ByVal e As KeyboardControl.cKeyboardEventArgs) Handles KeyboardControl1.OnRepeatKey
        Dim eOp As eTableOptions = CInt(e.Key.KeyOffset)

        Select Case eOp
            Case eTableOptions.eLeft
                Select Case m_eSizeMode
                    Case eSizeMode.ePosition
                        TablePlan1.ChangePosition(CustomControl.TablePlan.MoveOperation.Left, m_objCurrentTable)
                    Case eSizeMode.eSize
                        TablePlan1.ChangeSize(CustomControl.TablePlan.SizeOperation.ReduceRight, m_objCurrentTable)
                End Select
            Case eTableOptions.eRight
                Select Case m_eSizeMode
                    Case eSizeMode.ePosition
                        TablePlan1.ChangePosition(CustomControl.TablePlan.MoveOperation.Right, m_objCurrentTable)
                    Case eSizeMode.eSize
                        TablePlan1.ChangeSize(CustomControl.TablePlan.SizeOperation.IncreaseRight, m_objCurrentTable)
                End Select

            Case eTableOptions.eUp
                Select Case m_eSizeMode
                    Case eSizeMode.ePosition
                        TablePlan1.ChangePosition(CustomControl.TablePlan.MoveOperation.Up, m_objCurrentTable)
                    Case eSizeMode.eSize
                        TablePlan1.ChangeSize(CustomControl.TablePlan.SizeOperation.IncreaseTop, m_objCurrentTable)
                End Select
            Case eTableOptions.eDown
                Select Case m_eSizeMode
                    Case eSizeMode.ePosition
                        TablePlan1.ChangePosition(CustomControl.TablePlan.MoveOperation.Down, m_objCurrentTable)
                    Case eSizeMode.eSize
                        TablePlan1.ChangeSize(CustomControl.TablePlan.SizeOperation.ReduceTop, m_objCurrentTable)
                End Select
        End Select
    End Sub


End Class
