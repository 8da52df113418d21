' Lets the operator pick the whole table or one seat of the current transaction, then edit the
' seat layout and names. The constructor loads the table's plan record, copies it into the seat
' view and mirrors the transaction's seats. It then adds one seat per cover when there are none
' and the caller asks for it. Selection events store the chosen item in three fields that the
' function keys and the SeatNo property read. Keys that change seats or names update both the
' transaction and the view, so the two stay in step.
Option Strict On
Option Explicit On
Imports CustomControl.SeatView
Imports CustomControl
Imports EposDatabase


Public Class frmSeatEntry

#Region "Events and Event Procedures"

#End Region

#Region "Variables"

    ''' <summary>
    ''' Table number passed to the constructor; it builds the filter for the plan lookup.
    ''' </summary>
    Dim m_lCurrentTable As Long = 0
    ''' <summary>
    ''' View-side copy of the table plan record, built in the constructor and handed to the seat
    ''' view.
    ''' </summary>
    Dim m_objTable As TablePlanDetRec = Nothing
    Dim m_objTrans As cTransaction = Nothing
    Dim m_CollSeats As cCollection = Nothing
    ''' <summary>
    ''' Kind of item last selected in the seat view; eNone until the first selection event arrives.
    ''' </summary>
    Dim m_CurrentType As CustomControl.SeatView.eItemType = eItemType.eNone
    ''' <summary>
    ''' Table and seat records from the last selection event; both stay Nothing until then.
    ''' </summary>
    Private m_CurrentTable As CustomControl.TablePlanDetRec = Nothing
    Private m_CurrentSeat As CustomControl.TablePlanDetRec = Nothing

#End Region

#Region "Properties"

    ''' <summary>
    ''' Maps the last selection to a number: the seat's number for a seat, 0 for the table, and -1
    ''' when nothing is selected or the type is unknown.
    ''' </summary>
    Public ReadOnly Property SeatNo() As Integer
        Get

            Select Case m_CurrentType
                Case CustomControl.SeatView.eItemType.eSeat
                    Return m_CurrentSeat.m_iSeatNo
                Case CustomControl.SeatView.eItemType.eTable
                    Return 0
                Case CustomControl.SeatView.eItemType.eNone
                    Return -1
                Case Else
                    Return -1
            End Select
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Assigns the table built in the constructor to the seat view again at load time, if one was
    ''' built.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If m_objTable IsNot Nothing Then
            Me.SeatView1.Table = m_objTable
        End If
    End Sub

    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Clearing the type before closing means SeatNo reads -1 after the form closes this way.
    ''' </summary>
    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        m_CurrentType = eItemType.eNone
        CloseForm(DialogResult.OK)
    End Sub

#Region "Constructors"

    ''' <summary>
    ''' Builds the keyboard, loads the table layout, and syncs seats from objCurrentTrans. When
    ''' bUseCoversForSeats is set and the transaction has no seats, it creates seats from the cover
    ''' count.
    ''' </summary>
    Sub New(ByVal lCurrentTable As Long, ByRef objCurrentTrans As cTransaction, ByVal bUseCoversForSeats As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.lblDesc.Text = cUsrTxt.Txt("Select Table / Seat")
        Title = cUsrTxt.Txt("Enter Seat Number")

        ' Six function keys, one for each non-zero eNumKeybActions value.
        Dim iNoKeys As Integer = 6
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Me.KeyboardControl1.KeyboardTheme = cGlobalOptions.GetOption.DefaultTheme
        Me.KeyboardControl1.DefaultFontName = cGlobalOptions.GetOption.DefaultFontName
        Me.KeyboardControl1.DefaultFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        Me.KeyboardControl1.DefaultFontSize = Me.GetDefaultFontSize
        Me.KeyboardControl1.DefaultFontColor = cGlobalOptions.GetOption.m_ButtonTextColour
        Me.KeyboardControl1.KeysDown = iNoKeys
        ' Sets the keyboard's BeepDisabled from the ECR eBeeps flag; skipped when there is no ECR
        ' record.
        If gblOptions.cThisECR IsNot Nothing Then Me.KeyboardControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eBeeps)
        m_objTrans = objCurrentTrans
        Dim iLoop As Integer
        Dim keyb_but As KeyboardControl.cButton
        Dim cTableRowObj As cTablePlanDet
        Dim ctableRow As cTablePlanDetRec
        ' KeyOffset is set to the loop index, and OnButtonUp casts it back to eNumKeybActions. Key
        ' positions and enum values must stay in the same order.
        For iLoop = 1 To iNoKeys
            keyb_but = New KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, iLoop, 1, 1, KeyboardControl.cButton.eKeyBoardType.eButtons)
            keyb_but.KeyType = KeyboardControl.cButton.enumKeyTypes.eFunction
            keyb_but.KeyOffset = CLng(iLoop)
            keyb_but.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour

            ' The loop index is compared with enum values, not screen order, so key 2 gets
            ' "Description" and key 3 "Print Summary".
            Select Case iLoop
                Case eNumKeybActions.eOpen
                    keyb_but.KeyText = cUsrTxt.Txt("Open") '"Open"
                Case eNumKeybActions.ePrintSummary
                    keyb_but.KeyText = cUsrTxt.Txt("Print Summary") '"Print Summary"
                Case eNumKeybActions.eEnterDesc
                    keyb_but.KeyText = cUsrTxt.Txt("Description") '"Description"
                Case eNumKeybActions.eAddSeat
                    keyb_but.KeyText = cUsrTxt.Txt("Add Seat") '"Add Seat"
                Case eNumKeybActions.eRemoveSeat
                    keyb_but.KeyText = cUsrTxt.Txt("Remove Seat")
                Case eNumKeybActions.eSeatDescription
                    keyb_but.KeyText = cUsrTxt.Txt("Fixed Seat Name")
            End Select
            KeyboardControl1.InitFromButton(gblOptions.szAppPath, 1, 1, keyb_but)
        Next
        KeyboardControl1.DrawKeyboard(False, 1, 1)
        m_lCurrentTable = lCurrentTable
        cTableRowObj = New cTablePlanDet
        ctableRow = New cTablePlanDetRec
        ' Looks up the plan row by a "TableNo=<n>" filter; with no row, a default record for this
        ' table number is built instead.
        If cTableRowObj.Find("TableNo=" & m_lCurrentTable, False) = True Then
            ctableRow.InitFromDatabase(cTableRowObj)
        Else
            ctableRow.InitDefault(0, m_lCurrentTable)
        End If
        cTableRowObj.Close()
        If ctableRow IsNot Nothing Then
            m_objTable = New CustomControl.TablePlanDetRec
            m_objTable.m_lHeight = ctableRow.m_Height
            m_objTable.m_lWidth = ctableRow.m_Width
            m_objTable.m_lTableNo = ctableRow.m_TableNo
            ' A track name already on the transaction takes priority over the plan's description
            ' as the table caption.
            If m_objTrans.TrackName.Length = 0 Then
                m_objTable.Caption = ctableRow.Description
            Else
                m_objTable.Caption = m_objTrans.TrackName
            End If
            m_objTable.m_TblType = ctableRow.m_TableType
            m_objTable.m_iSeatsAccross = ctableRow.m_SeatsAccross
            m_objTable.m_iSeatsDown = ctableRow.m_SeatsDown
            If m_objTable IsNot Nothing Then
                Me.SeatView1.Table = m_objTable
            End If

            'Populate the seats
            Dim objSeat As EposDatabase.cSeatInfo
            Dim objSeatViewCell As CustomControl.SeatView.cSeatInfo
            Dim objTableRec As CustomControl.TablePlanDetRec
            Dim iCount As Integer
            iCount = 0
            ' Each transaction seat either renames a seat the view already has or is added as a
            ' new named seat; iCount counts transaction seats, not added cells.
            For Each objSeat In m_objTrans.GetSeats.Items
                iCount += 1
                objTableRec = Me.SeatView1.Seat(objSeat.SeatNo)
                If objTableRec Is Nothing Then
                    objSeatViewCell = New CustomControl.SeatView.cSeatInfo(objSeat.SeatNo)
                    objSeatViewCell.m_szName = objSeat.SeatName
                    Me.SeatView1.AddSeat(objSeatViewCell, True)
                Else
                    objTableRec.Caption = objSeat.SeatName
                End If
            Next

            ' Cover-based seats are created only when the transaction had no seats at all and the
            ' caller enabled it.
            If iCount = 0 Then
                If bUseCoversForSeats = True Then
                    Dim iNo As Integer
                    ' Only cover counts from 1 to 19 create seats; 0 or 20 and above leave the
                    ' table without seats.
                    If objCurrentTrans.Covers(False) > 0 AndAlso objCurrentTrans.Covers(False) < 20 Then
                        For iNo = 1 To objCurrentTrans.Covers(False)
                            Dim iSeatNo As Integer
                            ' Numbering continues from the view's current count. For example, with
                            ' 0 seats shown and 3 covers, seats 1, 2 and 3 go into both the
                            ' transaction and the view.
                            iSeatNo = Me.SeatView1.NoOfSeats + 1
                            m_objTrans.SetSeat(New EposDatabase.cSeatInfo(iSeatNo))
                            Me.SeatView1.AddSeat(New SeatView.cSeatInfo(iSeatNo), True)
                        Next
                    End If
                End If
            End If
        End If
        ' Starts with the table selected rather than a seat.
        Me.SeatView1.SelectTable()
    End Sub

