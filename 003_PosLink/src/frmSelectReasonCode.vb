' Shows a popup list of reason codes (code number and description) and returns the code the
' operator picks. The caller creates the form, fills it through one of the two InitList overloads,
' and then shows it. One overload loads a SortedList of cReasonCodesRec; the other picks a title
' by reason type and hands the list filling to cReasonCodes.InitListView. OK or a double-click
' converts the row's ItemData to a Long in m_lJobSelected and closes with OK, while cancel closes
' without changing it.
Imports EposDatabase
Imports CustomControl

Public Class frmSelectReasonCode
    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' Stays 0 until a row is confirmed, and is also set to 0 when the row's ItemData cannot be
    ''' converted to a Long.
    ''' </summary>
    Private m_lJobSelected As Long = 0

    Public ReadOnly Property SelectedReason() As Long
        Get
            Return m_lJobSelected
        End Get
    End Property


    ''' <summary>
    ''' Reads the list's live selection rather than the confirmed code, so it can return a
    ''' highlighted row even after a cancel.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
    End Property

    ''' <summary>
    ''' Clears the list and rebuilds two headerless columns for the code and the description. Rows
    ''' follow the SortedList's key order, entries whose value is Nothing are skipped, and each
    ''' row's ItemData holds the code number that the OK and double-click handlers read back.
    ''' </summary>
    Public Sub InitList(ByVal arrList As SortedList, ByVal szTitle As String)

        Me.RoundedListview1.ClearItems()

        Me.RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "")
        Me.RoundedListview1.AddCol(2, 1, 400, StringAlignment.Near, "")
        Me.RoundedListview1.ItemPadding = 12

        Me.Title = szTitle

        If Not gblOptions.cThisECR Is Nothing Then Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)

        Dim lItem As RoundedListview.RoundedListViewItem
        Dim objReasonCode As cReasonCodesRec
        Dim objItem As DictionaryEntry
        For Each objItem In arrList
            ' The value is converted implicitly from Object, so every entry must be a
            ' cReasonCodesRec or Nothing.
            objReasonCode = objItem.Value
            If Not objReasonCode Is Nothing Then
                lItem = New RoundedListview.RoundedListViewItem

                lItem.SetItem(1, 1, objReasonCode.m_lCodeNo)
                lItem.SetItem(2, 1, objReasonCode.Description)
                lItem.ItemData = objReasonCode.m_lCodeNo
                lItem.ItemData2 = objReasonCode.Description
                Me.RoundedListview1.AddItem(lItem)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sets a title for each listed reason type; any other type keeps the current title, which is
    ''' "Select Job Code" unless it was changed. The list itself is filled by InitListView, whose
    ''' return value is passed back, and objTransItem is passed through unchanged.
    ''' </summary>
    Public Function InitList(ByVal eReasonType As cReasonCodes.eReasonCodes, Optional ByVal objTransItem As cTransItem = Nothing) As Long
        Me.RoundedListview1.ClearItems()

        Me.RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "")
        Me.RoundedListview1.AddCol(2, 1, 400, StringAlignment.Near, "")
        Me.RoundedListview1.ItemPadding = 12

        If Not gblOptions.cThisECR Is Nothing Then Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)

        Select Case eReasonType
            Case cReasonCodes.eReasonCodes.Refund
                Title = cUsrTxt.Txt("Refund Reason")

            Case cReasonCodes.eReasonCodes.NoSale
                Title = cUsrTxt.Txt("NoSale Reason")

            Case cReasonCodes.eReasonCodes.Complimentary
                Title = cUsrTxt.Txt("Complimentary Reason")

            Case cReasonCodes.eReasonCodes.RoomChargeCode
                Title = cUsrTxt.Txt("Room Charge Code")

            Case cReasonCodes.eReasonCodes.JobCode
                Title = cUsrTxt.Txt("Job Code")

            Case cReasonCodes.eReasonCodes.EquationAdjustment
                Title = cUsrTxt.Txt("Adjustment Reason")

            Case cReasonCodes.eReasonCodes.PayOut
                Title = cUsrTxt.Txt("Paid Out Reason")

            Case cReasonCodes.eReasonCodes.PayIn
                Title = cUsrTxt.Txt("Paid In Reason")

            Case cReasonCodes.eReasonCodes.ErrorCorrectReason
                Title = cUsrTxt.Txt("Error Correct Reason")

            Case cReasonCodes.eReasonCodes.VoidTransReason
                Title = cUsrTxt.Txt("Void Transaction Reason")

            Case cReasonCodes.eReasonCodes.KPMessage
                Title = cUsrTxt.Txt("KP Message")

            Case cReasonCodes.eReasonCodes.RoomSiteIDS
                Title = cUsrTxt.Txt("Room Site IDS")

            Case cReasonCodes.eReasonCodes.SeatNames
                Title = cUsrTxt.Txt("Seat Names")

            Case cReasonCodes.eReasonCodes.TrackNames
                Title = cUsrTxt.Txt("Track Names")

            Case cReasonCodes.eReasonCodes.PLUAdjustment
                Title = cUsrTxt.Txt("PLU Qty Adjustment")

            Case cReasonCodes.eReasonCodes.Wastage
                Title = cUsrTxt.Txt("Wastage Reasons")


        End Select


        Return (New cReasonCodes).InitListView(Me.RoundedListview1, eReasonType, True, objTransItem)
    End Function

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)

    End Sub

    ''' <summary>
    ''' A double-click on an empty spot (item Nothing) leaves the form open. If the ItemData
    ''' conversion fails, the form still closes with OK but SelectedReason is 0, so callers should
    ''' treat 0 as no usable code.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If Not e.Item Is Nothing Then
            Try
                m_lJobSelected = e.Item.ItemData

            Catch ex As Exception
                m_lJobSelected = 0

            End Try
            Me.CloseForm(System.Windows.Forms.DialogResult.OK)
        End If

    End Sub

    ''' <summary>
    ''' Sets the default title and timeout, which InitList may override later.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        SetControlFonts()


        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Title = cUsrTxt.Txt("Select Job Code")
        RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)

    End Sub

    ''' <summary>
    ''' Pressing OK with no row selected does nothing and the form stays open; otherwise it follows
    ''' the same conversion and fallback-to-0 rule as a double-click.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Dim lItem As RoundedListview.RoundedListViewItem

        lItem = RoundedListview1.SelectedItem
        If Not lItem Is Nothing Then
            Try
                m_lJobSelected = lItem.ItemData

            Catch ex As Exception
                m_lJobSelected = 0

            End Try
            Me.CloseForm(System.Windows.Forms.DialogResult.OK)
        End If

    End Sub

    ''' <summary>
    ''' Reapplies the auto-close timeout on Load when the list shows its own OK/Cancel keys or the
    ''' base form's exit button is enabled.
    ''' </summary>
    Private Sub frmSelectReasonCode_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.RoundedListview1.ShowOkCancelKeys Then Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        If Me.WantExitButton = True Then Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
    End Sub
End Class
