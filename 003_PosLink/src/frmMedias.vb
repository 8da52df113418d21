' Edits one record from the media table, chosen by the base form's m_lCurrentOffset, which is
' matched against the MediaNo column. LoadRecord sets that offset and copies the row's columns
' into the controls. SaveRecord writes the controls back, and DeleteRecord removes the row. The
' time-restriction and seating-area restriction lists use the same offset, so they are loaded,
' saved and deleted together with the row. The constructor has to fill every combo before
' LoadRecord assigns SelectedItemData values. The base form's OK and Delete events route to
' SaveRecord and DeleteRecord.
Imports EposDatabase

Public Class frmMedias
    Inherits PosLink.frmProgramBase
    ''' <summary>
    ''' Recordset for the record being edited. Find positions it on the row, and LoadRecord and
    ''' SaveRecord both Close it when they finish, so each of them starts again with its own Find.
    ''' </summary>
    Private m_rstMedias As New cMedia
    ''' <summary>
    ''' Used here only to fill the mandatory-adjustment combo.
    ''' </summary>
    Private m_rstAdjustments As New cAdjustments
    ''' <summary>
    ''' Holds the time-restriction rows shown in lstRestrictions. Each list item keeps its
    ''' cTimeRestrictionsRec in Tag, and the double-click editor reads it from there.
    ''' </summary>
    Private m_rstTimeRestrictions As New cTimeRestrictions
    ''' <summary>
    ''' Holds the seating-area restriction rows shown in lstSeatingAreas. They are stored under the
    ''' MediaSeatingAreaRestriction type for the current offset.
    ''' </summary>
    Private m_RstSeatAreaRestrictions As New cSeatingAreaRestrictions

    ''' <summary>
    ''' Acts on whatever is selected in lstRestrictions. The list is written back for this media
    ''' only in SaveRecord, and only after the media row updates.
    ''' </summary>
    Private Sub btnDeleteRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRestriction.Click
        m_rstTimeRestrictions.RemoveSelectedItem(Me.lstRestrictions)
    End Sub
    ''' <summary>
    ''' Passes a new, empty record and True to the dialog, where editing an existing row passes
    ''' False. The dialog fills rstRestrictions, and it becomes a list item only on OK, so a
    ''' cancelled dialog discards it.
    ''' </summary>
    Private Sub btnAddNewRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim rstRestrictions As New cTimeRestrictionsRec
        Dim dlgChangeTimeRestriction As New frmChangeTimeRestriction(True, MyBase.m_lCurrentOffset, rstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.TimeRestriction, m_rstTimeRestrictions.WantDescription)
        dlgChangeTimeRestriction.StartPosition = FormStartPosition.CenterScreen
        dlgChangeTimeRestriction.ShowDialog()

        If dlgChangeTimeRestriction.DialogResult = Windows.Forms.DialogResult.OK Then
            m_rstTimeRestrictions.AddListItem(rstRestrictions, Me.lstRestrictions)
        End If
        dlgChangeTimeRestriction.Dispose()
    End Sub
    ''' <summary>
    ''' Edits the first selected row. If nothing is selected, the Try fails, or the Tag holds no
    ''' record, nothing happens. OK redraws the row from the edited record, Abort removes the row,
    ''' and any other result leaves the row as it was.
    ''' </summary>
    Private Sub lstRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRestrictions.DoubleClick
        Dim lstItem As ListViewItem = Nothing
        Dim rst As cTimeRestrictionsRec
        If Me.lstRestrictions.SelectedItems.Count > 0 Then
            Try
                lstItem = Me.lstRestrictions.SelectedItems(0)
            Catch ex As Exception
                lstItem = Nothing
            End Try
        End If

        If Not lstItem Is Nothing Then
            rst = lstItem.Tag
            If Not rst Is Nothing Then
                Dim dlgChangeTimeRestriction As New frmChangeTimeRestriction(False, MyBase.m_lCurrentOffset, rst, cTimeRestrictionsRec.eNumRestrictionTypes.TimeRestriction, m_rstTimeRestrictions.WantDescription)
                dlgChangeTimeRestriction.StartPosition = FormStartPosition.CenterScreen
                dlgChangeTimeRestriction.ShowDialog()
                If dlgChangeTimeRestriction.DialogResult = Windows.Forms.DialogResult.OK Then
                    m_rstTimeRestrictions.InitItem(lstItem, rst)
                End If
                If dlgChangeTimeRestriction.DialogResult = Windows.Forms.DialogResult.Abort Then
                    m_rstTimeRestrictions.RemoveItem(lstItem, Me.lstRestrictions)
                End If
                dlgChangeTimeRestriction.Dispose()
            End If
        End If
    End Sub


    

''' <summary>
''' Every combo is filled here, before any LoadRecord call. LoadRecord selects entries through
''' SelectedItemData, which can only match items that already exist. The "&lt;&lt;NONE&gt;&gt;" and
''' similar texts add a first entry for "no choice".
''' </summary>
Public Sub New()

        MyBase.New()


        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        'initialise all the dropdown controls to default values
        m_rstMedias.InitMediaTypesCombo(Me.comMediaType)
        m_rstMedias.InitMediaRoundingCombo(Me.comMediaRounding)
        m_rstMedias.InitSaleTypesCombo(Me.comSaleType)
        m_rstMedias.InitOverTenderingCombo(Me.comOverTenderingType)

        m_rstAdjustments.InitCombo(Me.comMandatoryAdjustment, "<<NONE>>")

        Dim rstMediaPromptGroups As New cMediaPrompGroupsHead

        rstMediaPromptGroups.InitCombo(Me.comMediaPromptGroup, "<<NONE>>")

        cTransaction.InitTrackTypeComboWithALL(Me.comConfirmTrackType, "<<NONE>>")

        Dim rstReasons As New cReasonCodes
        rstReasons.InitCombo(cReasonCodes.eReasonCodes.RoomChargeCode, Me.comRoomChargeCode, "<DEFAULT>")

        FunctionFlags.cBaseFunctionFlags.InitDrawerCombo(Me.comOpensDrawer)

        Dim rstCIDTypes As New cCIDTypes
        rstCIDTypes.InitCombo(Me.ComCIDTotal, "Does Not Affect CID")

        Dim rstCurrency As New cCurrency
        rstCurrency.InitCombo(Me.comOtherCurrency)

        ' A separate cMedia instance fills the change-media list, so m_rstMedias stays reserved
        ' for the record being edited.
        Dim rstMedias As New cMedia
        rstMedias.InitCombo(Me.comChangeMedia, "<Current Media>")


        'add flags
        m_rstMedias.InitFlagDescriptions(2, Flags2)


        m_rstMedias.InitLiveStoreMediaCombo(Me.comLiveStoreMediaMapping)
    End Sub