#End Region

    'Seats
    Private Enum eNumKeybActions
        eNone = 0
        eOpen = 1
        eEnterDesc = 2
        ePrintSummary = 3
        eAddSeat = 4
        eRemoveSeat = 5
        eSeatDescription = 6
    End Enum

    Private Sub KeyboardControl1_OnButtonUp(ByVal sender As Object, ByVal e As CustomControl.KeyboardControl.cKeyboardEventArgs) Handles KeyboardControl1.OnButtonUp
        ' KeyOffset holds the loop index given in the constructor, so this cast gives the action
        ' for the pressed key.
        Dim iKey As eNumKeybActions = CType(e.Key.KeyOffset, eNumKeybActions)
        Select Case iKey
            Case eNumKeybActions.eAddSeat
                Dim iSeatNo As Integer
                ' The new seat always takes the next number; with 4 seats shown, seat 5 is added
                ' to the transaction and then the view.
                iSeatNo = Me.SeatView1.NoOfSeats + 1
                m_objTrans.SetSeat(New EposDatabase.cSeatInfo(iSeatNo))
                Me.SeatView1.AddSeat(New SeatView.cSeatInfo(iSeatNo), True)
            Case eNumKeybActions.eRemoveSeat
                Dim iSeats As Integer
                iSeats = Me.SeatView1.NoOfSeats
                ' The last seat can never be removed. Only the highest-numbered seat is tried, and
                ' only if the transaction reports it empty and removes it; the view then drops its
                ' seat.
                If iSeats > 1 Then
                    If m_objTrans.RemoveSeatIfEmpty(iSeats) Then
                        iSeats = Me.SeatView1.RemoveSeat()
                    End If
                End If
            Case eNumKeybActions.eOpen
                ' Open does nothing until a table or seat has been selected.
                If m_CurrentType <> eItemType.eNone Then
                    CloseForm(DialogResult.OK)
                End If
            Case eNumKeybActions.ePrintSummary
                ' Prints the seat summary of the current transaction on this ECR's receipt printer
                ' for the current clerk.
                cPrinting.PrintSeatView(m_objTrans, gblOptions.objCurrentClerk, gblOptions.cThisECR.ReceiptPrinter, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, Nothing, Nothing, Nothing)
            Case eNumKeybActions.eEnterDesc
                Dim frmNumInput As CustomControl.frmPopupKeyboard
                frmNumInput = New CustomControl.frmPopupKeyboard(CType(Nothing, System.Windows.Forms.TextBox),
                                                                 cGlobalOptions.GetOption.m_BackGround1,
                                                                 cGlobalOptions.GetOption.m_BackGround2,
                                                                 cGlobalOptions.GetOption.m_ButtonColour,
                                                                 cGlobalOptions.GetOption.m_TextColour,
                                                                 cGlobalOptions.GetOption.DefaultTheme,
                                                                 gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eBeeps),
                                                                 0,
                                                                 True,
                                                                 String.Empty,
                                                                 cGlobalOptions.GetOption.m_ButtonTextColour,
                                                                 gblOptions.eLookAndFeel)
                ' Prefills the popup with the current caption; with no selection the text is not
                ' set here.
                Select Case m_CurrentType
                    Case eItemType.eTable
                        frmNumInput.Text = m_CurrentTable.Caption
                    Case eItemType.eSeat
                        frmNumInput.Text = m_CurrentSeat.Caption
                End Select
                frmNumInput.ShowDialog()
                If frmNumInput.DialogResult = DialogResult.OK Then
                    Select Case m_CurrentType
                        Case eItemType.eTable
                            m_CurrentTable.Caption = frmNumInput.Text
                            ' A table caption is stored as the transaction's track name, which the
                            ' constructor uses as the caption next time.
                            m_objTrans.TrackName = m_CurrentTable.Caption
                            ' An empty caption makes the label fall back to "Table <number>".
                            If m_CurrentTable.Caption = "" Then
                                Me.lblDesc.Text = cUsrTxt.Txt("Table") & " " & CStr(m_CurrentTable.m_lTableNo)
                            Else
                                Me.lblDesc.Text = m_CurrentTable.Caption

                            End If
                        Case eItemType.eSeat
                            m_CurrentSeat.Caption = frmNumInput.Text
                            ' Writes the seat name into the transaction's matching seat so it
                            ' persists beyond the view.
                            m_objTrans.GetSeat(m_CurrentSeat.m_iSeatNo).SeatName = m_CurrentSeat.Caption
                            If m_CurrentSeat.Caption = "" Then
                                Me.lblDesc.Text = cUsrTxt.Txt("Seat") & " " & CStr(m_CurrentSeat.m_iSeatNo)
                            Else
                                Me.lblDesc.Text = m_CurrentSeat.Caption
                            End If
                    End Select
                    ' Redraws the seat view so the new caption shows.
                    Me.SeatView1.SafeInvalidate()
                End If
                frmNumInput.Dispose()
                frmNumInput = Nothing
            Case eNumKeybActions.eSeatDescription
                Dim cReasonCode As cReasonCodesRec = Nothing
                Dim myReasonCodes As cReasonCodes = New cReasonCodes
                Dim frmReason As New frmSelectReasonCode
                ' Lists reason codes of the fixed seat description type; the chosen one becomes
                ' the caption.
                frmReason.InitList(cReasonCodes.eReasonCodes.eFixedSeatDesc, Nothing)
                frmReason.ShowDialog(Me)
                If frmReason.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim LargeList As CustomControl.RoundedListview.RoundedListViewItem = frmReason.SelectedItem
                    If LargeList IsNot Nothing Then
                        ' The selected list item's LongItemData is the key used to find the reason
                        ' code in the cache; no match leaves every caption unchanged.
                        cReasonCode = myReasonCodes.FindCache(cReasonCodes.eReasonCodes.eFixedSeatDesc, LargeList.LongItemData)
                        If cReasonCode IsNot Nothing Then
                            Select Case m_CurrentType
                                Case eItemType.eTable
                                    m_CurrentTable.Caption = cReasonCode.Description
                                    ' Same update as the Description key: track name for a table,
                                    ' seat name for a seat, label fallback on empty text.
                                    m_objTrans.TrackName = m_CurrentTable.Caption
                                    If m_CurrentTable.Caption = "" Then
                                        Me.lblDesc.Text = cUsrTxt.Txt("Table") & " " & CStr(m_CurrentTable.m_lTableNo)
                                    Else
                                        Me.lblDesc.Text = m_CurrentTable.Caption
                                    End If
                                Case eItemType.eSeat
                                    m_CurrentSeat.Caption = cReasonCode.Description
                                    m_objTrans.GetSeat(m_CurrentSeat.m_iSeatNo).SeatName = m_CurrentSeat.Caption
                                    If m_CurrentSeat.Caption = "" Then
                                        Me.lblDesc.Text = cUsrTxt.Txt("Seat") & " " & CStr(m_CurrentSeat.m_iSeatNo)
                                    Else
                                        Me.lblDesc.Text = m_CurrentSeat.Caption
                                    End If
                            End Select
                            Me.SeatView1.SafeInvalidate()
                        End If
                    End If
                End If
                frmReason.Dispose()
                frmReason = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Stores the selection for the other handlers, shows the item's name with its quantity and
    ''' total, and relabels two keys.
    ''' </summary>
    Private Sub SeatView1_OnSelection(ByVal sender As Object, ByVal e As SeatView.SeatViewEventArgs) Handles SeatView1.OnSelection
        Dim s1, s2, s3 As String
        s1 = "" : s2 = "" : s3 = ""
        m_CurrentType = e.ItemType
        m_CurrentTable = e.Table
        m_CurrentSeat = e.Seat
        Select Case e.ItemType
            Case CustomControl.SeatView.eItemType.eTable
                s1 = cUsrTxt.Txt("Table Name")
                s2 = cUsrTxt.Txt("Use Table") & " " & e.Table.m_lTableNo
                ' Seat index 0 gives the table-level quantity and value, matching SeatNo's 0 for a
                ' table. The "#0.00" format shows 12.5 as "12.50".
                s3 = cUsrTxt.Txt("Qty") & ":" & m_objTrans.SeatItemQty(0) & " " & cUsrTxt.Txt("Total") & ":" & Format(m_objTrans.SeatItemValue(0), "#0.00")
                If e.Table.Caption = "" Then
                    Me.lblDesc.Text = cUsrTxt.Txt("Table") & " " & e.Table.m_lTableNo & " " & s3
                Else
                    Me.lblDesc.Text = e.Table.Caption & " " & s3
                End If
            Case CustomControl.SeatView.eItemType.eSeat
                s1 = cUsrTxt.Txt("Seat Name")
                s2 = cUsrTxt.Txt("Use Seat") & " " & e.Seat.m_iSeatNo
                s3 = cUsrTxt.Txt("Qty") & ":" & m_objTrans.SeatItemQty(e.Seat.m_iSeatNo) & " " & cUsrTxt.Txt("Total") & ":" & Format(m_objTrans.SeatItemValue(e.Seat.m_iSeatNo), "#0.00")
                If e.Seat.Caption = "" Then
                    Me.lblDesc.Text = cUsrTxt.Txt("Seat") & " " & e.Seat.m_iSeatNo & " " & s3
                Else
                    Me.lblDesc.Text = e.Seat.Caption & " " & s3
                End If
        End Select
        ' When the item type is neither table nor seat, s1 and s2 stay empty, so both keys get
        ' blank text.
        KeyboardControl1.ButtonObject(1, 1, 1).KeyText = s2
        KeyboardControl1.ButtonObject(1, 2, 1).KeyText = s1
        KeyboardControl1.DrawKeyboard(False, 1, 1)
    End Sub

    ''' <summary>
    ''' A double-click records the item like a single selection and closes with OK at once, unless
    ''' the type is eNone.
    ''' </summary>
    Private Sub SeatView1_OnSelectionDblClick(ByVal sender As Object, ByVal e As CustomControl.SeatView.SeatViewEventArgs) Handles SeatView1.OnSelectionDblClick
        m_CurrentType = e.ItemType
        m_CurrentTable = e.Table
        m_CurrentSeat = e.Seat
        If m_CurrentType <> eItemType.eNone Then
            CloseForm(DialogResult.OK)
        End If
    End Sub
#End Region
End Class
