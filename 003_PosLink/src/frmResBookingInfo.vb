' Displays the details of a single table reservation booking in a dialog. The constructor takes a
' booking result and the reservation interface type, and builds the columns of three list views.
' It relabels two note captions for one interface type, copies booking fields into text boxes, and
' hides the label and box of optional fields that are empty. Payments, extras and pre-orders fill
' the list views, and any tab whose list ends up empty is removed. The OK and Cancel events close
' the form with the matching dialog result.
Imports EposDatabase.cUtilities

Public Class frmResBookingInfo

    ''' <summary>
    ''' Closing with DialogResult.Cancel lets a caller that showed this form as a dialog tell a
    ''' cancel apart from the OK path handled below.
    ''' </summary>
    Private Sub frmResBookingInfo_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmResBookingInfo_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' All display work happens here rather than in Load, so the form is fully populated as soon as
    ''' it is constructed. InitializeComponent must run first because every control used below is
    ''' created there.
    ''' </summary>
    Public Sub New(ByVal objBookingInfo As cResTableInterface.cGetBookingInfoResult, ByVal eInterfaceType As EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ' set up the list view
        Me.lstPayments.Columns.Clear()
        ' Columns are cleared and re-added so the layout set here replaces anything defined in the
        ' designer; widths are in pixels.
        Me.lstPayments.Columns.Add("Date", 120, HorizontalAlignment.Left)
        Me.lstPayments.Columns.Add("Ref", 160, HorizontalAlignment.Left)
        Me.lstPayments.Columns.Add("Amount", 80, HorizontalAlignment.Left)
        Me.lstPayments.Items.Clear()

        Me.lstExtras.Columns.Clear()
        Me.lstExtras.Columns.Add("Qty", 80, HorizontalAlignment.Left)
        Me.lstExtras.Columns.Add("Description", 360, HorizontalAlignment.Left)
        Me.lstExtras.Items.Clear()

        Me.lstPreOrders.Columns.Clear()
        Me.lstPreOrders.Columns.Add("Qty", 80, HorizontalAlignment.Left)
        Me.lstPreOrders.Columns.Add("Description", 360, HorizontalAlignment.Left)
        Me.lstPreOrders.Columns.Add("Value", 160, HorizontalAlignment.Right)
        Me.lstPreOrders.Items.Clear()

        ' Only the ResyLink interface renames the two notes captions; every other interface type
        ' keeps the designer's caption text.
        Select Case eInterfaceType
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.enumResyLink
                Me.lblCustomerNotes.Text = "Run Sheet Notes"
                Me.lblBookingNotes.Text = "Internal Notes"
        End Select

        ' With no booking, the list views keep only their columns and no tab is removed, because
        ' all removal happens inside this block.
        If Not objBookingInfo Is Nothing Then
            Me.txtBookingRef.Text = objBookingInfo.m_szBookingRef
            Me.txtTable.Text = objBookingInfo.m_szTables
            Me.txtEMail.Text = objBookingInfo.m_szEmail
            Me.txtChannel.Text = objBookingInfo.m_szChannel
            Me.txtPhone.Text = objBookingInfo.m_szTelephone

            ' A year of 1900 or earlier is treated as "not set", which covers an unassigned
            ' DateTime whose year is 1. For example, 0001-01-01 hides both the anniversary label
            ' and its box.
            If objBookingInfo.m_dtAnniversary.Year > 1900 Then
                Me.lblAnniversary.Visible = True
                Me.txtAnniversary.Visible = True
                Me.txtAnniversary.Text = FormatDate(objBookingInfo.m_dtAnniversary)
            Else
                Me.lblAnniversary.Visible = False
                Me.txtAnniversary.Visible = False
            End If

            If objBookingInfo.m_dtBirthDay.Year > 1900 Then
                Me.lblBirthday.Visible = True
                Me.txtBirthday.Visible = True
                Me.txtBirthday.Text = FormatDate(objBookingInfo.m_dtBirthDay)
            Else
                Me.lblBirthday.Visible = False
                Me.txtBirthday.Visible = False
            End If

            ' promotions
            Dim szPromotions As String = String.Empty
            ' Promotions are joined with commas, and " x n" is appended only for a positive
            ' quantity. For example, "Early Bird" with quantity 2 and "Wine" with quantity 0 give
            ' "Early Bird x 2,Wine". Null entries are skipped without adding a separator.
            If Not objBookingInfo.m_arrPromotions Is Nothing Then
                For Each objPromo As cResTableInterface.cPromotionsRec In objBookingInfo.m_arrPromotions
                    If Not objPromo Is Nothing Then
                        If szPromotions.Length > 0 Then
                            szPromotions += ","
                        End If
                        szPromotions += objPromo.Description
                        If objPromo.m_iQuantity > 0 Then
                            szPromotions += " x " & objPromo.m_iQuantity
                        End If
                    End If
                Next
            End If

            Dim szLabels As String = String.Empty
            If Not objBookingInfo.m_arrLabels Is Nothing Then
                ' Each label has its underscores turned into spaces and goes on its own line, so
                ' "VIP_Guest" is shown as "VIP Guest".
                For Each szLable As String In objBookingInfo.m_arrLabels
                    szLable = szLable.Replace("_", " ")
                    If szLabels.Length > 0 Then
                        szLabels += vbCrLf
                    End If
                    szLabels += szLable
                Next
            End If
            Me.txtLabels.Text = szLabels


            Me.txtPromotions.Text = szPromotions
            Me.lblMobile.Text = objBookingInfo.m_szMobile
            ' Arrival and leave times use the same year test as the dates above; an unset time
            ' leaves the box empty rather than showing a midnight time.
            If objBookingInfo.m_dtVisitDate.Year > 1900 Then
                Me.txtArrivalTime.Text = EposDatabase.cUtilities.FormatTime(objBookingInfo.m_dtVisitDate, False)
            Else
                Me.txtArrivalTime.Text = String.Empty
            End If
            If objBookingInfo.m_dtLeaveTime.Year > 1900 Then
                Me.txtLeaveTime.Text = EposDatabase.cUtilities.FormatTime(objBookingInfo.m_dtLeaveTime, False)
            Else
                Me.txtLeaveTime.Text = String.Empty
            End If

            ' The customer type label and box are shown only when the string is both non-null and
            ' non-empty; either failure hides them.
            If Not objBookingInfo.m_szCustomerType Is Nothing Then
                If objBookingInfo.m_szCustomerType.Length > 0 Then
                    Me.lblCustomerType.Visible = True
                    Me.txtCustomerType.Visible = True
                    Me.txtCustomerType.Text = objBookingInfo.m_szCustomerType
                Else
                    Me.lblCustomerType.Visible = False
                    Me.txtCustomerType.Visible = False
                End If
            Else
                Me.lblCustomerType.Visible = False
                Me.txtCustomerType.Visible = False
            End If


            ' CustomField and Info are shown only when they have at least one character.
            If objBookingInfo.CustomField.Length > 0 Then
                Me.txtCustomField.Visible = True
                Me.lblCustomField.Visible = True
                Me.txtCustomField.Text = objBookingInfo.CustomField
            Else
                Me.txtCustomField.Visible = False
                Me.lblCustomField.Visible = False
            End If
            If objBookingInfo.Info.Length > 0 Then
                Me.txtInfo.Visible = True
                Me.lblInfo.Visible = True
                Me.txtInfo.Text = objBookingInfo.Info
            Else
                Me.txtInfo.Visible = False
                Me.lblInfo.Visible = False
            End If

            If Not objBookingInfo.m_szCompany Is Nothing Then
                If objBookingInfo.m_szCompany.Length > 0 Then
                    Me.lblcompany.Visible = True
                    Me.txtcompany.Visible = True
                    Me.txtcompany.Text = objBookingInfo.m_szCompany
                Else
                    Me.lblcompany.Visible = False
                    Me.txtcompany.Visible = False
                End If
            Else
                Me.lblcompany.Visible = False
                Me.txtcompany.Visible = False
            End If


            Me.txtMenu.Text = objBookingInfo.m_szMenu
            Me.txtCustomerComments.Text = objBookingInfo.m_szCustomerComments
            Me.txtBookingComments.Text = objBookingInfo.m_szBookingComments

            Me.txtName.Text = EposDatabase.cUtilities.MakeName(0, objBookingInfo.m_szTitle, objBookingInfo.m_szFirstName, objBookingInfo.m_szLastname)

            ' The integer cover count goes straight into Text and relies on Visual Basic's
            ' implicit conversion to String; the quantity and amount cells below rely on it too.
            Me.txtCovers.Text = objBookingInfo.m_iCovers

            If Not objBookingInfo.m_arrPayments Is Nothing Then
                For Each objPayment As cResTableInterface.cRoomDepositRec In objBookingInfo.m_arrPayments
                    Dim lstItem As ListViewItem
                    Dim lstSubItem As ListViewItem.ListViewSubItem

                    lstItem = New ListViewItem
                    ' Each row keeps its source record in Tag, so a selected row can be mapped
                    ' back to the payment it came from.
                    lstItem.Tag = objPayment
                    lstItem.Text = EposDatabase.cUtilities.FormatDateString(objPayment.m_dtDate, True, "/")

                    lstSubItem = New ListViewItem.ListViewSubItem
                    lstSubItem.Text = objPayment.m_szRef

                    lstItem.SubItems.Add(lstSubItem)

                    lstSubItem = New ListViewItem.ListViewSubItem
                    lstSubItem.Text = objPayment.m_dAmount
                    lstItem.SubItems.Add(lstSubItem)

                    Me.lstPayments.Items.Add(lstItem)
                Next

            End If
            ' The tab is removed only after the list has been filled, so a booking with no
            ' payments (or a null payment array) shows no payments tab.
            If lstPayments.Items.Count = 0 Then
                Me.TabControl1.TabPages.Remove(Me.TabPage4)
            End If

            If Not objBookingInfo.m_arrExtras Is Nothing Then
                For Each objExtra As cResTableInterface.cExtrasRec In objBookingInfo.m_arrExtras
                    Dim lstItem As ListViewItem
                    Dim lstSubItem As ListViewItem.ListViewSubItem

                    lstItem = New ListViewItem
                    lstItem.Tag = objExtra
                    ' Extras have only a quantity and a description; unlike payments and
                    ' pre-orders, they have no value column.
                    lstItem.Text = objExtra.m_iQuantity


                    lstSubItem = New ListViewItem.ListViewSubItem
                    lstSubItem.Text = objExtra.Description
                    lstItem.SubItems.Add(lstSubItem)

                    Me.lstExtras.Items.Add(lstItem)
                Next

            End If
            If lstExtras.Items.Count = 0 Then
                Me.TabControl1.TabPages.Remove(Me.tabPageExtras)
            End If


            If Not objBookingInfo.m_arrPosTransactions Is Nothing Then
                For Each objPreOrder As cResTableInterface.cPosTransaction In objBookingInfo.m_arrPosTransactions
                    Dim lstItem As ListViewItem
                    Dim lstSubItem As ListViewItem.ListViewSubItem

                    lstItem = New ListViewItem
                    lstItem.Tag = objPreOrder
                    lstItem.Text = objPreOrder.m_iQty

                    ' Pre-order lines with a non-empty LinkedId get six leading spaces in the
                    ' description so they stand out from lines that have no link.
                    If objPreOrder.LinkedId.Length > 0 Then
                        lstSubItem = New ListViewItem.ListViewSubItem
                        lstSubItem.Text = "      " & objPreOrder.m_szDescription
                        lstItem.SubItems.Add(lstSubItem)
                    Else
                        lstSubItem = New ListViewItem.ListViewSubItem
                        lstSubItem.Text = objPreOrder.m_szDescription
                        lstItem.SubItems.Add(lstSubItem)
                    End If

                    lstSubItem = New ListViewItem.ListViewSubItem
                    ' The total value goes into the third column, which was created right-aligned
                    ' so amounts line up.
                    lstSubItem.Text = objPreOrder.m_dTotalValue
                    lstItem.SubItems.Add(lstSubItem)

                    Me.lstPreOrders.Items.Add(lstItem)
                Next

            End If
            ' This tab check follows the same rule as payments and extras: a pre-order tab with no
            ' rows is removed from the tab control.
            If lstPreOrders.Items.Count = 0 Then
                Me.TabControl1.TabPages.Remove(Me.tabPreOrders)
            End If

        End If
    End Sub

    Private Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub

    Private Sub frmResBookingInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
