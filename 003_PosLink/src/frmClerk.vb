''' <summary>
''' Edits one clerk record, keyed by m_lCurrentOffset, which LoadRecord sets and SaveRecord,
''' DeleteRecord and the OK handler then use. LoadRecord fills the controls from the clerk table, or
''' fills defaults when no row exists. Pressing OK scans every other clerk for a clashing Dallas,
''' swipe or PIN code; a clash shows an error and cancels, otherwise SaveRecord writes the row. When
''' company and location codes are set and the data changed, SaveRecord also queues a StockNet
''' command built from Chr(31)-separated fields. Every method that uses the shared m_rstClerks
''' closes it before returning.
''' </summary>
Public Class frmClerk

    ''' <summary>
    ''' Shared clerk recordset used by every load, save, delete and duplicate scan; each use closes
    ''' it afterwards.
    ''' </summary>
    Private m_rstClerks As New EposDatabase.cClerk
    ''' <summary>
    ''' These hold the codes as loaded from the row; LoadRecord resets them to empty or 0 before
    ''' each load, so a new clerk keeps those values.
    ''' </summary>
    Private m_szOrigSwipeCardCode As String = String.Empty
    Private m_szOrigDallasCode As String = String.Empty
    Private m_lOrigSignOnCode As Long = 0

    ''' <summary>
    ''' Fills every lookup combo once at construction, so LoadRecord only has to select values in
    ''' lists that already exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Put Security levels into combo
        Dim rst As New EposDatabase.cClerkSecurity
        ' Both security combos are filled from the same list and differ only in placeholder text,
        ' and the lookup is closed once both are filled.
        rst.InitCombo(comSecurity, "<<NONE>>")
        rst.InitCombo(comSecurityHandHeld, "<<DEFAULT>>")
        rst.Close()
        Dim rsReasonCodes As New EposDatabase.cReasonCodes
        ' All seven job code combos share the job-code reason list; their selections are later
        ' packed into TAJobCodes by SaveRecord.
        rsReasonCodes.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.enJobCodes, comJobCode1, "<<NONE>>")
        rsReasonCodes.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.enJobCodes, comJobCode2, "<<NONE>>")
        rsReasonCodes.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.enJobCodes, comJobCode3, "<<NONE>>")
        rsReasonCodes.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.enJobCodes, comJobCode4, "<<NONE>>")
        rsReasonCodes.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.enJobCodes, comJobCode5, "<<NONE>>")
        rsReasonCodes.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.enJobCodes, comJobCode6, "<<NONE>>")
        rsReasonCodes.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.enJobCodes, comJobCode7, "<<NONE>>")

        EposDatabase.FunctionFlags.cBaseFunctionFlags.InitClerkDrawerCombo(comCashDrawer)

        Dim rsIRC As New EposDatabase.cIRCFile
        ' The ECR and payment restriction combos are filled by the same call with the same
        ' arguments, including this ECR from the global options.
        rsIRC.InitCombo(comOnlyAllowedOnEcr, "<<NO RESTRICTION>>", -1, mainModule.gblOptions.cThisECR)
        rsIRC.InitCombo(comPaymentRestriction, "<<NO RESTRICTION>>", -1, mainModule.gblOptions.cThisECR)

        Dim rstLocations As New EposDatabase.cLocations
        rstLocations.InitCombo(comOnlyAllowedOnLocation, "<<NO RESTRICTION>>")

    End Sub

    ''' <summary>
    ''' When no row matches the current clerk, the Boolean result stays at its default of False; the
    ''' recordset is closed either way.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        If m_rstClerks.Find("ClerkID=" & CStr(m_lCurrentOffset), False) = True Then
            DeleteRecord = m_rstClerks.Delete()
        End If
        m_rstClerks.Close()

    End Function

    ''' <summary>
    ''' Upsert of the current clerk: an existing row is edited, otherwise a new row is added and
    ''' only then given its ClerkID. It always returns True.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean

        If m_rstClerks.Find("ClerkID = " & CStr(m_lCurrentOffset), False) = True Then
            m_rstClerks.Edit()
        Else
            m_rstClerks.AddNew()
            m_rstClerks.SetFields("ClerkID", m_lCurrentOffset)
        End If
        m_rstClerks.SetFields("Description", txtDescription.Text)
        m_rstClerks.SetFields("SignOnCode", txtSignOn.LongValue)
        m_rstClerks.SetFields("SwipeCardCode", txtMagNo.Text)
        m_rstClerks.SetFields("DallasCode", txtDallasKey.Text)
        m_rstClerks.SetFields("SecurityLevel", comSecurity.SelectedItemData)
        m_rstClerks.SetFields("SecurityLevelHandHeld", comSecurityHandHeld.SelectedItemData)
        m_rstClerks.SetFields("TrainingClerk", chkTraining.Checked)
        m_rstClerks.SetFields("CashDrawer", comCashDrawer.SelectedItemData)
        m_rstClerks.SetFields("JournalOnRight", chkRightJournal.Checked)

        m_rstClerks.SetFields("OnlyAllowedOnEcr", comOnlyAllowedOnEcr.SelectedItemData)
        m_rstClerks.SetFields("OnlyAllowedOnPosLocation", comOnlyAllowedOnLocation.SelectedItemData)

        m_rstClerks.SetFields("ClerkDoesNotOpenDrawer", chkDoesNotOpenDrawer.Checked)
        m_rstClerks.SetFields("ClockOnDisabled", chkDisableClockon.Checked)
        m_rstClerks.SetFields("NoClerkOnDisplay", chkNoClerkOnDisplay.Checked)
        m_rstClerks.SetFields("ClerkDisabled", chkClerkDisabled.Checked)
        m_rstClerks.SetFields("PaymentOnlyOnECR", comPaymentRestriction.SelectedItemData)

        ' Rates come from the numeric value of each text box, not its text, while LoadRecord fills
        ' the boxes from the stored value's string form.
        m_rstClerks.SetFields("JobRate01", txtRate01.DoubleValue)
        m_rstClerks.SetFields("JobRate02", txtRate02.DoubleValue)
        m_rstClerks.SetFields("JobRate03", txtRate03.DoubleValue)
        m_rstClerks.SetFields("JobRate04", txtRate04.DoubleValue)
        m_rstClerks.SetFields("JobRate05", txtRate05.DoubleValue)
        m_rstClerks.SetFields("JobRate06", txtRate06.DoubleValue)
        m_rstClerks.SetFields("JobRate07", txtRate07.DoubleValue)

        ' Builds TAJobCodes as two digits per combo in combo order, with "00" where nothing is
        ' selected. For example, selections 3, none and 12 give "030012" followed by the rest.
        ' PadLeft only adds zeros, so a value of 100 or more adds three characters.
        Dim szItem As String = String.Empty

        'Recreate job code string
        If Not comJobCode1.SelectedItemData Is Nothing Then
            szItem = szItem & comJobCode1.SelectedItemData.ToString.PadLeft(2, "0"c)
        Else
            szItem = szItem & "00"
        End If

        If Not comJobCode2.SelectedItemData Is Nothing Then
            szItem = szItem & comJobCode2.SelectedItemData.ToString.PadLeft(2, "0"c)
        Else
            szItem = szItem & "00"
        End If

        If Not comJobCode3.SelectedItemData Is Nothing Then
            szItem = szItem & comJobCode3.SelectedItemData.ToString.PadLeft(2, "0"c)
        Else
            szItem = szItem & "00"
        End If

        If Not comJobCode4.SelectedItemData Is Nothing Then
            szItem = szItem & comJobCode4.SelectedItemData.ToString.PadLeft(2, "0"c)
        Else
            szItem = szItem & "00"
        End If

        If Not comJobCode5.SelectedItemData Is Nothing Then
            szItem = szItem & comJobCode5.SelectedItemData.ToString.PadLeft(2, "0"c)
        Else
            szItem = szItem & "00"
        End If

        If Not comJobCode6.SelectedItemData Is Nothing Then
            szItem = szItem & comJobCode6.SelectedItemData.ToString.PadLeft(2, "0"c)
        Else
            szItem = szItem & "00"
        End If

        If Not comJobCode7.SelectedItemData Is Nothing Then
            szItem = szItem & comJobCode7.SelectedItemData.ToString.PadLeft(2, "0"c)
        Else
            szItem = szItem & "00"
        End If

        m_rstClerks.SetFields("TAJobCodes", szItem)

        Dim blnStoreCommand As Boolean = False
        ' A command is only queued when both the company code and the location code are non-empty
        ' and the recordset reports changed data; this check runs before Update commits the row.
        If EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length > 0 Then
            If EposDatabase.cGlobalOptions.GetOption.LocationCode.Length > 0 Then
                blnStoreCommand = m_rstClerks.DataHasChanged
            End If
        End If

        'Store stocknet command
        If blnStoreCommand = True Then
            ' Splits szItem back into numbers two characters at a time, so "030012" gives 3, 0 and
            ' 12 in slots 0 to 2. Seven codes fill slots 0 to 6 of the 17-element array, and
            ' unused slots stay 0.
            Dim arrJobCodes(16) As Long
            Dim szTemp As String = String.Empty
            Dim intLoop As Integer
            Dim lOffset As Integer = 0
            If szItem IsNot Nothing Then
                If szItem.Length > 0 Then
                    For intLoop = 1 To szItem.Length
                        szTemp = szTemp & szItem.Substring(intLoop - 1, 1)
                        If szTemp.Length = 2 Then
                            ' Val reads the leading zero harmlessly, so "03" becomes 3.
                            arrJobCodes(lOffset) = CLng(Val(szTemp))
                            lOffset = lOffset + 1
                            szTemp = ""
                        End If
                    Next
                End If
            End If

            'Store stocknet command
            Dim szCommand As String = String.Empty
            ' Field order here is the command's record layout. Every field, including the last, is
            ' followed by Chr(31), so the string ends with a separator. Values are read back from
            ' the edited buffer, so they match what was just set.
            szCommand = szCommand & m_lCurrentOffset & Chr(31)
            szCommand = szCommand & EposDatabase.cGlobalOptions.GetOption.LocationCode & Chr(31)
            szCommand = szCommand & m_rstClerks.StringValue("Description") & Chr(31)
            szCommand = szCommand & m_rstClerks.LongValue("SignOnCode") & Chr(31)
            szCommand = szCommand & m_rstClerks.StringValue("DallasCode") & Chr(31)
            szCommand = szCommand & m_rstClerks.StringValue("SwipeCardCode") & Chr(31)
            szCommand = szCommand & m_rstClerks.LongValue("SecurityLevel") & Chr(31)
            szCommand = szCommand & m_rstClerks.BoolValue("TrainingClerk") & Chr(31)
            ' The job codes go out as unpadded numbers, so a stored "03" is sent as 3.
            szCommand = szCommand & arrJobCodes(0) & Chr(31)
            szCommand = szCommand & arrJobCodes(1) & Chr(31)
            szCommand = szCommand & arrJobCodes(2) & Chr(31)
            szCommand = szCommand & arrJobCodes(3) & Chr(31)
            szCommand = szCommand & arrJobCodes(4) & Chr(31)
            szCommand = szCommand & arrJobCodes(5) & Chr(31)
            szCommand = szCommand & arrJobCodes(6) & Chr(31)
            szCommand = szCommand & m_rstClerks.LongValue("CashDrawer") & Chr(31)
            szCommand = szCommand & m_rstClerks.BoolValue("JournalOnRight") & Chr(31)
            szCommand = szCommand & m_rstClerks.LongValue("OnlyAllowedOnEcr") & Chr(31)
            szCommand = szCommand & m_rstClerks.LongValue("SecurityLevelHandHeld") & Chr(31)
            szCommand = szCommand & m_rstClerks.BoolValue("ClerkDoesNotOpenDrawer") & Chr(31)
            szCommand = szCommand & m_rstClerks.BoolValue("ClockOnDisabled") & Chr(31)
            szCommand = szCommand & m_rstClerks.LongValue("OnlyAllowedOnEcr") & Chr(31)
            szCommand = szCommand & m_rstClerks.DoubleValue("JobRate01") & Chr(31)
            szCommand = szCommand & m_rstClerks.DoubleValue("JobRate02") & Chr(31)
            szCommand = szCommand & m_rstClerks.DoubleValue("JobRate03") & Chr(31)
            szCommand = szCommand & m_rstClerks.DoubleValue("JobRate04") & Chr(31)
            szCommand = szCommand & m_rstClerks.DoubleValue("JobRate05") & Chr(31)
            szCommand = szCommand & m_rstClerks.DoubleValue("JobRate06") & Chr(31)
            szCommand = szCommand & m_rstClerks.DoubleValue("JobRate07") & Chr(31)
            ' Three fixed fields are always sent as zero.
            szCommand = szCommand & "0" & Chr(31)
            szCommand = szCommand & "0" & Chr(31)
            szCommand = szCommand & "0" & Chr(31)
            szCommand = szCommand & m_rstClerks.BoolValue("NoClerkOnDisplay") & Chr(31)
            szCommand = szCommand & m_rstClerks.BoolValue("ClerkDisabled") & Chr(31)
            szCommand = szCommand & m_rstClerks.LongValue("OnlyAllowedOnPosLocation") & Chr(31)
            szCommand = szCommand & m_rstClerks.IntValue("PaymentOnlyOnECR") & Chr(31)

            ' Queued as command 63, stamped with this ECR's business date and number and written
            ' relative to the application path.
            EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.enCmd63, szCommand, 0)
        End If

        ' Update commits the row before its clerk id is passed to RemoveCacheRec, and the
        ' recordset is closed last.
        m_rstClerks.Update()
        m_rstClerks.RemoveCacheRec(m_lCurrentOffset)
        m_rstClerks.Close()

        ' Resets both security selections to 0 after every save.
        comSecurity.SelectedItemData = 0
        comSecurityHandHeld.SelectedItemData = 0
        Return True

    End Function

    ''' <summary>
    ''' szError is normalised from Nothing first, so callers always get a string back. Only clerk
    ''' number 999999999 is refused; every other offset passes.
    ''' </summary>
    Public Overrides Function CheckOffset(ByVal lOffset As Long, ByRef szError As String) As Boolean
        If szError Is Nothing Then szError = String.Empty

        If lOffset = 999999999 Then
            szError = "Reserved For Engineer Clerk"
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Stores the clerk number that later save, delete and duplicate checks rely on. The
    ''' original-code fields and the cash drawer are reset before the lookup, so a missing row
    ''' starts from defaults.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        Dim rstClerk As New EposDatabase.cClerkRec
        txtSignOn.MaxLength = 10
        m_szOrigSwipeCardCode = String.Empty
        m_szOrigDallasCode = String.Empty
        m_lOrigSignOnCode = 0
        comCashDrawer.SelectedItemData = EposDatabase.FunctionFlags.cBaseFunctionFlags.ClerkDrawerFlags.enNone

        ' A biometric template counts as assigned when its file exists. For example, clerk 42 is
        ' checked at the application path plus "BioTemplates\42-Template.bin".
        If EposDatabase.cUtilities.FileExists(gblOptions.szAppPath & "BioTemplates\" & lOffset.ToString & "-Template.bin") = True Then
            lblBioAssigned.Text = "BioMetric Assigned"
        Else
            lblBioAssigned.Text = String.Empty
        End If

        If m_rstClerks.Find("ClerkID = " & CStr(m_lCurrentOffset), False) Then
            ' The clerk record object unpacks the stored job code string into m_arrJobCodes, whose
            ' first seven entries select the seven job combos.
            rstClerk.InitFromDatabase(m_rstClerks)

            comJobCode1.SelectedItemData = rstClerk.m_arrJobCodes(0)
            comJobCode2.SelectedItemData = rstClerk.m_arrJobCodes(1)
            comJobCode3.SelectedItemData = rstClerk.m_arrJobCodes(2)
            comJobCode4.SelectedItemData = rstClerk.m_arrJobCodes(3)
            comJobCode5.SelectedItemData = rstClerk.m_arrJobCodes(4)
            comJobCode6.SelectedItemData = rstClerk.m_arrJobCodes(5)
            comJobCode7.SelectedItemData = rstClerk.m_arrJobCodes(6)

            comCashDrawer.SelectedItemData = m_rstClerks.IntValue("CashDrawer")

            txtDescription.Text = m_rstClerks.StringValue("Description")
            txtMagNo.Text = m_rstClerks.StringValue("SwipeCardCode")
            txtDallasKey.Text = m_rstClerks.StringValue("DallasCode")
            txtSignOn.Text = m_rstClerks.LongValue("SignOnCode").ToString
            chkTraining.Checked = m_rstClerks.BoolValue("TrainingClerk")
            chkNoClerkOnDisplay.Checked = m_rstClerks.BoolValue("NoClerkOnDisplay")
            comSecurity.SelectedItemData = m_rstClerks.LongValue("SecurityLevel")
            comSecurityHandHeld.SelectedItemData = m_rstClerks.LongValue("SecurityLevelHandHeld")
            chkRightJournal.Checked = m_rstClerks.BoolValue("JournalOnRight")
            ' These two restriction combos take the raw field value rather than a typed read like
            ' the payment restriction combo.
            comOnlyAllowedOnEcr.SelectedItemData = m_rstClerks.Fields("OnlyAllowedOnEcr")
            comPaymentRestriction.SelectedItemData = m_rstClerks.IntValue("PaymentOnlyOnECR")
            comOnlyAllowedOnLocation.SelectedItemData = m_rstClerks.Fields("OnlyAllowedOnPosLocation")
            chkDoesNotOpenDrawer.Checked = m_rstClerks.BoolValue("ClerkDoesNotOpenDrawer")
            chkDisableClockon.Checked = m_rstClerks.BoolValue("ClockOnDisabled")
            chkClerkDisabled.Checked = m_rstClerks.BoolValue("ClerkDisabled")

            txtRate01.Text = m_rstClerks.StringValue("JobRate01")
            txtRate02.Text = m_rstClerks.StringValue("JobRate02")
            txtRate03.Text = m_rstClerks.StringValue("JobRate03")
            txtRate04.Text = m_rstClerks.StringValue("JobRate04")
            txtRate05.Text = m_rstClerks.StringValue("JobRate05")
            txtRate06.Text = m_rstClerks.StringValue("JobRate06")
            txtRate07.Text = m_rstClerks.StringValue("JobRate07")

            ' The codes are captured as loaded, after the controls are filled.
            m_szOrigSwipeCardCode = m_rstClerks.StringValue("SwipeCardCode")
            m_szOrigDallasCode = m_rstClerks.StringValue("DallasCode")
            m_lOrigSignOnCode = m_rstClerks.LongValue("SignOnCode")

        Else
            ' No row exists yet: the sign-on code defaults to the clerk number (clerk 15 gets 15),
            ' all selections go to 0, and the rates show "0.00".
            comSecurity.SelectedItemData = 0
            comSecurityHandHeld.SelectedItemData = 0
            txtSignOn.Text = m_lCurrentOffset.ToString

            comJobCode1.SelectedItemData = 0
            comJobCode2.SelectedItemData = 0
            comJobCode3.SelectedItemData = 0
            comJobCode4.SelectedItemData = 0
            comJobCode5.SelectedItemData = 0
            comJobCode6.SelectedItemData = 0
            comJobCode7.SelectedItemData = 0

            comOnlyAllowedOnEcr.SelectedItemData = 0
            comPaymentRestriction.SelectedItemData = 0
            comOnlyAllowedOnLocation.SelectedItemData = 0
            chkDoesNotOpenDrawer.Checked = False
            chkDisableClockon.Checked = False
            chkClerkDisabled.Checked = False

            txtRate01.Text = "0.00"
            txtRate02.Text = "0.00"
            txtRate03.Text = "0.00"
            txtRate04.Text = "0.00"
            txtRate05.Text = "0.00"
            txtRate06.Text = "0.00"
            txtRate07.Text = "0.00"

            ' A record not yet in the table has nothing to delete, so the Delete button is hidden.
            Me.DELETEButtonVisible = False
        End If

        ' Closed on both paths, so the next method starts with its own Find or Open.
        m_rstClerks.Close()

        Return True

    End Function

    ''' <summary>
    ''' The result of DeleteRecord is not used here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' Validates uniqueness against all other clerks before saving. Each clash adds a line to one
    ''' message, and any clash blocks the save.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Dim rst As New EposDatabase.cClerkRec
        Dim bDallasCodeIssue As Boolean = False
        Dim bSwipeCardCodeIssue As Boolean = False
        Dim bPinCodeIssue As Boolean = False

        ' The query excludes the current clerk, so a clerk's own stored codes never count as
        ' duplicates.
        If m_rstClerks.Open("Select * From " & m_rstClerks.TableName & " Where ClerkID <> " & m_lCurrentOffset, True) Then
            While m_rstClerks.EOF = False
                rst.InitFromDatabase(m_rstClerks)
                ' Dallas and swipe codes are compared case-insensitively, and only when the
                ' entered value is non-empty. A blank code never clashes.
                If txtDallasKey.Text.Length > 0 Then
                    If rst.DallasCode.ToLower = txtDallasKey.Text.ToLower Then
                        bDallasCodeIssue = True
                    End If
                End If
                If txtMagNo.Text.Length > 0 Then
                    If rst.SwipeCardCode.ToLower = txtMagNo.Text.ToLower Then
                        bSwipeCardCodeIssue = True
                    End If
                End If
                ' A PIN of 0 or less is not checked, so many clerks may share it.
                If txtSignOn.LongValue > 0 Then
                    If rst.SignOnCode = txtSignOn.LongValue Then
                        bPinCodeIssue = True
                    End If
                End If

                ' The whole table is scanned even after a clash is found, so all three checks
                ' report in one pass.
                m_rstClerks.MoveNext()
            End While
        End If
        m_rstClerks.Close()

        ' Messages are joined with CRLF in a fixed order: Dallas, swipe, PIN.
        Dim szMessage As String = String.Empty
        'Has code been duplicated?
        If bDallasCodeIssue = True Then
            If szMessage.Length > 0 Then szMessage = szMessage & vbCrLf
            szMessage = szMessage & "Dallas Code Exists On Another Clerk"
        End If

        If bSwipeCardCodeIssue = True Then
            If szMessage.Length > 0 Then szMessage = szMessage & vbCrLf
            szMessage = szMessage & "Swipe Code Exists On Another Clerk"
        End If

        If bPinCodeIssue = True Then
            If szMessage.Length > 0 Then szMessage = szMessage & vbCrLf
            szMessage = szMessage & "Pin Code Exists On Another Clerk"
        End If

        If szMessage.Length > 0 Then
            Dim frmMsg As New frmMsgBox("Error", szMessage)
            frmMsg.initOK()
            ' The error dialog closes by itself after the global dialog timeout.
            frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmMsg.ShowDialog()
            frmMsg.Dispose()
            ' Setting e.Cancel marks the OK as cancelled, and SaveRecord is not called.
            e.Cancel = True
        Else
            ' SaveRecord's result is not checked here.
            SaveRecord()
        End If

    End Sub

End Class