''' <summary>
''' Removes the media row, then its time restrictions, then its seating-area restrictions, all keyed
''' by the current offset. It then drops the cache entry, keyed by the offset as a string. The
''' Boolean returned comes only from the seating-area deletion.
''' </summary>
Public Overrides Function DeleteRecord() As Boolean


        m_rstMedias.DeleteALL("MediaNo = " & MyBase.m_lCurrentOffset)

        m_rstTimeRestrictions.DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.TimeRestriction, MyBase.m_lCurrentOffset)

        Dim bDelete As Boolean

        bDelete = m_RstSeatAreaRestrictions.DeleteRestriction(cSeatingAreaRestrictionsRec.eNumRestrictionTypes.MediaSeatingAreaRestriction, MyBase.m_lCurrentOffset)
        m_rstMedias.RemoveCacheRec(MyBase.m_lCurrentOffset.ToString)

        Return bDelete

    End Function

    ''' <summary>
    ''' If Find locates the row for this MediaNo, the row is edited. Otherwise a new row is added
    ''' and given the offset as MediaNo. The restriction lists are saved only when Update reports
    ''' success, so a failed update stores no restriction changes. Close runs in both cases.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean


        If m_rstMedias.Find("MediaNo = " & MyBase.m_lCurrentOffset, False) = True Then
            m_rstMedias.Edit()
        Else
            m_rstMedias.AddNew()
            m_rstMedias.Fields("MediaNo") = MyBase.m_lCurrentOffset
        End If

        m_rstMedias.Fields("Description") = Me.txtDescription.Text
        m_rstMedias.Fields("MediaType") = Me.comMediaType.SelectedItemData
        m_rstMedias.Fields("MediaRounding") = Me.comMediaRounding.SelectedItemData
        m_rstMedias.Fields("PromptGroup") = Me.comMediaPromptGroup.SelectedItemData
        m_rstMedias.Fields("RefundType") = Me.comSaleType.SelectedItemData
        m_rstMedias.Fields("OpensDrawerNo") = Me.comOpensDrawer.SelectedItemData
        m_rstMedias.Fields("EnforceAmountTendered") = Me.chkEnforceTendering.Checked
        m_rstMedias.Fields("EnforceCashDec") = Me.chkEnforceCashDec.Checked
        m_rstMedias.Fields("InhibitPartialTender") = Me.chkInhibitPartialTender.Checked
        m_rstMedias.Fields("InhibitOverTendering") = Me.chkInhibitOverTender.Checked
        m_rstMedias.Fields("CIDTotal") = Me.ComCIDTotal.SelectedItemData
        m_rstMedias.Fields("PrintExtraWithSigStrip") = Me.chkPrintExtraWithSig.Checked
        m_rstMedias.Fields("PrePayMedia") = Me.chkPrePayMedia.Checked
        m_rstMedias.Fields("RoomChargeCode") = Me.comRoomChargeCode.SelectedItemData
        m_rstMedias.Fields("PromptTrackType") = Me.comConfirmTrackType.SelectedItemData
        m_rstMedias.Fields("OverTenderingType") = Me.comOverTenderingType.SelectedItemData
        m_rstMedias.Fields("MandatoryAdjustment") = Me.comMandatoryAdjustment.SelectedItemData
        m_rstMedias.Fields("AutoReceiptPrint") = Me.chkCompulsoryReceipt.Checked
        m_rstMedias.Fields("OtherCurrency") = Me.chkOtherCurrency.Checked
        ' DoubleValue and LongValue read the typed number from these text controls. LoadRecord
        ' fills them with plain text.
        m_rstMedias.Fields("ExchRate") = Me.txtExchRate.DoubleValue
        m_rstMedias.Fields("CurrencySymbol") = Me.txtCurrencySymbol.Text
        m_rstMedias.Fields("OtherCurrencyType") = Me.comOtherCurrency.SelectedItemData
        m_rstMedias.Fields("ChangeMediaNo") = Me.comChangeMedia.SelectedItemData
        m_rstMedias.Fields("PrintOnBills") = Me.chkPrintOnBills.Checked
        m_rstMedias.Fields("DontShowInCashDec") = Me.comDontShowInCashDec.Checked
        m_rstMedias.Fields("NoChangeGiven") = Me.comNoChangeGiven.Checked
        m_rstMedias.Fields("AllowZeroBalanceSale") = Me.chkAllowZeroBalanceSale.Checked
        m_rstMedias.Fields("DrawerLiftValue") = Me.txtDrawerLiftValue.DoubleValue
        m_rstMedias.Fields("ReceiptCopies") = Me.txtReceiptCopies.LongValue
        m_rstMedias.Fields("MinTenderValue") = Me.txtMinTenderValue.DoubleValue
        m_rstMedias.Fields("QtyFactor") = Me.txtMediaQtyFactor.DoubleValue
        m_rstMedias.Fields("MaxTenderValue") = Me.txtMaxTenderValue.DoubleValue

        m_rstMedias.Fields("Flags2") = Me.Flags2.Flag

        m_rstMedias.Fields("LiveStoreMediaMapping") = Me.comLiveStoreMediaMapping.SelectedItemData

        ' An empty date box leaves ExchUpdateDate untouched: an edited row keeps its stored date
        ' and a new row gets none. btnGetRate fills this box.
        If Me.txtLastTradeDate.Text <> "" Then
            m_rstMedias.Fields("ExchUpdateDate") = Me.txtLastTradeDate.Text
        End If

        Dim bSaved As Boolean = m_rstMedias.Update
        If bSaved Then
            m_rstTimeRestrictions.SaveListView(MyBase.m_lCurrentOffset, Me.lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.TimeRestriction)
            m_RstSeatAreaRestrictions.SaveListView(m_lCurrentOffset, Me.lstSeatingAreas, cSeatingAreaRestrictionsRec.eNumRestrictionTypes.MediaSeatingAreaRestriction)
        End If

        m_rstMedias.Close()
        Return bSaved

    End Function


    ''' <summary>
    ''' The offset is stored first because every lookup below, including both restriction lists, is
    ''' keyed by it. If no row matches, only the listed controls are reset. The description, check
    ''' boxes and currency fields keep whatever the form showed before. The function returns True
    ''' whether or not the row was found.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        MyBase.m_lCurrentOffset = lOffset

        Me.txtOffset.Text = MyBase.m_lCurrentOffset

        ' Disabled here, then set again from the check box by the handler call at the end. This
        ' keeps their state consistent even when CheckedChanged does not fire because the value
        ' did not change.
        Me.comOtherCurrency.Enabled = False
        Me.txtExchRate.Enabled = False

        If m_rstMedias.Find("MediaNo = " & MyBase.m_lCurrentOffset, False) = True Then
            'Populate all fields
            Me.txtDescription.Text = m_rstMedias.StringValue("Description")
            Me.comMediaType.SelectedItemData = m_rstMedias.LongValue("MediaType")
            Me.comMediaRounding.SelectedItemData = m_rstMedias.LongValue("MediaRounding")
            Me.comMediaPromptGroup.SelectedItemData = m_rstMedias.LongValue("PromptGroup")
            Me.comSaleType.SelectedItemData = m_rstMedias.LongValue("RefundType")
            Me.comOpensDrawer.SelectedItemData = m_rstMedias.LongValue("OpensDrawerNo")
            Me.chkEnforceTendering.Checked = m_rstMedias.BoolValue("EnforceAmountTendered")
            Me.chkEnforceCashDec.Checked = m_rstMedias.BoolValue("EnforceCashDec")
            Me.chkInhibitPartialTender.Checked = m_rstMedias.BoolValue("InhibitPartialTender")
            Me.chkInhibitOverTender.Checked = m_rstMedias.BoolValue("InhibitOverTendering")
            Me.ComCIDTotal.SelectedItemData = m_rstMedias.LongValue("CIDTotal")
            Me.chkPrintExtraWithSig.Checked = m_rstMedias.BoolValue("PrintExtraWithSigStrip")
            Me.chkPrePayMedia.Checked = m_rstMedias.BoolValue("PrePayMedia")
            Me.txtReceiptCopies.Text = m_rstMedias.LongValue("ReceiptCopies")
            Me.comRoomChargeCode.SelectedItemData = m_rstMedias.LongValue("RoomChargeCode")
            Me.comConfirmTrackType.SelectedItemData = m_rstMedias.IntValue("PromptTrackType")
            ' These two read the raw field value, not a typed LongValue.
            Me.comOverTenderingType.SelectedItemData = m_rstMedias.Fields("OverTenderingType")
            Me.comMandatoryAdjustment.SelectedItemData = m_rstMedias.LongValue("MandatoryAdjustment")

            Me.Flags2.Flag = m_rstMedias.LongValue("Flags2")

            Me.comLiveStoreMediaMapping.SelectedItemData = m_rstMedias.LongValue("LiveStoreMediaMapping")
            Me.chkCompulsoryReceipt.Checked = m_rstMedias.BoolValue("AutoReceiptPrint")
            Me.chkOtherCurrency.Checked = m_rstMedias.BoolValue("OtherCurrency")
            Me.txtExchRate.Text = m_rstMedias.DoubleValue("ExchRate")
            Me.txtCurrencySymbol.Text = m_rstMedias.StringValue("CurrencySymbol")
            ' The date read here is later saved back only if the box is not empty.
            Me.txtLastTradeDate.Text = m_rstMedias.DateValue("ExchUpdateDate")
            Me.comOtherCurrency.SelectedItemData = m_rstMedias.Fields("OtherCurrencyType")
            Me.comChangeMedia.SelectedItemData = m_rstMedias.LongValue("ChangeMediaNo")
            Me.chkPrintOnBills.Checked = m_rstMedias.BoolValue("PrintOnBills")
            Me.comDontShowInCashDec.Checked = m_rstMedias.BoolValue("DontShowInCashDec")
            Me.comNoChangeGiven.Checked = m_rstMedias.BoolValue("NoChangeGiven")
            Me.chkAllowZeroBalanceSale.Checked = m_rstMedias.BoolValue("AllowZeroBalanceSale")
            Me.txtDrawerLiftValue.Text = m_rstMedias.DoubleValue("DrawerLiftValue")
            Me.txtMinTenderValue.Text = m_rstMedias.DoubleValue("MinTenderValue")
            Me.txtMaxTenderValue.Text = m_rstMedias.DoubleValue("MaxTenderValue")
            Me.txtMediaQtyFactor.Text = m_rstMedias.DoubleValue("QtyFactor")

        Else
            'Default to something!
            Me.comConfirmTrackType.SelectedItemData = 0
            Me.comMediaPromptGroup.SelectedItemData = 0
            Me.Flags2.Flag = 0
            Me.comMediaType.SelectedItemData = 0
            Me.comMediaRounding.SelectedItemData = 0
            Me.comOpensDrawer.SelectedItemData = 0
            Me.comChangeMedia.SelectedItemData = 0
            Me.txtDrawerLiftValue.Text = "0"
            Me.txtReceiptCopies.Text = "0"
            Me.txtMinTenderValue.Text = "0.00"
            Me.txtMaxTenderValue.Text = "0.00"
            Me.txtMediaQtyFactor.Text = "0.00"
            ' A record that is not stored yet has nothing to delete, so the Delete button is
            ' hidden.
            Me.DELETEButtonVisible = False
        End If

        ' Closed before the restriction lists load. They use their own recordsets, keyed by the
        ' same offset.
        Me.m_rstMedias.Close()

        m_rstTimeRestrictions.InitListView(MyBase.m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.TimeRestriction)

        m_RstSeatAreaRestrictions.InitListView(m_lCurrentOffset, Me.lstSeatingAreas, cSeatingAreaRestrictionsRec.eNumRestrictionTypes.MediaSeatingAreaRestriction)

        ' Called directly with Nothing for both arguments, which the handler never reads. This
        ' applies the check box state to the currency controls after loading.
        chkOtherCurrency_CheckedChanged(Nothing, Nothing)



        Return True
    End Function


    ' raised when a Delete OK is pressed
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed

        DeleteRecord()

    End Sub

    ''' <summary>
    ''' SaveRecord's result decides whether the error box appears. The box closes by itself after
    ''' the global dialog timeout.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed

        ' SaveRecord returns False when the media row could not be stored.
        If Not SaveRecord() Then
            Dim dlgMsgBox As New frmMsgBox("Error", "Unable To Save Media")
            dlgMsgBox.initOK()
            dlgMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            dlgMsgBox.ShowDialog()
            dlgMsgBox.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' The currency combo, rate box, print-on-bills box and Get Rate button are all enabled exactly
    ''' when the other-currency box is checked.
    ''' </summary>
    Private Sub chkOtherCurrency_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOtherCurrency.CheckedChanged

        Me.comOtherCurrency.Enabled = Me.chkOtherCurrency.Checked
        Me.txtExchRate.Enabled = Me.chkOtherCurrency.Checked
        Me.chkPrintOnBills.Enabled = Me.chkOtherCurrency.Checked
        Me.btnGetRate.Enabled = Me.chkOtherCurrency.Checked

    End Sub

    ''' <summary>
    ''' Asks the converter for the rate between the base currency from the global currency settings
    ''' and the currency chosen in the combo. Success needs a non-null result with Rate greater than
    ''' 0; a rate of 0 counts as failure. On success the rate and trade date go into the text boxes,
    ''' and SaveRecord later writes them to ExchRate and ExchUpdateDate.
    ''' </summary>
    Private Sub btnGetRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetRate.Click
        Dim rdrCurrencyConv As New cCurrencyConverter
        Dim rdrCurrencyData As cCurrencyData
        Dim bCouldGetRates As Boolean = False
        Dim rstGlobalSettings As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.Currency)

        rdrCurrencyConv.AdjustToLocalTime = True
        rdrCurrencyData = rdrCurrencyConv.GetCurrencyData(gblOptions.szAppPath, rstGlobalSettings.BaseCurrency, Me.comOtherCurrency.SelectedItemData, cGlobalOptions.GetOption.CompanyCode, True)
        ' With a null result or a rate of 0 or less, bCouldGetRates stays False and the error box
        ' below is shown instead.
        If Not rdrCurrencyData Is Nothing Then
            If rdrCurrencyData.Rate > 0 Then
                Dim szMessage As String = ""
                szMessage += "From: " & rdrCurrencyData.TargetCode & vbNewLine
                szMessage += "  To: " & rdrCurrencyData.BaseCode & vbNewLine
                szMessage += "Rate: " & rdrCurrencyData.Rate & vbNewLine
                szMessage += "Date: " & rdrCurrencyData.TradeDate & vbNewLine

                Dim dlgMsgBox As New frmMsgBox("Currency", szMessage)
                dlgMsgBox.initOK()
                dlgMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                dlgMsgBox.ShowDialog()
                dlgMsgBox.Dispose()

                Me.txtExchRate.Text = rdrCurrencyData.Rate
                Me.txtLastTradeDate.Text = rdrCurrencyData.TradeDate
                bCouldGetRates = True
            End If
        End If

        If bCouldGetRates = False Then
            Dim dlgMsgBox As New frmMsgBox("Error", "Unable To Get Latest Rate")
            dlgMsgBox.initOK()
            dlgMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            dlgMsgBox.ShowDialog()
            dlgMsgBox.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' SelectedItem is Nothing when the selection is cleared, and the handler exits early then.
    ''' </summary>
    Private Sub comOtherCurrency_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comOtherCurrency.SelectedIndexChanged
        Dim objItem As CustomControl.ComboBoxExItem = Me.comOtherCurrency.SelectedItem

        If objItem Is Nothing Then
            Exit Sub
        End If

        Dim rdrCurrency As New cCurrency

        ' The symbol is filled only when the box is empty, so a typed symbol is never overwritten.
        ' For the same reason, choosing a second currency keeps the symbol of the first.
        If Me.txtCurrencySymbol.Text = "" Then
            Me.txtCurrencySymbol.Text = rdrCurrency.GetSymbol(objItem.ItemData)
        End If

    End Sub


End Class
