''' <summary>
''' Lets the operator choose loyalty adjustments for a customer and the quantity of each to apply,
''' with a second view that shows that customer's past transactions for one adjustment. The
''' constructor only stores the transaction, the customer number and other context. Init must then
''' be called to filter the supplied counter results and build the first list; a False return means
''' there is nothing to prompt for. DisplayList rebuilds the shared RoundedListview1 according to
''' m_eListMode, which the add-new button toggles and the cancel button resets from history.
''' Quantities typed for a row are written into its Available column, and OnOK returns the rows
''' whose column 5 is above zero through SelectedItems.
''' </summary>
Public Class frmSelectLoyaltyAdjustment

    Private Enum enumListMode
        eAdjustments = 0
        eHistory = 1
    End Enum

    ''' <summary>
    ''' Filled only by OnOK, and it holds the list view rows themselves rather than the counter
    ''' results; each row's ItemData holds its cCounterResult. It is cleared on both OK and cancel,
    ''' so a cancelled form returns an empty list.
    ''' </summary>
    Private m_arrSelected As New ArrayList
    Public ReadOnly Property SelectedItems() As ArrayList
        Get
            Return m_arrSelected
        End Get
    End Property

    Private m_bMultiSelect As Boolean
    ''' <summary>
    ''' Customer whose history is fetched from the loyalty web service in history mode.
    ''' </summary>
    Private m_lCustomerNo As Long

    ''' <summary>
    ''' Chooses which columns and rows DisplayList builds and which list view events act; the form
    ''' starts on the adjustment list.
    ''' </summary>
    Private m_eListMode As enumListMode = enumListMode.eAdjustments
    ''' <summary>
    ''' Subset of m_arrRecs built by Init, keeping only counter results whose adjustment number is
    ''' found in the adjustments cache. DisplayList reads this list, not m_arrRecs.
    ''' </summary>
    Private m_arrPromptAdjustmentRecs As New ArrayList
    ''' <summary>
    ''' Used for AdjustmentTriggeredTimes, whose result is added to the stored used count when
    ''' working out what is still available.
    ''' </summary>
    Private m_objTrans As EposDatabase.cTransaction
    Private m_objJournal As CustomControl.CustomJournal
    Private m_arrRecs As ArrayList
    Private m_objClerk As EposDatabase.cClerkRec
    Private m_objEcr As EposDatabase.cECRRec
    Private m_objRearForm As CustomControl.frmRearScreen
    Private m_objRearDisplay As EposDatabase.cRearDisplay
    Private m_objSalesBroadcast As EposDatabase.cSalesBroadcast
    Private m_objCCTV As EposDatabase.cCCTVDevice
    Private m_szCurrencySymbol As String

    Public Sub New(ByRef objTrans As EposDatabase.cTransaction, _
                   ByRef objJournal As CustomControl.CustomJournal, _
                   ByRef arrRecs As ArrayList, _
                   ByRef objClerk As EposDatabase.cClerkRec, _
                   ByRef objThisEcr As EposDatabase.cECRRec, _
                   ByRef objRearForm As CustomControl.frmRearScreen, _
                   ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                   ByRef objSalesBroadCast As EposDatabase.cSalesBroadcast, _
                   ByRef objCCTV As EposDatabase.cCCTVDevice, _
                   ByRef szCurrencySymbol As String, lCustomerNo As Long)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        SetControlFonts()

        ' Only keeps the passed references; no list is built until Init runs.
        m_objTrans = objTrans
        m_objJournal = objJournal
        m_arrRecs = arrRecs
        m_objClerk = objClerk
        m_objEcr = objThisEcr
        m_objRearForm = objRearForm
        m_objRearDisplay = objRearDisplay
        m_objSalesBroadcast = objSalesBroadCast
        m_objCCTV = objCCTV
        m_szCurrencySymbol = szCurrencySymbol
        m_lCustomerNo = lCustomerNo

    End Sub

    ''' <summary>
    ''' Must run after construction and before the form is shown. It returns True only when at least
    ''' one counter result survives the cache filter, so an m_arrRecs of Nothing, or one with no
    ''' known adjustments, gives False. DisplayList still runs in that case.
    ''' </summary>
    Public Function Init() As Boolean
        Dim objCounterResult As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult
        Dim objAdjustments As New EposDatabase.cAdjustments

        If Not m_arrRecs Is Nothing Then
            ' For Each casts each element to cCounterResult, so an element of any other type
            ' raises an InvalidCastException here.
            For Each objCounterResult In m_arrRecs
                'Only keep results whose adjustment is known
                If objAdjustments.FindCache(objCounterResult.m_lAdjustMentNo) IsNot Nothing Then
                    m_arrPromptAdjustmentRecs.Add(objCounterResult)
                End If
            Next
        End If

        Dim szFullDesc As String = String.Empty

        DisplayList()

        If m_arrPromptAdjustmentRecs.Count > 0 Then
            If m_bMultiSelect Then
                RoundedListview1.SafeInvalidate()
            End If

            ' Prompt and title are set only on the success path.
            Prompt = "Select Adjustment"
            Title = String.Empty
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Text for the Allocated column: the allowed quantity as a string, or an empty string when the
    ''' result is Nothing.
    ''' </summary>
    Private Function AllowedDesc(objAdjustment As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult) As String
        Dim szReply As String = String.Empty

        If objAdjustment IsNot Nothing Then
            szReply = CStr(objAdjustment.m_lQtyAllowed)
        End If
        Return szReply
    End Function

    Private Sub DisplayList()


        Dim objAdj As New EposDatabase.cAdjustments
        Dim objLine As EposDatabase.cAdjustmentsItem
        Dim objCounterResult As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
        ' Both items and columns are cleared because the two modes use different column sets.
        RoundedListview1.ClearItems()
        RoundedListview1.ClearCols()

        Select Case m_eListMode
            Case enumListMode.eAdjustments
                AddNewButtonText = "History"
                WantAddNewButton = True
                RoundedListview1.AddCol(1, 1, "XXXX", StringAlignment.Near, "No.")
                RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Adjustment")
                RoundedListview1.AddCol(3, 1, "AllocatedX.", StringAlignment.Center, "Allocated")
                RoundedListview1.AddCol(4, 1, "TakenX.", StringAlignment.Center, "Taken")
                RoundedListview1.AddCol(5, 1, "AvailableX.", StringAlignment.Center, "Available")
                RoundedListview1.ItemPadding = 10
                RoundedListview1.SizeToCols(2)

                RoundedListview1.NoRecordsText = String.Empty

                For Each objCounterResult In m_arrPromptAdjustmentRecs
                    If objCounterResult IsNot Nothing Then
                        Dim szDesc As String = String.Empty
                        ' Results with no restriction level show "None" without consulting the
                        ' cache. Otherwise the cached description is used, and a row whose
                        ' description comes back empty is left out of the list.
                        If objCounterResult.m_eNumApplyTypes <> EposDatabase.cKeyingRestrictions.eNumRestrictionLevel.NO_LEVEL_SPECIFIED Then
                            objLine = objAdj.FindCache(objCounterResult.m_lAdjustMentNo)
                            If objLine IsNot Nothing Then
                                szDesc = objLine.Description(False)
                            End If
                        Else
                            szDesc = "None"
                        End If

                        If szDesc.Length > 0 Then

                            ' Taken combines the stored usage with the times the adjustment has
                            ' already triggered in the current transaction. For example, allowed
                            ' 5, used 2 and triggered 1 give Taken 3 and Available 2; used 6 would
                            ' give -1, which is clamped to 0.
                            Dim lUsed As Integer = CInt(objCounterResult.m_lQtyUsed + m_objTrans.AdjustmentTriggeredTimes(objCounterResult.m_lAdjustMentNo))
                            Dim lAvailable As Integer = objCounterResult.m_lQtyAllowed - lUsed
                            If lAvailable < 0 Then
                                lAvailable = 0
                            End If
                            objItem = New CustomControl.RoundedListview.RoundedListViewItem()
                            objItem.SetItem(1, 1, objCounterResult.m_lAdjustMentNo)
                            objItem.SetItem(2, 1, szDesc)
                            objItem.SetItem(3, 1, AllowedDesc(objCounterResult))
                            objItem.SetItem(4, 1, lUsed)
                            ' Column 5 starts as the available count, so OnOK picks every row with
                            ' anything available even if the operator never touched it.
                            objItem.SetItem(5, 1, lAvailable)
                            ' ItemData carries the counter result, which ItemClicked and
                            ' OnItemSelChanged read back.
                            objItem.ItemData = objCounterResult
                            RoundedListview1.AddItem(objItem)
                        End If
                    End If
                Next

            Case enumListMode.eHistory

                AddNewButtonText = "Adjustments"
                WantAddNewButton = True
                RoundedListview1.AddCol(1, 1, "XX/XX/XXx", StringAlignment.Near, "Date")
                RoundedListview1.AddCol(2, 1, "HH:MMx", StringAlignment.Near, "Time")
                RoundedListview1.AddCol(3, 1, "XXXXXXXX.", StringAlignment.Near, "Location")
                RoundedListview1.AddCol(4, 1, "XXXXXXXXXXXXXXXXXX.", StringAlignment.Near, "Description")
                RoundedListview1.AddCol(5, 1, "QtyX", StringAlignment.Near, "Qty")
                RoundedListview1.AddCol(6, 1, "ValueX", StringAlignment.Near, "Value")

                RoundedListview1.ItemPadding = 10
                RoundedListview1.MultiToggleMode = False
                RoundedListview1.NoRecordsText = "No Transactions Found"
                RoundedListview1.SizeToCols(4)

                ' History needs an adjustment highlighted earlier in adjustment mode. Without one,
                ' no request is made and the empty list shows the no-records text.
                If m_objSelectedItem IsNot Nothing Then

                    Dim objPosLinkRequest As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                    Dim objTrans As SoapApis.Loyalty.GetCustomerTransactionItemsResult
                    ' Asks for goods lines for this customer and adjustment between the
                    ' adjustment's from and to dates, passing each date as separate day, month and
                    ' year values.
                    objTrans = objPosLinkRequest.GetCustomerTransactionItems(m_lCustomerNo, String.Empty, m_objSelectedItem.m_lAdjustMentNo, SoapApis.PosLinkLoyaltyWebService.eNumTransLineTypes.GOODS, True, m_objSelectedItem.m_dtDateFrom.Day, m_objSelectedItem.m_dtDateFrom.Month, m_objSelectedItem.m_dtDateFrom.Year, m_objSelectedItem.m_dtDateTo.Day, m_objSelectedItem.m_dtDateTo.Month, m_objSelectedItem.m_dtDateTo.Year)
                    If objTrans IsNot Nothing Then
                        ' Rows are added only for a non-error reply that holds at least one
                        ' transaction; any other outcome leaves the list empty.
                        If objTrans.m_bError = False Then
                            If objTrans.m_arrTransactions IsNot Nothing Then
                                If objTrans.m_arrTransactions.Length > 0 Then
                                    For Each objTransItem As SoapApis.Loyalty.CustomerTransactionDetail In objTrans.m_arrTransactions
                                        objItem = New CustomControl.RoundedListview.RoundedListViewItem()
                                        objItem.SetItem(1, 1, EposDatabase.cUtilities.MakeDate(objTransItem.m_iTranDay, objTransItem.m_iTranMonth, objTransItem.m_iTranYear))
                                        objItem.SetItem(2, 1, EposDatabase.cUtilities.MakeTimeString(objTransItem.m_iTranHour, objTransItem.m_iTranMin))
                                        objItem.SetItem(3, 1, objTransItem.m_szLocation)
                                        objItem.SetItem(4, 1, objTransItem.m_szDescription)
                                        objItem.SetItem(5, 1, objTransItem.m_dQty)
                                        objItem.SetItem(6, 1, EposDatabase.cUtilities.FormatVal(objTransItem.m_dSalVal))
                                        objItem.ItemData = objTransItem
                                        RoundedListview1.AddItem(objItem)
                                    Next
                                End If
                            End If
                        End If
                    End If
                    ' The request object is created and disposed on every history display, so each
                    ' switch into history makes a fresh call.
                    objPosLinkRequest.Dispose()
                    objPosLinkRequest = Nothing
                End If
            Case Else
                'Ignore
        End Select

    End Sub


    ''' <summary>
    ''' Clears any earlier selection so the caller sees nothing chosen after a cancel.
    ''' </summary>
    Private Sub OnCancel()
        m_arrSelected.Clear()
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub OnOK()
        m_arrSelected.Clear()
        ' Reads column 5 of every row, whether highlighted or not. A row counts when the value is
        ' above zero, which is either its untouched available count or a quantity the operator
        ' entered.
        For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In RoundedListview1.Items
            If CInt(objItem.Item(5, 1)) > 0 Then
                m_arrSelected.Add(objItem)
            End If
        Next
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Only acts in adjustment mode: it asks for a quantity and, if the entry is accepted, writes
    ''' it into column 5 in place of the available count.
    ''' </summary>
    Private Sub RoundedListview1_ItemClicked(sender As System.Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.ItemClicked

        Select Case m_eListMode
            Case enumListMode.eAdjustments
                Dim frm As New frmEntry("Enter Qty", EposDatabase.cMagCardConfig.eNumCardTypes.NotKnown, 3, False, False, String.Empty)
                frm.ShowDialog(Me)
                If frm.DialogResult = Windows.Forms.DialogResult.OK Then

                    Dim lQty As Integer = CInt(frm.LongValue)
                    ' Zero, or a cancelled entry, leaves the row unchanged.
                    If lQty > 0 Then
                        Dim objCounterResult As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult
                        objCounterResult = e.Item.ItemData

                        Dim bOK As Boolean = True
                        ' An allowed quantity of zero or less applies no cap, so any positive
                        ' quantity is accepted. Otherwise availability is recomputed as in
                        ' DisplayList: allowed 3, used 1 and triggered 0 give 2, so entering 3
                        ' shows "You Can Only Use A Maximum Of 2", and an availability of 0
                        ' reports the adjustment as used.
                        If objCounterResult.m_lQtyAllowed > 0 Then
                            Dim lUsed As Integer = CInt(objCounterResult.m_lQtyUsed + m_objTrans.AdjustmentTriggeredTimes(objCounterResult.m_lAdjustMentNo))
                            Dim lAvailable As Integer = objCounterResult.m_lQtyAllowed - lUsed
                            If lAvailable < 0 Then
                                lAvailable = 0
                            End If
                            If lQty > lAvailable Then
                                bOK = False
                                Dim szError As String = String.Empty
                                If lAvailable > 0 Then
                                    szError = "You Can Only Use A Maximum Of " & lAvailable
                                Else
                                    szError = "Adjustment Has Been Used"
                                End If

                                Dim frmError As New frmMsgBox("Error", szError)
                                frmError.initOK()
                                frmError.ShowDialog(Me)
                                frmError.Dispose()

                            End If
                        End If
                        If bOK = True Then

                            e.Item.SetItem(5, 1, lQty)
                            RoundedListview1.SafeInvalidate()

                        End If
                    End If
                End If
                ' The entry form is disposed on every path through the adjustment case.
                frm.Dispose() : frm = Nothing
        End Select

    End Sub

    ''' <summary>
    ''' Last adjustment row highlighted in adjustment mode. Selection changes in history mode do not
    ''' touch it, so it survives switching to history and back.
    ''' </summary>
    Private m_objSelectedItem As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult

    ''' <summary>
    ''' Cancel closes the form only from the adjustment list. From history it returns to the
    ''' adjustment list and rebuilds it, which resets any typed quantities to the available counts.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed

        Select Case m_eListMode
            Case enumListMode.eAdjustments
                OnCancel()
            Case enumListMode.eHistory
                m_eListMode = enumListMode.eAdjustments
                DisplayList()
        End Select

    End Sub

    Private Sub RoundedListview1_OnItemSelChanged(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemSelChanged
        Select Case m_eListMode
            Case enumListMode.eAdjustments

                If e.Item IsNot Nothing Then
                    m_objSelectedItem = e.Item.ItemData
                Else
                    m_objSelectedItem = Nothing
                End If
        End Select
    End Sub


    ''' <summary>
    ''' OK is ignored while history is shown.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Select Case m_eListMode
            Case enumListMode.eAdjustments
                OnOK()
        End Select
    End Sub

    ''' <summary>
    ''' The add-new button doubles as a toggle between the two views, and DisplayList sets its
    ''' caption to name the other view. Each rebuild of the adjustment list also discards typed
    ''' quantities.
    ''' </summary>
    Private Sub frmSelectLoyaltyAdjustment_OnAddNewPressed(sender As Object, e As System.EventArgs) Handles Me.OnAddNewPressed
        Threading.Thread.Sleep(0)
        Dim eThisMode As enumListMode = m_eListMode
        Select Case m_eListMode
            Case enumListMode.eAdjustments
                eThisMode = enumListMode.eHistory
            Case enumListMode.eHistory
                eThisMode = enumListMode.eAdjustments
        End Select
        ' The list is redisplayed only when the mode actually changed.
        If eThisMode <> m_eListMode Then
            m_eListMode = eThisMode
            DisplayList()
        End If

    End Sub

End Class
