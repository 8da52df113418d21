' A dialog that edits one table-plan record: its table number, caption, seat counts, shape,
' auto-size flag, reservation table reference and delivery fields. The constructor copies the
' record's values into the input controls and loads the reservation tables once from the
' reservation interface. That loaded list then drives both the reservation field's popup style and
' the pick list in the enquiry handler. Changing the shape combo switches which seat inputs and
' labels show, and OK closes the form with DialogResult.OK after tidying the description.
Imports EposDatabase

Public Class frmTableProperties
    Inherits frmProgramBase

#Region "Initialisation"
    Private m_objCurrentTable As CustomControl.TablePlanDetRec
    Private m_objResInterface As cResTableInterface
    ''' <summary>
    ''' Table number at open time, kept so NewTableNo can tell whether the user actually renumbered
    ''' the table.
    ''' </summary>
    Private m_lStartTableNo As Int64
    ''' <summary>
    ''' Filled once in the constructor from GetTables. When it is empty, the reservation field gets
    ''' no list popup and the enquiry handler does nothing.
    ''' </summary>
    Private m_arrTableMaps As System.Collections.ArrayList = New ArrayList


    ''' <summary>
    ''' Returns the typed number only when it is positive and differs from the starting number,
    ''' otherwise 0, which means no renumbering. For example, starting at 12, typing 15 gives 15,
    ''' while typing 12 or 0 gives 0.
    ''' </summary>
    Public ReadOnly Property NewTableNo() As Int64
        Get
            Dim iRetVal As Int64 = 0
            If (txtTableNo.LongValue > 0) AndAlso (m_lStartTableNo <> txtTableNo.LongValue) Then
                iRetVal = txtTableNo.LongValue
            End If
            Return iRetVal
        End Get
    End Property

    Public Sub New(ByVal objTable As CustomControl.TablePlanDetRec, ByVal objResInterface As cResTableInterface)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bDoesNotBroadcast = True

        m_objResInterface = objResInterface
        ' Replaces the empty list from the field initialiser, and must run before the popup check
        ' at the end of the constructor reads Count.
        m_arrTableMaps = m_objResInterface.GetTables()
        Me.Title = "Table " & objTable.m_lTableNo & " Properties"
        m_objCurrentTable = objTable
        m_lStartTableNo = objTable.m_lTableNo

        ' Each item carries its TableType as item data, so the record's type can be selected by
        ' value below.
        Me.comShape.Items.Clear()
        Me.comShape.AddCol(1, 400)
        Me.comShape.Items.Add(New CustomControl.ComboBoxExItem("Square", CustomControl.TablePlanDetRec.TableType.Square))
        Me.comShape.Items.Add(New CustomControl.ComboBoxExItem("Circle", CustomControl.TablePlanDetRec.TableType.CircleTable))
        Me.comShape.Items.Add(New CustomControl.ComboBoxExItem("Diamond", CustomControl.TablePlanDetRec.TableType.DiamondTable))

        Me.txtTableNo.Text = m_objCurrentTable.m_lTableNo
        Me.txtDescription.Text = m_objCurrentTable.Caption

        Me.txtSeatsAccross.Text = m_objCurrentTable.m_iSeatsAccross
        Me.txtSeatsDown.Text = m_objCurrentTable.m_iSeatsDown

        Me.comShape.SelectedItemData = m_objCurrentTable.m_TblType

        Me.chkAutoSizeTable.Checked = m_objCurrentTable.m_bAutoSizeTable
        Me.txtReservationTableNo.Text = m_objCurrentTable.ResTableRef
        Me.txtDeliveryCode.Text = m_objCurrentTable.DeliveryCode
        Me.txtDeliveryLocation.Text = m_objCurrentTable.DeliveryLocation

        ' The list-style popup is only offered when there are reservation tables to choose from.
        If m_arrTableMaps.Count > 0 Then
            Me.txtReservationTableNo.PopupType = CustomControl.InputBox.MaskOptions.eMasked_List
        End If
    End Sub
#End Region


#Region "Form Events"

    Private Sub comShape_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comShape.SelectedIndexChanged
        Dim objType As CustomControl.TablePlanDetRec.TableType

        ' With no selection, the Square layout with two seat counts is used.
        If Not comShape.SelectedItemData Is Nothing Then
            objType = CType(comShape.SelectedItemData, CustomControl.TablePlanDetRec.TableType)
        Else
            objType = CustomControl.TablePlanDetRec.TableType.Square
        End If

        Select Case objType
            Case CustomControl.TablePlanDetRec.TableType.Square
                Me.txtSeatsAccross.Visible = True
                Me.txtSeatsDown.Visible = True
                Me.Label4.Visible = True
                Me.Label3.Visible = True
                Me.Label4.Text = "Seats Down:"
                Me.Label3.Text = "Seats Across:"

            Case CustomControl.TablePlanDetRec.TableType.DiamondTable
                Me.txtSeatsAccross.Visible = True
                Me.txtSeatsDown.Visible = True
                Me.Label4.Visible = True
                Me.Label3.Visible = True
                Me.Label4.Text = "Seats Down:"
                Me.Label3.Text = "Seats Across:"

            ' A circle has a single seat count, so Seats Down and its label are hidden and the
            ' across field is relabelled "Seats:".
            Case CustomControl.TablePlanDetRec.TableType.CircleTable
                Me.txtSeatsAccross.Visible = True
                Me.txtSeatsDown.Visible = False
                Me.Label4.Visible = False
                Me.Label3.Visible = True
                Me.Label4.Text = "Seats Down:"
                Me.Label3.Text = "Seats:"

        End Select
    End Sub


    Private Sub frmTableProperties_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        ' When cUtilities.AllNumbers accepts the description, it is cleared before closing.
        If EposDatabase.cUtilities.AllNumbers(Me.txtDescription.Text) Then Me.txtDescription.Text = String.Empty
        Me.CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub
#End Region

    Private Sub txtReservationTableNo_OnEnquiry(ByVal sender As Object, ByVal e As EventArgs) Handles txtReservationTableNo.OnEnquiry
        Dim objList As frmListSelection
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim rTableMap As cResTableInterface.TableDisplayRec
        Dim iItemId As String

        If m_arrTableMaps.Count > 0 Then
            objList = New frmListSelection
            objList.Title = cUsrTxt.Txt("Select Table")
            objList.AddCol(1, "XXXXXXXXXXXXXXXXXXXX", "Id")
            objList.AddCol(2, "XXXXXXXXXXXXXXXXXXXX", "Description")
            objList.ShowHeaders = True

            ' A "<<BLANK>>" first row lets the user clear the reservation reference. Its Id column
            ' is empty, and it is recognised by its item data below.
            objItem = New CustomControl.RoundedListview.RoundedListViewItem
            objItem.ItemData = "<<BLANK>>"
            objItem.SetItem(1, 1, "")
            objItem.SetItem(2, 1, "<<BLANK>>")
            objList.AddItem(objItem)

            For Each rTableMap In m_arrTableMaps
                objItem = New CustomControl.RoundedListview.RoundedListViewItem
                objItem.ItemData = rTableMap.m_szId
                objItem.SetItem(1, 1, rTableMap.m_szId)
                objItem.SetItem(2, 1, rTableMap.m_szDescription)
                objList.AddItem(objItem)
            Next

            objList.AutoSetColWidths()
            objList.ShowDialog()
            ' A cancelled list leaves both the reservation field and the description unchanged.
            If objList.DialogResult = Windows.Forms.DialogResult.OK Then
                iItemId = objList.SelectedItem()

                If iItemId <> "<<BLANK>>" Then
                    Me.txtReservationTableNo.Text = iItemId

                    ' The picked id fills the description only when the description is still
                    ' empty, so a typed caption is never overwritten.
                    If Me.txtDescription.Text.Length = 0 Then
                        Me.txtDescription.Text = iItemId
                    End If
                Else
                    Me.txtReservationTableNo.Text = ""
                End If

            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' after its selection has been read.
            objList.Dispose()
            objList = Nothing

        End If

    End Sub

End Class
