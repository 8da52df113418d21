' Collects a customer's name, address, contact details and date of birth in a popup, and hands the
' result back through SelectedCustomer. The constructor fills the input boxes from the customer
' passed in, or creates a new customer numbered -1. It can also prefill from search options. The
' OK button and the keyboard Enter key both go through OnSelect. OnSelect validates the boxes,
' copies them into the shared m_objSelected, and optionally sends the record to the loyalty web
' service or appends it to a new-customers sales file. The Assign Card button stores a checked,
' unallocated card in m_szAssignCard, which OnSelect copies onto the customer. DoLookup fills the
' address lines from a postcode.
Imports EposDatabase
Imports SoapApis
Imports SoapApis.PosLinkLoyaltyWebService
Imports CustomControl.OnScreenKeyboard
Imports CustomControl

Public Class frmCustomerAddEdit
    Inherits frmPopupBase

    ''' <summary>
    ''' Customer being edited. The constructor guarantees it is not Nothing, and OnSelect writes the
    ''' box values into it. OnCancel sets it to Nothing, so SelectedCustomer returns Nothing after a
    ''' cancel.
    ''' </summary>
    Private m_objSelected As cCustomerInfo = Nothing
    Private m_szLocation As String = String.Empty
    Private m_szCompanyCode As String = String.Empty
    ''' <summary>
    ''' Passed to AddEditCustomer and also written as an integer field in the offline new-customer
    ''' line.
    ''' </summary>
    Private m_eUpdateType As eCustomerSearchType
    Private m_szAppPath As String = String.Empty
    Private m_objThisEcr As cECRRec = Nothing
    ''' <summary>
    ''' When False, OnSelect skips the mandatory-field check and any service call, and closes with
    ''' OK once a name is present.
    ''' </summary>
    Private m_bUpdateStockNet As Boolean = False
    ''' <summary>
    ''' Set from the constructor. When True, the base form's add-new button is shown with the
    ''' caption Assign Card.
    ''' </summary>
    Private m_bAllowAssignCard As Boolean = False
    ''' <summary>
    ''' Card number accepted in the Assign Card flow. An empty string means no card, and only a
    ''' non-empty value overwrites CardNo in OnSelect.
    ''' </summary>
    Private m_szAssignCard As String = String.Empty
    ''' <summary>
    ''' Used only in the constructor, to prefill postcode, surname or forename for a new customer.
    ''' </summary>
    Private m_objSearchInfo As Loyalty.SearchOptions = Nothing
    ''' <summary>
    ''' Mandatory-field list cached on the first OnSelect with updating on. A result that came back
    ''' with its error flag set is cached too, so it is not fetched again and no field checks run.
    ''' </summary>
    Private m_objMandatFields As Loyalty.GetMandatoryFieldsResult = Nothing
    Private m_bOffLine As Boolean = False
    ''' <summary>
    ''' Defaults to ADD and is passed unchanged to AddEditCustomer.
    ''' </summary>
    Private m_eMode As eUpdateMode = SoapApis.PosLinkLoyaltyWebService.eUpdateMode.ADD
    Public ReadOnly Property SelectedCustomer() As cCustomerInfo
        Get
            Return m_objSelected
        End Get
    End Property

    ''' <summary>
    ''' Clearing the customer before closing makes the caller see Nothing rather than a half-edited
    ''' record.
    ''' </summary>
    Private Sub OnCancel()
        m_objSelected = Nothing
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Prompts for a card number, prefilled with any card already chosen, and offers to allocate it
    ''' only when the loyalty service reports it as not yet assigned. If the entry dialog is
    ''' cancelled, m_szAssignCard is left as it was. If OK is pressed with an empty entry, the card
    ''' is cleared.
    ''' </summary>
    Private Sub frmCustomerAddEdit_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed

        'Get Card Number
        Dim objForm As New frmEntry("Swipe Card", cMagCardConfig.eNumCardTypes.Number, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.BarCodeScanning), "Swipe Card")
        Dim szNewCard As String = String.Empty
        objForm.SetValue(m_szAssignCard)
        objForm.ShowDialog(Me)

        If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
            szNewCard = objForm.ReturnString

            If szNewCard.Length > 0 Then

                Dim szError As String = String.Empty
                Dim lCardNum As Long = 0

                Try
                    ' CType to Long throws on non-numeric text such as "12A", and the exception
                    ' message becomes the error.
                    lCardNum = CType(szNewCard, Long)
                Catch ex As Exception
                    szError = ex.Message
                End Try

                ' Catches entries that parse but are not positive. For example, "0" or "-5" fail
                ' here and end up showing the Not A Valid Card Number message below.
                If szError.Length = 0 And lCardNum < 1 Then
                    szError = "Not A Number"
                End If

                If szError.Length = 0 Then

                    'Is It Assigned and Valid ??
                    Dim objRequest As New cPosLinkLoyaltyRequests(m_objThisEcr, m_szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                    ' The text as typed is sent, not the parsed number, so a leading zero in
                    ' "0012" reaches the service unchanged.
                    Dim objResults As Loyalty.CardRec = objRequest.GetCardDetailsSimple(szNewCard)

                    ' Cleared so that only errors from the service lookup are reported from here
                    ' on.
                    szError = String.Empty

                    If objResults IsNot Nothing Then
                        If objResults.m_bError = False Then
                            ' m_bFound False means no customer holds the card yet, which is the
                            ' only case where it can be allocated.
                            If objResults.m_bFound = False Then

                                Dim objTheForm As New frmMsgBox("Confirm Card", "Allocate Card " & szNewCard)
                                objTheForm.initOKCancel()
                                objTheForm.ShowDialog()

                                ' eButton1 is the OK choice. Any other choice also drops a card
                                ' chosen earlier.
                                If objTheForm.ButtonSelected = eButtonSelected.eButton1 Then
                                    'Assign
                                    m_szAssignCard = szNewCard
                                Else
                                    'Don't Assign Card
                                    m_szAssignCard = String.Empty
                                End If
                                objTheForm.Dispose()
                            Else
                                'Error: Card Already Assigned
                                Dim objTheForm As New frmMsgBox("Error", "Card Assigned To Customer: " & CStr(objResults.m_CustomerDetails.m_lCustomer))
                                objTheForm.initOK()
                                objTheForm.ShowDialog()
                                objTheForm.Dispose()
                            End If
                        Else
                            'Error
                            szError = objResults.m_szErrorText
                        End If
                    Else
                        'Error
                        szError = objRequest.LastException
                    End If

                    ' szError already holds any service text, so the request can be released
                    ' before the message box is shown.
                    objRequest.Dispose() : objRequest = Nothing

                    If szError.Length > 0 Then
                        Dim objTheForm As New frmMsgBox("Error", szError)
                        objTheForm.initOK()
                        objTheForm.ShowDialog()
                        objTheForm.Dispose()
                    End If

                Else
                    'Error
                    Dim objTheForm As New frmMsgBox("Error", "Not A Valid Card Number " & szNewCard)
                    objTheForm.initOK()
                    objTheForm.ShowDialog()
                    objTheForm.Dispose()
                End If
            Else
                ' Accepting an empty entry is how an assigned card is removed.
                m_szAssignCard = String.Empty
            End If
        End If


        objForm.Dispose() : objForm = Nothing
    End Sub

    Private Sub frmCustomerSearch_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Returns the trimmed text length of an InputBox. It returns -1 for any other control type or
    ''' when reading Text throws. Callers test for 0, so -1 never counts as a missing value. When
    ''' the length is 0, the control gets focus, which puts the user on the field reported as
    ''' missing.
    ''' </summary>
    Public Function ControlLen(ByVal objcontrol As Control) As Integer
        Dim lRes As Integer = -1
        Dim szVal As String = Nothing

        If TypeOf (objcontrol) Is InputBox Then
            Try
                szVal = CType(objcontrol, InputBox).Text
            Catch ex As Exception
                lRes = -1
            End Try
        End If

        ' Text stays Nothing for non-InputBox controls, so lRes keeps -1.
        If szVal IsNot Nothing Then
            szVal = Trim(szVal)
            lRes = szVal.Length
        End If

        If lRes = 0 Then
            Try
                objcontrol.Focus()
            Catch ex As Exception

            End Try
        End If

        Return lRes

    End Function

    ''' <summary>
    ''' Validates the entries, copies them into m_objSelected, optionally sends them on, and closes
    ''' with OK only when bOk is set. Every failure path shows a message and leaves the form open
    ''' for another try.
    ''' </summary>
    Private Sub OnSelect()

        'Check Values Entered....
        Dim szCustomer As String = Trim(txtTitle.Text) & Trim(txtForeName.Text) & Trim(txtSurName.Text)
        Dim szPostCode As String = Trim(txtPostCode.Text)

        ' szCustomer only tests whether any name part was typed. For example, a title of "Mr"
        ' alone gives length 2 and passes the name rule.
        szCustomer = Trim(szCustomer)
        szPostCode = Trim(szPostCode)
        'Remove Spaces in Postcode
        szPostCode = szPostCode.Replace(" ", "")

        Dim szError As String = String.Empty
        Dim bOk As Boolean = False

        ' Created up front because both the mandatory-field fetch and the save use it. It is
        ' disposed at the end of the method on every path.
        Dim objRequest As New cPosLinkLoyaltyRequests(m_objThisEcr, m_szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        'Are Mandatory ?
        If m_bUpdateStockNet Then

            If m_objMandatFields Is Nothing Then
                m_objMandatFields = objRequest.GetMandatoryFields(eNumMandatoryType.Client)
            End If

            'Check All Mandatory Fields...
            If m_objMandatFields IsNot Nothing Then
                If m_objMandatFields.m_bError = False Then
                    If m_objMandatFields.m_arrRecs IsNot Nothing Then

                        Dim objMandatField As Loyalty.MandatoryFieldsRec

                        ' Fields are checked in the order the service lists them. The loop stops
                        ' at the first empty one, so one message is shown at a time, and
                        ' ControlLen has already focused that box.
                        For n As Integer = 0 To m_objMandatFields.m_arrRecs.Length - 1
                            objMandatField = m_objMandatFields.m_arrRecs(n)
                            If objMandatField IsNot Nothing Then
                                If objMandatField.m_bMandatory = True Then
                                    Select Case objMandatField.m_sControlID
                                        Case "Title"
                                            If ControlLen(txtTitle) = 0 Then
                                                szError = "Please Enter Title"
                                            End If
                                        Case "First Name"
                                            If ControlLen(txtForeName) = 0 Then
                                                szError = "Please Enter Forename"
                                            End If
                                        Case "Surname"
                                            If ControlLen(txtSurName) = 0 Then
                                                szError = "Please Enter Surname"
                                            End If
                                        Case "Date Of Birth"
                                            If ControlLen(txtDOB) = 0 Then
                                                szError = "Please Enter " & objMandatField.m_sControlID
                                            End If
                                        Case "Company"
                                            If ControlLen(txtCompany) = 0 Then
                                                szError = "Please Enter " & objMandatField.m_sControlID
                                            End If
                                        Case "House Number And Street"
                                            If ControlLen(txtAddress1) = 0 Then
                                                szError = "Please Enter Address 1"
                                            End If
                                        Case "District"
                                            If ControlLen(txtAddress2) = 0 Then
                                                szError = "Please Enter Address 2"
                                            End If
                                        Case "Town"
                                            If ControlLen(txtAddress3) = 0 Then
                                                szError = "Please Enter Address 3"
                                            End If
                                        Case "County"
                                            If ControlLen(txtAddress4) = 0 Then
                                                szError = "Please Enter Address 4"
                                            End If
                                        Case "Postcode"
                                            If ControlLen(txtPostCode) = 0 Then
                                                szError = "Please Enter Data For " & objMandatField.m_sControlID
                                            End If
                                        ' Control IDs with empty cases, and any ID not listed, are
                                        ' accepted without a check.
                                        Case "Home Branch"

                                        Case "Phone"
                                            If ControlLen(txtTelephone) = 0 Then
                                                szError = "Please Enter Data For " & objMandatField.m_sControlID
                                            End If
                                        Case "Fax"
                                            If ControlLen(txtFax) = 0 Then
                                                szError = "Please Enter Data For " & objMandatField.m_sControlID
                                            End If
                                        Case "Mobile"
                                            If ControlLen(txtMobile) = 0 Then
                                                szError = "Please Enter Data For " & objMandatField.m_sControlID
                                            End If
                                        Case "EMail"
                                            If ControlLen(txtEmail) = 0 Then
                                                szError = "Please Enter Data For " & objMandatField.m_sControlID
                                            End If
                                        Case "Custom Field 1"

                                        Case "Custom Field 2"

                                        Case "Custom Field 3"

                                        Case "Custom Field 4"

                                        Case "Custom Field 5"

                                        Case "Custom Field 6"

                                        Case "Custom Field 7"

                                        Case "Custom Field 8"

                                        Case "Web Password"

                                    End Select
                                End If
                            End If

                            If szError.Length > 0 Then
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If


        ' Offline, any mandatory-field error is discarded and only a name is required. Online, the
        ' name rule applies only when no mandatory list was obtained. That includes every call
        ' with updating off, because the list is fetched only when updating is on.
        If m_bOffLine Then
            szError = String.Empty
            If szCustomer.Length = 0 Then
                szError = "Please Enter Customer Name"
            End If
        Else
            If m_objMandatFields Is Nothing Then
                If szCustomer.Length = 0 Then
                    szError = "Please Enter Customer Name"
                End If
            End If
        End If

        ' The boxes are copied as typed except the postcode, which is stored without spaces.
        If szError.Length = 0 Then
            m_objSelected.m_szTitle = txtTitle.Text
            m_objSelected.m_szFirstName = txtForeName.Text
            m_objSelected.m_szLastName = txtSurName.Text
            m_objSelected.m_szCompanyName = txtCompany.Text
            m_objSelected.m_szAddress1 = txtAddress1.Text
            m_objSelected.m_szAddress2 = txtAddress2.Text
            m_objSelected.m_szAddress3 = txtAddress3.Text
            m_objSelected.m_szAddress4 = txtAddress4.Text
            m_objSelected.m_szPostCode = szPostCode
            m_objSelected.m_szPhone = txtTelephone.Text
            m_objSelected.m_szMobile = txtMobile.Text
            m_objSelected.m_szEmail = txtEmail.Text
            ' A DOB left empty stays Date.MinValue, which the constructor also uses for no DOB.
            m_objSelected.m_dtDOB = txtDOB.DateTimeValue
            m_objSelected.m_szFax = txtFax.Text
            m_objSelected.m_szLocation = m_szLocation
            m_objSelected.BuildingName = txtBuildingname.Text
            ' Without an assigned card, the customer's existing CardNo is kept.
            If m_szAssignCard.Length > 0 Then m_objSelected.CardNo = m_szAssignCard
            If m_bUpdateStockNet = True Then

                'Update StockNet
                If m_szCompanyCode.Length > 0 Then

                    ' Guarantees a string rather than Nothing is sent for the postcode.
                    If m_objSelected.m_szPostCode Is Nothing Then
                        m_objSelected.m_szPostCode = String.Empty
                    End If

                    ' On success, the server's customer number replaces the local one (-1 for a
                    ' new customer).
                    Dim objReply As Loyalty.AddCustomerResult = _
                            objRequest.AddEditCustomer(m_eUpdateType, m_objSelected, gblOptions.objCurrentClerk.ClerkID, gblOptions.cThisECR.BusinessDate, True, m_eMode)

                    If objReply IsNot Nothing Then

                        If objReply.m_bError = False Then
                            m_objSelected.m_lCustomerNo = objReply.m_lCustomerNo
                            bOk = True
                        Else
                            ' The service refused the record. The message auto-closes after 10
                            ' seconds and the form stays open so the user can correct the entries
                            ' and retry.
                            Dim objForm As New frmMsgBox("Error", objReply.m_szError)
                            objForm.initOK()
                            objForm.SetAutoCloseTimeOut(10, eButtonSelected.eButton1)
                            objForm.ShowDialog()
                            objForm.Dispose()
                        End If
                    Else
                        'No Internet...Fall back...
                        Dim objFW As New cSalesFileWriter(cSalesFileWriter.eNumType.NewCustomers, gblOptions.szAppPath, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "CUS")
                        If objFW.OpenFile Then

                            ' The line holds 31 fields, each followed by ChrW(31), including the
                            ' last one. Dates are split into separate day, month and year fields.
                            ' The field order is what a reader of this file relies on, so new
                            ' fields must be added at the end.
                            Dim szLine As String = String.Empty

                            szLine = szLine & m_objSelected.m_szLocation & ChrW(31)
                            ' For a new customer this is still -1, because no server number was
                            ' issued.
                            szLine = szLine & m_objSelected.m_lCustomerNo & ChrW(31)
                            szLine = szLine & m_objSelected.m_szTitle & ChrW(31)
                            szLine = szLine & m_objSelected.m_szFirstName & ChrW(31)
                            szLine = szLine & m_objSelected.m_szLastName & ChrW(31)
                            szLine = szLine & m_objSelected.m_szAddress1 & ChrW(31)
                            szLine = szLine & m_objSelected.m_szAddress2 & ChrW(31)
                            szLine = szLine & m_objSelected.m_szAddress3 & ChrW(31)
                            szLine = szLine & m_objSelected.m_szAddress4 & ChrW(31)
                            szLine = szLine & m_objSelected.m_szPostCode & ChrW(31)
                            szLine = szLine & m_objSelected.m_szPhone & ChrW(31)
                            szLine = szLine & m_objSelected.m_szEmail & ChrW(31)
                            szLine = szLine & m_objSelected.m_szFax & ChrW(31)
                            szLine = szLine & m_objSelected.m_dtDOB.Day & ChrW(31)
                            szLine = szLine & m_objSelected.m_dtDOB.Month & ChrW(31)
                            szLine = szLine & m_objSelected.m_dtDOB.Year & ChrW(31)
                            szLine = szLine & m_objSelected.m_szCompanyName & ChrW(31)
                            szLine = szLine & m_objSelected.m_szMobile & ChrW(31)
                            szLine = szLine & m_objSelected.m_dBalance & ChrW(31)
                            szLine = szLine & m_objSelected.m_lBillRef & ChrW(31)
                            szLine = szLine & m_objSelected.m_dtBookingDate.Day & ChrW(31)
                            szLine = szLine & m_objSelected.m_dtBookingDate.Month & ChrW(31)
                            szLine = szLine & m_objSelected.m_dtBookingDate.Year & ChrW(31)
                            szLine = szLine & m_objSelected.m_szContactName & ChrW(31)
                            ' Update type is written as its integer value, followed by the
                            ' assigned card, which is empty when none was chosen.
                            szLine = szLine & CInt(m_eUpdateType) & ChrW(31)
                            szLine = szLine & m_szAssignCard & ChrW(31)
                            szLine = szLine & gblOptions.objCurrentClerk.ClerkID & ChrW(31)
                            szLine = szLine & gblOptions.cThisECR.BusinessDate.Day & ChrW(31)
                            szLine = szLine & gblOptions.cThisECR.BusinessDate.Month & ChrW(31)
                            szLine = szLine & gblOptions.cThisECR.BusinessDate.Year & ChrW(31)
                            szLine = szLine & m_objSelected.BuildingName & ChrW(31)

                            objFW.WriteLine(szLine)

                            objFW.CloseFile()
                            ' A queued record counts as success, and the form closes with OK just
                            ' as after a service save.
                            bOk = True
                        Else
                            ' With the file not opened either, the error shows and the dialog
                            ' stays open.
                            Dim objForm As New frmMsgBox("Error", objFW.LastError)
                            ' The file could not be opened either, so the writer's last error is
                            ' shown and nothing is saved.
                            objForm.initOK()
                            objForm.SetAutoCloseTimeOut(10, eButtonSelected.eButton1)
                            objForm.ShowDialog()
                            objForm.Dispose()
                        End If
                    End If
                Else
                    ' Company code empty: accepted without sending.
                    bOk = True
                End If
            Else
                ' Updating is off, so the entries are only copied into m_objSelected for the
                ' caller.
                bOk = True
            End If
        Else

            'Show Message
            Dim objForm As New frmMsgBox("Error", szError)
            objForm.initOK()
            objForm.SetAutoCloseTimeOut(10, eButtonSelected.eButton1)
            objForm.ShowDialog()
            objForm.Dispose()

        End If

        ' Released before CloseForm, and also when the form stays open after an error.
        objRequest.Dispose() : objRequest = Nothing

        If bOk Then CloseForm(Windows.Forms.DialogResult.OK)

    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton

        If e.ButtonKey IsNot Nothing Then
            Select Case e.ButtonKey.m_eKeyType
                Case CustomControl.OnScreenKeyboard.KeyTypes.Normal

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Enter on the on-screen keyboard submits exactly like the OK button.
    ''' </summary>
    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed()
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        OnSelect()
    End Sub

    ''' <summary>
    ''' Stores the settings, loads the customer into the boxes, and adjusts the layout for offline
    ''' entry, search prefill and card assignment.
    ''' </summary>
    Public Sub New(ByVal objcustomer As cCustomerInfo, ByVal szLocation As String, ByVal szAppPath As String, ByVal eUpdateType As eCustomerSearchType, ByVal szCompanyCode As String, ByVal objEcrRec As cECRRec, ByVal bUpdateStockNet As Boolean, ByVal bAllowAssignCard As Boolean, ByVal objSearchInfo As Loyalty.SearchOptions, ByVal bOffLine As Boolean, ByVal eMode As SoapApis.PosLinkLoyaltyWebService.eUpdateMode)

        InitializeComponent()

        ' The form's auto-close timeout comes from the global dialog timeout setting.
        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds()

        txtDOB.IsDateOfBirth = True

        m_bOffLine = bOffLine
        m_objSearchInfo = objSearchInfo

        m_objSelected = objcustomer
        m_szLocation = szLocation
        m_eUpdateType = eUpdateType
        m_szAppPath = szAppPath
        m_szCompanyCode = szCompanyCode

        m_objThisEcr = objEcrRec
        m_bUpdateStockNet = bUpdateStockNet
        m_bAllowAssignCard = bAllowAssignCard
        m_eMode = eMode

        ' Typing on the on-screen keyboard starts in the Title box.
        InputKeyboard1.FocusControl = txtTitle
        InputKeyboard1.UserKey1 = ""
        InputKeyboard1.Key(0, 4).m_dKeyOffsetWidth = 2.4
        InputKeyboard1.Key(0, 5).m_dKeyOffsetWidth = 0

        If gblOptions.cThisECR IsNot Nothing Then
            ' Beeps follow this ECR's Disable_Beep flag, and the keyboard default is kept when
            ' there is no current ECR.
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.Disable_Beep)
        End If

        If m_objSelected IsNot Nothing Then

            txtTitle.Text = m_objSelected.m_szTitle
            txtForeName.Text = m_objSelected.m_szFirstName
            txtSurName.Text = m_objSelected.m_szLastName
            txtCompany.Text = m_objSelected.m_szCompanyName
            txtAddress1.Text = m_objSelected.m_szAddress1
            txtAddress2.Text = m_objSelected.m_szAddress2
            txtAddress3.Text = m_objSelected.m_szAddress3
            txtAddress4.Text = m_objSelected.m_szAddress4
            txtPostCode.Text = m_objSelected.m_szPostCode
            txtTelephone.Text = m_objSelected.m_szPhone
            txtMobile.Text = m_objSelected.m_szMobile
            txtEmail.Text = m_objSelected.m_szEmail
            txtBuildingname.Text = m_objSelected.BuildingName

            ' A year of 1900 or earlier is treated as no date of birth. For example, an unset Date
            ' with year 1 shows as empty through Date.MinValue.
            If m_objSelected.m_dtDOB.Year > 1900 Then
                txtDOB.DateTimeValue = m_objSelected.m_dtDOB
            Else
                txtDOB.DateTimeValue = Date.MinValue
            End If

            txtFax.Text = m_objSelected.m_szFax
        Else
            ' A new customer starts with number -1 and this form's location. OnSelect can then
            ' fill it without a null check.
            m_objSelected = New cCustomerInfo
            m_objSelected.m_lCustomerNo = -1
            m_objSelected.m_szLocation = m_szLocation
            txtDOB.DateTimeValue = Date.MinValue

            Dim ctl As Control

            ' Offline new-customer entry hides every label and input box, then shows only the
            ' surname box placed beside its label. The name rule in OnSelect can therefore only be
            ' met through the surname.
            If m_bOffLine Then
                For Each ctl In Me.Controls
                    If TypeOf (ctl) Is Label Then
                        ctl.Visible = False
                    End If
                    If TypeOf (ctl) Is InputBox Then
                        ctl.Visible = False
                    End If
                Next
                If True Then
                    btnLookup.Visible = False
                    txtSurName.Visible = True
                    lblSurname.Visible = True
                    ' Surname label at left 30, with the box 20 pixels to its right at the same
                    ' top and height.
                    lblSurname.Left = 30
                    txtSurName.Left = lblSurname.Left + lblSurname.Width + 20
                    txtSurName.Top = lblSurname.Top
                    txtSurName.Height = lblSurname.Height
                End If
            End If

            ' Prefill is skipped unless a non-empty search value exists. The field name is matched
            ' case-insensitively.
            If m_objSearchInfo IsNot Nothing Then
                If m_objSearchInfo.m_szSearchVal IsNot Nothing Then
                    If m_objSearchInfo.m_szSearchVal.Length > 0 Then
                        Select Case m_objSearchInfo.m_szFieldName.ToUpper
                            Case "POSTCODE"
                                ' The postcode is uppercased and looked up at once with errors
                                ' suppressed. A successful match still prompts for a house number
                                ' before the form is shown.
                                txtPostCode.Text = m_objSearchInfo.m_szSearchVal.ToUpper
                                DoLookup(False)
                            Case "SURNAME"
                                txtSurName.Text = m_objSearchInfo.m_szSearchVal
                            Case "FORENAME"
                                txtForeName.Text = m_objSearchInfo.m_szSearchVal
                        End Select
                    End If
                End If
            End If
        End If

        ' Only when card assignment is allowed does the base form's add-new button appear,
        ' captioned Assign Card.
        If m_bAllowAssignCard = True Then
            Me.AddNewButtonText = "Assign Card"
            Me.WantAddNewButton = True
        End If

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        OnSelect()
    End Sub

    ''' <summary>
    ''' Whichever box takes focus becomes the keyboard's target. txtDOB and txtBuildingname are not
    ''' in either list, so the keyboard keeps its previous target when they get focus.
    ''' </summary>
    Private Sub txtEdit1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitle.OnFocus, txtForeName.OnFocus, txtSurName.OnFocus, txtCompany.OnFocus, txtAddress1.OnFocus, txtAddress2.OnFocus, txtAddress3.OnFocus, txtAddress4.OnFocus
        InputKeyboard1.FocusControl = sender
    End Sub

    Private Sub txtEdit2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPostCode.OnFocus, txtTelephone.OnFocus, txtFax.OnFocus, txtMobile.OnFocus, txtEmail.OnFocus
        InputKeyboard1.FocusControl = sender
    End Sub

    Private Sub btnLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookup.Click
        DoLookup(True)
    End Sub

    Private Sub DoLookup(ByVal bShowError As Boolean)
        Dim objRequest As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objResult As Loyalty.AddressResult = objRequest.GetAddressFromPostCode(txtPostCode.Text)

        If objResult IsNot Nothing Then
            ' Only OK and ZERO_RESULTS are handled. Any other status leaves the address boxes
            ' unchanged with no message.
            Select Case objResult.m_szStatus
                Case "OK"
                    ' On OK, m_arrAddress is read at indexes 0 to 3, one per address line.
                    Dim objEntry As New frmEntry("Enter House Number", cMagCardConfig.eNumCardTypes.None, 4, False, False, String.Empty)
                    objEntry.ShowDialog(Me)
                    Dim lHouseNo As Long = 0
                    If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                        lHouseNo = objEntry.LongValue
                    End If
                    objEntry.Dispose()
                    objEntry = Nothing
                    ' A house number is prefixed to the first line. For example, 12 with "High
                    ' Street" gives "12 High Street". Cancelling or entering 0 leaves the line
                    ' without a number.
                    If lHouseNo > 0 Then
                        txtAddress1.Text = lHouseNo.ToString & " " & objResult.m_arrAddress(0)
                    Else
                        txtAddress1.Text = objResult.m_arrAddress(0)
                    End If
                    txtAddress2.Text = objResult.m_arrAddress(1)
                    txtAddress3.Text = objResult.m_arrAddress(2)
                    txtAddress4.Text = objResult.m_arrAddress(3)

                Case "ZERO_RESULTS"
                    If bShowError = True Then
                        Dim objForm As New frmMsgBox("Error", "No Results For PostCode: " & txtPostCode.Text.ToUpper)
                        objForm.initOK()
                        objForm.SetAutoCloseTimeOut(10, eButtonSelected.eButton1)
                        objForm.ShowDialog()
                        objForm.Dispose()
                    End If
            End Select
        Else
            ' A Nothing result is reported only when the request recorded an exception and errors
            ' are wanted.
            If objRequest.LastException.Length > 0 Then
                If bShowError Then
                    Dim objForm As New frmMsgBox("Error", objRequest.LastException)
                    objForm.initOK()
                    objForm.SetAutoCloseTimeOut(10, eButtonSelected.eButton1)
                    objForm.ShowDialog()
                    objForm.Dispose()
                End If
            End If
        End If

        ' Disposed on every path once the result has been used.
        objRequest.Dispose() : objRequest = Nothing

    End Sub

End Class
