' Shows a reservation's pre-ordered items in a list where each row's quantity can be edited within
' per-item limits, and gives back the records the user kept. The constructor sets up the columns
' and calls ShowList to fill rows and a footer total. Editing a quantity fires OnItemQtyChanged,
' which re-prices that row through CalcVal and re-sums the footer through CalcTotal. On OK, the
' rows with a positive quantity have that quantity stored on their record and are collected for
' the caller to read through ItemsAdded after the form closes.
#Region "Imports"

Imports CustomControl
Imports EposDatabase
#End Region
Public Class frmReservationPreBookings
    Inherits frmPopupBase

#Region "Scan Menu Methods"

#Region "Properties"

    ''' <summary>
    ''' Records passed in by the caller. Rows keep the same record objects in ItemData, so OK writes
    ''' the chosen quantity straight back onto them.
    ''' </summary>
    Private m_arrItems() As cRCloudRequests.cPreOrderItemRec
    ''' <summary>
    ''' Filled only by the OK handler and cleared on every close path, so it is empty after Cancel
    ''' or when no row had a positive quantity.
    ''' </summary>
    Private m_arrAddItems As New ArrayList
#End Region

    Public Sub New(ByVal arrItems() As cRCloudRequests.cPreOrderItemRec)
        InitializeComponent()

        SetControlFonts()

        Me.m_arrItems = arrItems

        If gblOptions.cThisECR IsNot Nothing Then
            Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.fBeepOff)
        End If

        Me.RoundedListview1.ItemPadding = 12

        Me.Title = "Reservation Pre-Order"
        ' Four columns: description, unit price, an editable quantity box, and the line value that
        ' CalcVal keeps up to date.
        Me.RoundedListview1.AddCol(1, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description", RoundedListview.enumDataType.eString, RoundedListview.eColType.eNormal)
        Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXX", StringAlignment.Center, "Price", RoundedListview.enumDataType.eValue, RoundedListview.eColType.eNormal)
        Me.RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXX", StringAlignment.Near, "Qty", RoundedListview.enumDataType.eValue, RoundedListview.eColType.eFonticBox)
        Me.RoundedListview1.AddCol(4, 1, "XXXXXXXX", StringAlignment.Center, "Value", RoundedListview.enumDataType.eValue, RoundedListview.eColType.eNormal)
        Me.RoundedListview1.ShowHeaders = True

        ShowList()
    End Sub

    ''' <summary>
    ''' Builds one row per pre-order record and a footer that totals the value column. When called
    ''' off the UI thread it re-runs itself on the UI thread through Invoke.
    ''' </summary>
    Private Sub ShowList()
        If Me.InvokeRequired Then
            Dim d As New DelegateShowList(AddressOf ShowList)
            Me.Invoke(d)
        Else
            Me.RoundedListview1.SizeToCols(1)

            Dim objItem As RoundedListview.RoundedListViewItem
            Dim objPLU As New cPlu
            Dim dTotal As Double = 0
            For Each m_objPreOrderRec As cRCloudRequests.cPreOrderItemRec In m_arrItems
                ' Records that are Nothing, and records whose PLU is not in the PLU cache, are
                ' left out, so they can never be returned by OK.
                If m_objPreOrderRec IsNot Nothing AndAlso objPLU.FindCache(m_objPreOrderRec.m_lPLU) IsNot Nothing Then
                    objItem = New RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, m_objPreOrderRec.m_szDescription)
                    objItem.SetItem(2, 1, m_objPreOrderRec.m_dPrice)
                    objItem.SetItem(3, 1, m_objPreOrderRec.m_iQuantity)
                    ' The quantity box is limited to the record's own minimum and maximum.
                    objItem.SetMaxVal(3, 1, m_objPreOrderRec.m_iMax)
                    objItem.SetMinVal(3, 1, m_objPreOrderRec.m_iMin)
                    objItem.ItemData = m_objPreOrderRec
                    ' CalcVal needs ItemData, so it must be set first. A quantity of 3 at a price
                    ' of 2.50 puts 7.50 in the value column, and that value is added to the footer
                    ' total.
                    CalcVal(objItem, m_objPreOrderRec.m_iQuantity)
                    dTotal += cUtilities.StringToDouble(CType(objItem.Item(4, 1), String))
                    Me.RoundedListview1.Items.Add(objItem)
                End If
            Next

            ' setting visibility to True to update the slider button in one time after list sizing
            Me.RoundedListview1.Visible = True
            Me.RoundedListview1.SafeInvalidate()

            objItem = New RoundedListview.RoundedListViewItem
            objItem.SetItem(1, 1, "TOTAL:")
            objItem.SetItem(2, 1, "")
            objItem.SetItem(3, 1, "")
            objItem.SetItem(4, 1, dTotal)
            Me.RoundedListview1.AddFooterItem(objItem)

            Me.RoundedListview1.ShowFooters = True
            Me.RoundedListview1.SizeToCols(1)
            ' Sums the value column again from the rows now in the list and writes the result to
            ' the footer.
            CalcTotal()
        End If
    End Sub

    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        m_arrAddItems.Clear()
        DoCloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Reads the quantity from each row. A value that cannot be converted counts as 0, and only
    ''' rows above 0 are returned. The form closes with OK only if at least one row was kept, and
    ''' with Cancel otherwise.
    ''' </summary>
    Private Sub frmWastageBook_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Dim iQty As Integer = 0

        m_arrAddItems.Clear()

        For Each objItem As RoundedListview.RoundedListViewItem In Me.RoundedListview1.Items
            Dim m_objIngredient As cRCloudRequests.cPreOrderItemRec = CType(objItem.ItemData, cRCloudRequests.cPreOrderItemRec)
            Try
                iQty = CType(objItem.Item(3, 1), Integer)
            Catch ex As Exception
                iQty = 0
            End Try
            If iQty > 0 Then
                m_objIngredient.m_iUsedQty = iQty
                m_arrAddItems.Add(m_objIngredient)
            End If
        Next
        If m_arrAddItems.Count > 0 Then
            DoCloseForm(DialogResult.OK)
        Else
            DoCloseForm(DialogResult.Cancel)
        End If
    End Sub

    ''' <summary>
    ''' Only meaningful after the form has closed with OK.
    ''' </summary>
    Public ReadOnly Property ItemsAdded() As ArrayList
        Get
            Return m_arrAddItems
        End Get
    End Property

    ''' <summary>
    ''' Sets the dialog result through the base class and then closes the form itself.
    ''' </summary>
    Private Sub DoCloseForm(ByVal objRes As DialogResult)
        CloseForm(objRes)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Line value is the whole-number quantity times the record's unit price, written back as a
    ''' formatted string. The new quantity comes in as text.
    ''' </summary>
    Private Sub CalcVal(ByVal objItem As RoundedListview.RoundedListViewItem, ByVal szNewVal As String)
        Dim objPreOrderRec As cRCloudRequests.cPreOrderItemRec = CType(objItem.ItemData, cRCloudRequests.cPreOrderItemRec)
        Dim decVal As Decimal = cUtilities.StringToInt(szNewVal) * objPreOrderRec.m_dPrice
        objItem.SetItem(4, 1, cUtilities.FormatValAsString(decVal))
    End Sub

    ''' <summary>
    ''' Does nothing when no footer has been added yet. Otherwise it adds up column 4 of every row,
    ''' parsing the formatted strings back into numbers.
    ''' </summary>
    Private Sub CalcTotal()
        Dim objFooter As RoundedListview.RoundedListViewItem = Me.RoundedListview1.FooterItem
        Dim dTotal As Double = 0
        If objFooter IsNot Nothing Then
            For Each objItem As RoundedListview.RoundedListViewItem In Me.RoundedListview1.Items
                dTotal += cUtilities.StringToDouble(CType(objItem.Item(4, 1), String))
            Next
            objFooter.SetItem(4, 1, dTotal)
        End If
    End Sub

#End Region

    Private Delegate Sub DelegateShowList()

    ''' <summary>
    ''' Keeps the row value and the footer total in step with each quantity edit.
    ''' </summary>
    Private Sub RoundedListview1_OnItemQtyChanged(ByVal sender As Object, ByVal e As RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemQtyChanged
        CalcVal(e.Item, e.NewValue)
        CalcTotal()
    End Sub
End Class
