' Shows a touch-screen popup where the user picks a search field, types a value and looks up
' loyalty customers through the PosLink loyalty web service, then returns a chosen customer, an
' Add New request or an Edit request to the caller. The constructor builds the list columns and
' the exact-match toggle. Init must then be called to fill the field combo from the service before
' the form is shown. Each search runs through btnSearch_Click, which rebuilds the list and
' attaches a cCustomerInfo to every row. CloseForm saves the chosen field index and exact-match
' setting to LastSearch.txt so the next instance opens with them.
Imports EposDatabase
Imports SoapApis
Imports SoapApis.PosLinkLoyaltyWebService

Public Class frmLoyaltyCustomerSearch
   Inherits frmPopupBase


   ''' <summary>
   ''' Tells the caller what an OK result means: eNone with SelectedItem set is a plain pick,
   ''' eAddNew asks for a new customer, and eEdit asks to edit SelectedItem.
   ''' </summary>
   Public Enum eEditMode
      eNone = 0
      eAddNew = 1
      eEdit = 2
   End Enum

   ''' <summary>
   ''' Holds the row whose ItemData is the cCustomerInfo handed back to the caller; it is cleared on
   ''' cancel.
   ''' </summary>
   Private m_SelectedItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
   Private m_eSearchType As eCustomerSearchType
   Private m_eEditMode As eEditMode = eEditMode.eNone
   Private m_bShowAddNew As Boolean = False
   Private m_bShowEdit As Boolean = False
   Private m_bShortFormat As Boolean = False
   ''' <summary>
   ''' Combo index read from LastSearch.txt; it stays -1 when the file is absent or unreadable, and
   ''' Init applies it once the combo has been filled.
   ''' </summary>
   Private m_lComboIndex As Integer = -1
   ''' <summary>
   ''' Copy of the last search sent, holding the field metadata plus the typed value, so the caller
   ''' can reuse what was searched for.
   ''' </summary>
   Private m_objSearchInfo As Loyalty.SearchOptions


   Public ReadOnly Property SearchInfo As Loyalty.SearchOptions
      Get
         Return m_objSearchInfo
      End Get
   End Property


   Public ReadOnly Property EditMode As eEditMode
      Get
         Return m_eEditMode
      End Get
   End Property


   Public ReadOnly Property SelectedItem As CustomControl.RoundedListview.RoundedListViewItem
      Get
         Return m_SelectedItem
      End Get
   End Property


   ''' <summary>
   ''' bShortFormat picks a one-line-per-row layout with seven columns, while the long layout stacks
   ''' address and phone lines inside columns 2 and 3 and adds card and email columns.
   ''' </summary>
   Public Sub New(ByVal eSearchType As eCustomerSearchType, ByVal bShowAddNew As Boolean, ByVal bShortFormat As Boolean, ByVal bShowEdit As Boolean)
      ' Exact-match button read from the saved file: 1 is ON, 2 is OFF, and -1 means nothing was
      ' saved.
      Dim lOption As Integer = -1
      Dim objItem As CustomControl.ButtonToggleControl.cButtonToggleItem

      m_eSearchType = eSearchType
      m_bShowAddNew = bShowAddNew
      m_bShortFormat = bShortFormat
      m_bShowEdit = bShowEdit
      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      SetControlFonts()

      Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds


      ' We want to try and remember what sort of search the user did last time round
      If cUtilities.FileExists(gblOptions.szAppPath & "LastSearch.txt") Then
         Dim objReader As System.IO.StreamReader = cUtilities.OpenFileStreamReader(gblOptions.szAppPath & "LastSearch.txt")
         If objReader IsNot Nothing Then
            Dim szLine As String = objReader.ReadLine()
            If szLine IsNot Nothing AndAlso szLine.Length > 0 Then
               ' The saved line is the combo index and the toggle button number separated by
               ' Chr(3), e.g. "2" & Chr(3) & "1" restores the third field with exact match ON; any
               ' other number of parts leaves both defaults in place.
               Dim arrParts() As String = szLine.Split(Chr(3))
               If arrParts.Length = 2 Then ' (comboindex & chr(3) & exact match)
                  Try
                     ' A non-numeric part is ignored so a damaged file cannot stop the form from
                     ' opening.
                     m_lComboIndex = CInt(arrParts(0))
                  Catch ex As Exception

                  End Try
                  Try
                     lOption = CInt(arrParts(1))
                  Catch ex As Exception

                  End Try
               End If
            End If
         End If
         ' Runs even when objReader is Nothing, so the close helper is relied on to accept a
         ' Nothing reader.
         cUtilities.CloseStreamReader(objReader)
      End If

      Me.btnexactmatch.OffColour = Color.FromArgb(155, Color.LightGray.R, Color.LightGray.G, Color.LightGray.B)
      Me.btnexactmatch.Theme = CustomControl.fsButton.Themes.BtnGreen

      objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
      objItem.m_objItemData = True
      objItem.m_iButton = 1
      objItem.m_szDescription = "ON"
      ' ON is selected both when it was saved and when nothing was saved, so exact match defaults
      ' to ON; a saved value of 2 selects OFF instead.
      If lOption = 1 Then
         objItem.m_bSelected = True
      ElseIf lOption = -1 Then
         objItem.m_bSelected = True
      End If
      Me.btnexactmatch.AddButton(objItem)
      objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
      objItem.m_objItemData = False
      objItem.m_iButton = 2
      objItem.m_szDescription = "OFF"
      If lOption = 2 Then
         objItem.m_bSelected = True
      End If
      Me.btnexactmatch.AddButton(objItem)

      Title = cUsrTxt.Txt("Select Customer")

      lstCustomers.ShowHeaders = True
      ' The first two AddCol arguments are column and line within the row, and the text sets the
      ' width the column is sized for.
      lstCustomers.AddCol(1, 1, "XXXXXXXXXXXXXXXXX", StringAlignment.Near, "Name")

      If m_bShortFormat Then
         lstCustomers.AddCol(2, 1, "XXXXXXXXXXXXX", StringAlignment.Near, "Address1")
         lstCustomers.AddCol(3, 1, "XXXXXXXXXXXXX", StringAlignment.Near, "Address2")
         lstCustomers.AddCol(4, 1, "XXXXXXXXXXXXX", StringAlignment.Near, "Address3")
         lstCustomers.AddCol(5, 1, "XXXXXXXXXXXXX", StringAlignment.Near, "Address4")
         lstCustomers.AddCol(6, 1, "XXXXXXXX", StringAlignment.Near, "PostCode")
         lstCustomers.AddCol(7, 1, "XXXXXXXXXXXX", StringAlignment.Near, "Telephone")
         lstCustomers.ItemPadding = 16
      Else
         lstCustomers.AddCol(2, 1, "XXXXXXXXXXXXXXX", StringAlignment.Near, "Address1")
         lstCustomers.AddCol(2, 2, "XXXXXXXXXXXXXXX", StringAlignment.Near, "Address2")
         lstCustomers.AddCol(2, 3, "XXXXXXXXXXXXXXX", StringAlignment.Near, "Address3")
         lstCustomers.AddCol(2, 4, "XXXXXXXXXXXXXXX", StringAlignment.Near, "Address4")
         lstCustomers.AddCol(2, 5, "XXXXXXXX", StringAlignment.Near, "PostCode")
         lstCustomers.AddCol(3, 1, "XXXXXXXXXXXX", StringAlignment.Near, "Telephone")
         lstCustomers.AddCol(3, 2, "XXXXXXXXXXXX", StringAlignment.Near, "Telephone")
         ' The card-number column is only created for PMS card searches, matching OnSelectItem,
         ' which only fetches cards for that search type.
         If m_eSearchType = eCustomerSearchType.ePMS_CardInfo Then
            lstCustomers.AddCol(4, 1, "1234123412341234", StringAlignment.Near, "CardNo")
         End If
         lstCustomers.AddCol(5, 1, "someaddress@somdomain.co.uk", StringAlignment.Near, "EMail")
         lstCustomers.ItemPadding = 10
      End If
      lstCustomers.NoRecordsText = cUsrTxt.Txt("No Records To Display")

      If gblOptions.cThisECR IsNot Nothing Then
         lstCustomers.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eBeepDisabled)
         InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eBeepDisabled)
      End If

      ' The Edit key only appears when the caller asked for it; Add New is only added after the
      ' first search has run.
      If m_bShowEdit Then InputKeyboard1.UserKey2 = cUsrTxt.Txt("Edit")

   End Sub


   ''' <summary>
   ''' Writes the field index and exact-match button in the format the constructor reads back,
   ''' overwriting the file. Nothing is saved if no toggle button is selected. The base close runs
   ''' in every case.
   ''' </summary>
   Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
      Dim objOption As CustomControl.ButtonToggleControl.cButtonToggleItem = Me.btnexactmatch.SelectedItem
      If objOption IsNot Nothing Then
         Dim sWriter As System.IO.StreamWriter
         sWriter = cUtilities.OpenStreamWriter(gblOptions.szAppPath & "LastSearch.txt", False, False)
         If sWriter IsNot Nothing Then
            cUtilities.WriteLine(sWriter, comOption.SelectedIndex & Chr(3) & objOption.m_iButton)
            cUtilities.CloseStreamWriter(sWriter)
         End If
      End If
      MyBase.CloseForm(objResult)

   End Sub

   ''' <summary>
   ''' Fills the search-field combo from the service for this search type and sizes the form to the
   ''' owning form. It returns True only when at least one field came back. szErr is filled only
   ''' when the service returned Nothing, so an empty field list gives False with an empty message.
   ''' </summary>
   Public Function Init(ByVal objBase As frmBase, ByRef szErr As String) As Boolean
      Dim bOK As Boolean
      Dim objReq As cPosLinkLoyaltyRequests
      Dim objOption As Loyalty.SearchOptions
      Dim objItem As CustomControl.ComboBoxExItem
      Dim arrOptions() As Loyalty.SearchOptions

      szErr = String.Empty
      objReq = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
      bOK = False
      ' Create the Search items
      arrOptions = objReq.GetSearchFields(m_eSearchType)
      If arrOptions IsNot Nothing Then
         If arrOptions.Length > 0 Then
            For Each objOption In arrOptions
               objItem = New CustomControl.ComboBoxExItem
               objItem.SetItem(1, objOption.m_szSearchVal)
               ' The whole SearchOptions is kept on the combo item so btnSearch_Click can copy its
               ' field name, decimal places and format.
               objItem.ItemData = objOption
               comOption.Items.Add(objItem)
            Next
            If comOption.Items.Count > 0 Then
               ' The saved index is applied when the list holds it. -1, or an index saved from a
               ' longer list, selects the first field.
               If m_lComboIndex > -1 AndAlso m_lComboIndex < comOption.Items.Count Then
                  comOption.SelectedIndex = m_lComboIndex
               Else
                  comOption.SelectedIndex = 0
               End If
            End If
            If objBase IsNot Nothing Then
               ' Sizes the popup just inside the owning form, 10 pixels narrower and 80 shorter.
               Me.Width = objBase.Width - 10
               Me.Height = objBase.Height - 80
            End If
            bOK = True
         End If
      Else
         szErr = objReq.LastException
      End If
      ' The request object is disposed on both the success and the failure path before returning.
      objReq.Dispose()
      objReq = Nothing

      Return bOK
   End Function

   ''' <summary>
   ''' Cancel from the list clears any earlier selection so the caller does not see a stale
   ''' customer.
   ''' </summary>
   Private Sub lstGuests_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnCancelPressed
      m_SelectedItem = Nothing
      CloseForm(System.Windows.Forms.DialogResult.Cancel)
   End Sub

   Private Sub lstCustomers_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnItemDoubleClicked
      OnSelectItem(e.Item)
   End Sub

   ''' <summary>
   ''' OK with no highlighted row is treated as a request to search with the current value.
   ''' </summary>
   Private Sub lstGuests_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstCustomers.OnOkPressed
      If e.Item IsNot Nothing Then
         OnSelectItem(e.Item)
      Else
         btnSearch_Click(Nothing, Nothing)
      End If
   End Sub

   ''' <summary>
   ''' Stores the row and closes with OK. For PMS card searches it first asks the service for the
   ''' customer's cards and diet rules and adds them to the row's cCustomerInfo, so the caller
   ''' receives one enriched object.
   ''' </summary>
   Private Sub OnSelectItem(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
      Dim objCustomer As cCustomerInfo
      If objItem IsNot Nothing Then

         m_SelectedItem = objItem
         ' Get the Card No if required
         objCustomer = m_SelectedItem.ItemData
         If objCustomer IsNot Nothing Then
            If m_eSearchType = eCustomerSearchType.ePMS_CardInfo Then
               Dim objReq As cPosLinkLoyaltyRequests
               objReq = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
               Dim objResult As cPosLinkLoyaltyRequests.GetCardsResult
               ' The True argument and the ECR business date are passed straight to the service;
               ' the result can carry both cards and diet requirements.
               objResult = objReq.PosLinkGetCustomerCards(objCustomer.m_lCustomerNo, True, gblOptions.cThisECR.BusinessDate, eNumSchemeType.ePMS)
               objReq.Dispose()
               If objResult IsNot Nothing Then
                  ' A card number is copied only when exactly one card came back; with none or
                  ' several, CardNo keeps the value from the search row.
                  If objResult.Cards IsNot Nothing AndAlso objResult.Cards.Count = 1 AndAlso objResult.Cards(0) IsNot Nothing Then
                     objCustomer.CardNo = objResult.Cards(0).CardNo
                  End If
                  If objResult.DietRequirements IsNot Nothing AndAlso objResult.DietRequirements.Count > 0 Then
                     Dim lLoop As Integer
                     ' The diet array is resized to match the returned count, so earlier entries
                     ' are discarded. A Nothing entry still gets an empty record, which keeps the
                     ' indexes in line with the service list.
                     ReDim objCustomer.m_arrDietReq(objResult.DietRequirements.Count - 1)
                     For lLoop = 0 To objResult.DietRequirements.Count - 1
                        objCustomer.m_arrDietReq(lLoop) = New cCustomerInfo.cDietRequirementsRec
                        If objResult.DietRequirements(lLoop) IsNot Nothing Then
                           objCustomer.m_arrDietReq(lLoop).m_lOffset = objResult.DietRequirements(lLoop).Offset
                           objCustomer.m_arrDietReq(lLoop).m_eRule = objResult.DietRequirements(lLoop).DietRule
                        End If
                     Next
                  End If
               End If
            End If
         End If
         CloseForm(System.Windows.Forms.DialogResult.OK)
      End If
   End Sub

   ''' <summary>
   ''' Runs one search on the selected field and rebuilds the list. It is reached from Enter on the
   ''' text box, the keyboard Enter key, OK with no row, and any exact-match toggle change. If no
   ''' field is selected nothing is searched, but the Add New key is still set up.
   ''' </summary>
   Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim objItem As CustomControl.ComboBoxExItem
      Dim arrOptions() As Loyalty.SearchOptions = Nothing
      Dim objSearchResult As Loyalty.CustomerSearchResult
      Dim objOptions As Loyalty.SearchOptions
      Dim objReq As cPosLinkLoyaltyRequests
      Dim objNewItem As CustomControl.RoundedListview.RoundedListViewItem
      Dim bAddNew As Boolean = False
      Dim bExact As Boolean = False

      Dim objOption As CustomControl.ButtonToggleControl.cButtonToggleItem = Me.btnexactmatch.SelectedItem
      If objOption IsNot Nothing Then
         ' Button 1 is the ON item built in the constructor, so exact is False when OFF or nothing
         ' is selected.
         If objOption.m_iButton = 1 Then bExact = True
      End If
      objItem = comOption.SelectedItem
      If objItem IsNot Nothing Then
         objOptions = objItem.ItemData
         If objOptions IsNot Nothing Then
            ' The service takes an array of conditions, but only one is ever sent: the chosen
            ' field's metadata with the typed text as the value.
            ReDim arrOptions(0)
            arrOptions(0) = New Loyalty.SearchOptions
            arrOptions(0).m_szFieldName = objOptions.m_szFieldName
            arrOptions(0).m_iDP = objOptions.m_iDP
            arrOptions(0).m_eFormat = objOptions.m_eFormat
            arrOptions(0).m_szSearchVal = txtValue.Text
            m_objSearchInfo = arrOptions(0)

            ShowWaitCursor(True)
            objReq = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            ' The two zeros and the global search flag are passed through unchanged; exact decides
            ' whether the value must match in full.
            objSearchResult = objReq.CustomerSearch(arrOptions, m_eSearchType, 0, 0, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eSearch), bExact)
            objReq.Dispose()
            ShowWaitCursor(False)


            ' The list is cleared before the result is checked, so a failed search leaves it empty
            ' rather than showing the previous results.
            lstCustomers.ClearItems()
            If objSearchResult IsNot Nothing Then

               If objSearchResult.m_arrRecords IsNot Nothing Then
                  Dim objCustomer As cCustomerInfo
                  Dim szName As String
                  For Each objResult As Loyalty.CustomerSearchRec In objSearchResult.m_arrRecords
                     objNewItem = New CustomControl.RoundedListview.RoundedListViewItem
                     ' The display name joins title, forename and surname with single spaces and
                     ' skips empty parts, e.g. "Mr", "", "Smith" gives "Mr Smith".
                     szName = objResult.m_szTitle
                     If objResult.m_szForename.Length > 0 Then
                        If szName.Length > 0 Then szName &= " "
                        szName &= objResult.m_szForename
                     End If
                     If objResult.m_szSurname.Length > 0 Then
                        If szName.Length > 0 Then szName &= " "
                        szName &= objResult.m_szSurname
                     End If
                     ' With no name parts, the card number is shown instead, e.g. "Card: "
                     ' followed by the number.
                     If szName.Length = 0 AndAlso objResult.m_szCardNo IsNot Nothing AndAlso objResult.m_szCardNo.Length > 0 Then
                        szName = "Card: " & objResult.m_szCardNo
                     End If
                     ' A record with neither a name nor a card number is left out of the list.
                     If szName.Length > 0 Then
                        objNewItem.SetItem(1, 1, szName)
                        If m_bShortFormat Then
                           objNewItem.SetItem(2, 1, FormatAddress1(objResult))
                           objNewItem.SetItem(3, 1, objResult.m_szAddress2)
                           objNewItem.SetItem(4, 1, objResult.m_szAddress3)
                           objNewItem.SetItem(5, 1, objResult.m_szAddress4)
                           objNewItem.SetItem(6, 1, objResult.m_szPostCode)
                           objNewItem.SetItem(7, 1, objResult.m_szTelephoneNo)
                        Else
                           objNewItem.SetItem(2, 1, FormatAddress1(objResult))
                           objNewItem.SetItem(2, 2, objResult.m_szAddress2)
                           objNewItem.SetItem(2, 3, objResult.m_szAddress3)
                           objNewItem.SetItem(2, 4, objResult.m_szAddress4)
                           objNewItem.SetItem(2, 5, objResult.m_szPostCode)
                           objNewItem.SetItem(3, 1, objResult.m_szTelephoneNo)
                           objNewItem.SetItem(3, 2, objResult.m_szMobileNo)
                           ' In the long layout the card number is set on every row, although
                           ' column 4 only exists for PMS card searches.
                           objNewItem.SetItem(4, 1, objResult.m_szCardNo)
                           objNewItem.SetItem(5, 1, objResult.m_szEmail)
                        End If
                        ' The fields are copied into a cCustomerInfo so that callers and
                        ' OnSelectItem work with the EPOS customer type, not the web service
                        ' record.
                        objCustomer = New cCustomerInfo
                        objCustomer.m_lCustomerNo = objResult.m_lCustomerNo
                        objCustomer.m_szCompanyName = objResult.m_szCompanyName
                        objCustomer.m_szAddress1 = objResult.m_szAddress1
                        objCustomer.m_szAddress2 = objResult.m_szAddress2
                        objCustomer.m_szAddress3 = objResult.m_szAddress3
                        objCustomer.m_szAddress4 = objResult.m_szAddress4
                        objCustomer.m_szPostCode = objResult.m_szPostCode
                        objCustomer.m_szTitle = objResult.m_szTitle
                        objCustomer.m_szFirstName = objResult.m_szForename
                        objCustomer.m_szLastName = objResult.m_szSurname
                        objCustomer.m_szPhone = objResult.m_szTelephoneNo
                        objCustomer.m_szMobile = objResult.m_szMobileNo
                        objCustomer.m_szFax = objResult.m_szFax
                        objCustomer.m_szEmail = objResult.m_szEmail
                        objCustomer.m_dtDOB = objResult.m_dtDateOfBirth
                        objCustomer.BuildingName = objResult.m_szBuildingName
                        objCustomer.CardNo = objResult.m_szCardNo
                        objNewItem.ItemData = objCustomer
                        lstCustomers.AddItem(objNewItem)
                     End If
                  Next

               ElseIf objSearchResult.m_eErrorCode = Loyalty.eNumErrorStatus.NoError Then
                  Dim objMsgBox As frmMsgBox = New frmMsgBox("Error", "No Records Found For " & objOptions.m_szFieldName & " = " & arrOptions(0).m_szSearchVal)
                  If m_bShowAddNew Then
                     objMsgBox.ButtonText(1, "OK")
                     objMsgBox.ButtonText(2, "Add New")
                  Else
                     objMsgBox.initOK()
                  End If
                  ' Left alone for 30 seconds, the prompt picks button 1 (OK), so Add New is never
                  ' chosen by the timeout.
                  objMsgBox.SetAutoCloseTimeOut(30, eButtonSelected.eButton1)
                  objMsgBox.ShowDialog()
                  If objMsgBox.ButtonSelected = eButtonSelected.eButton2 Then
                     bAddNew = True
                  End If
                  objMsgBox.Dispose()
                  objMsgBox = Nothing
               End If

            End If
            lstCustomers.SafeInvalidate()
         End If

      End If
      If m_bShowAddNew Then InputKeyboard1.UserKey1 = cUsrTxt.Txt("Add New")
      ' Add New is started after the prompt has been disposed, closing this form with eAddNew.
      If bAddNew = True Then frmLoyaltyCustomerSearch_OnAddNewPressed(Nothing, Nothing)
   End Sub
   Private Function FormatAddress1(ByVal objRec As Loyalty.CustomerSearchRec) As String
      Dim szText As String = String.Empty
      If objRec.m_szBuildingName IsNot Nothing Then
         szText = objRec.m_szBuildingName
      End If
      If szText.Length > 0 Then
         szText &= " " & objRec.m_szAddress1
      Else
         szText = objRec.m_szAddress1
      End If
      Return szText
   End Function

   Private Sub frmLoyaltyCustomerSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      txtValue.Focus()
   End Sub

#Region "Add New"

   ''' <summary>
   ''' Add New from the base form and from the no-records prompt both close with OK and eAddNew, so
   ''' the caller must check EditMode before reading SelectedItem.
   ''' </summary>
   Private Sub frmLoyaltyCustomerSearch_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
      m_eEditMode = eEditMode.eAddNew
      CloseForm(System.Windows.Forms.DialogResult.OK)
   End Sub

#End Region

#Region "Kbrds"

   Private Sub txtValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtValue.KeyPress
      ' Chr(13) is Enter, so pressing Enter in the value box runs the search.
      If e.KeyChar = Chr(13) Then
         btnSearch_Click(Nothing, Nothing)
      End If
   End Sub

   ''' <summary>
   ''' Focus goes back to the value box after a field change so the user can type at once.
   ''' </summary>
   Private Sub comOption_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comOption.SelectedValueChanged
      txtValue.Focus()
   End Sub

   Private Sub frmLoyaltyCustomerSearch_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
      txtValue.Focus()
   End Sub

   Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
      If e.ButtonKey.IsUserKey Then
         ' Both the English text and the translated text are compared without case, so the key
         ' works whatever language set up its label.
         If e.ButtonKey.m_szKeyText.ToLower = "add new" OrElse e.ButtonKey.m_szKeyText.ToLower = cUsrTxt.Txt("Add New").ToLower Then
            m_eEditMode = eEditMode.eAddNew
            CloseForm(System.Windows.Forms.DialogResult.OK)
         End If
         If e.ButtonKey.m_szKeyText.ToLower = "edit" OrElse e.ButtonKey.m_szKeyText.ToLower = cUsrTxt.Txt("Edit").ToLower Then
            ' Edit needs a highlighted row; with none, an error box is shown and the form stays
            ' open.
            If lstCustomers.SelectedItem Is Nothing Then
               Dim Frm As frmMsgBox = New frmMsgBox("Error", "No Customer Selected")
               Frm.initOK()
               Frm.ShowDialog()
               Frm.Dispose()
            Else
               ' The highlighted row is taken here because Edit does not go through OnSelectItem,
               ' so PMS card details are not fetched for it.
               m_SelectedItem = lstCustomers.SelectedItem
               m_eEditMode = eEditMode.eEdit
               CloseForm(System.Windows.Forms.DialogResult.OK)
            End If
         End If
      End If
   End Sub

   Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
      btnSearch_Click(Nothing, Nothing)
   End Sub

   ''' <summary>
   ''' Changing the exact-match setting runs the search again straight away with the current field
   ''' and value.
   ''' </summary>
   Private Sub btnexactmatch_OnButtonSelect(ByVal sender As Object, ByVal e As CustomControl.ButtonToggleControl.ButtonToggleEventArgs) Handles btnexactmatch.OnButtonSelect
      btnSearch_Click(Nothing, Nothing)
   End Sub
#End Region

End Class
