' Collects the contact details and the date taken for a ledger entry for one customer, and hands
' them back through ReturnData. The constructor stores the customer and prefills the contact boxes
' from it. On load the form reads the customer's location rows in WrbdDates where Complete is 0,
' takes the latest BusDate, and fills comDateTaken with seven consecutive days starting from it.
' The Control row with SeqType WEEKSTART decides whether those days run forward or backward. OK,
' Enter and list actions go through OnSelect and close with OK, while cancel actions close with
' Cancel.
Imports EposDatabase

Public Class frmEnterLedgerDetails
    ''' <summary>
    ''' Holds the values returned to the caller; the date properties treat any stored year of 1900
    ''' or earlier, including an unassigned Date, as unset.
    ''' </summary>
    Public Class cLedgerDetails
        Public m_dtPartyDate As Date
        Public m_dtEntryDate As Date
        ''' <summary>
        ''' Starts at -1, and this form never assigns it.
        ''' </summary>
        Public m_lLedgerID As Long = -1
        Private m_dtDateTaken As Date
        Public m_szContactName As String
        Public m_szContactFax As String
        Public m_szContactPhone As String
        Public m_szContactEmail As String
        Public m_szCreditCardNo As String
        Public m_szExpireDate As String
        Public m_szStartDate As String
        Public m_iIssueNo As Integer

        Private m_dtWCDate As Date

        ''' <summary>
        ''' When unset, walks back one day at a time from now to the nearest Monday, keeping the
        ''' current time of day; on a Wednesday it steps back two days, and on a Monday it returns
        ''' today.
        ''' </summary>
        Public Property WCDate() As Date
            Get
                If m_dtWCDate.Year > 1900 Then
                    Return m_dtWCDate
                Else
                    Dim dtDate As Date = Date.Now()

                    Do Until dtDate.DayOfWeek = DayOfWeek.Monday
                        dtDate = dtDate.AddDays(-1)
                    Loop

                    Return dtDate
                End If
            End Get
            Set(ByVal value As Date)
                m_dtWCDate = value
            End Set
        End Property

        ''' <summary>
        ''' When unset, returns the current date and time rather than the stored value.
        ''' </summary>
        Public Property DateTaken() As Date
            Get
                If m_dtDateTaken.Year > 1900 Then
                    Return m_dtDateTaken
                Else
                    Return Date.Now()
                End If
            End Get
            Set(ByVal value As Date)
                m_dtDateTaken = value
            End Set
        End Property

        Public m_lCustomerNo As Long
        Public m_lBillRef As Long
        Public m_dBalance As Double
        Public m_dPaid As Double
    End Class

    

    Private m_objCustomer As cCustomerInfo = Nothing
    Private m_objReturnData As cLedgerDetails = New cLedgerDetails

    ''' <summary>
    ''' Runs the same location query as the load handler and returns True as soon as any incomplete
    ''' row has a BusDate later than 1 January 1900, so no rows gives False.
    ''' </summary>
    Public Function HasOpenBusWeek() As Boolean
        Dim blnAns As Boolean = False

        Dim szTemp As Date = (New DateTime(1900, 1, 1))

        Dim objBusWeeks As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, _
                                                      cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, _
                                                      cGlobalOptions.GetOption.m_szStockLinkDataBasePass, _
                                                      cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, _
                                                      False)
        ' Doubling single quotes keeps a location name such as O'Neill inside the SQL string
        ' literal.
        If objBusWeeks.Open("Select * From WrbdDates Where Location = '" & Replace(m_objCustomer.m_szLocation, "'", "''") & "' AND Complete = 0") = True Then
            While objBusWeeks.EOF = False
                If CDate(objBusWeeks.Fields("BusDate")) > szTemp Then
                    blnAns = True
                End If
                objBusWeeks.MoveNext()
            End While
        End If
        objBusWeeks.Close()

        Return blnAns
    End Function

    Private Sub frmCustomerSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts at 1 January 1900 so that any real BusDate replaces it; if no rows match, this
        ' value is kept.
        Dim szTemp As Date = (New DateTime(1900, 1, 1))
        Dim objBusWeeks As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, _
                                                      cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, _
                                                      cGlobalOptions.GetOption.m_szStockLinkDataBasePass, _
                                                      cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, _
                                                      True)
        If objBusWeeks.Open("Select * From WrbdDates Where Location = '" & Replace(m_objCustomer.m_szLocation, "'", "''") & "' AND Complete = 0") = True Then
            While objBusWeeks.EOF = False

                ' Keeps the latest BusDate across all matching rows, whatever order they are
                ' returned in.
                If CDate(objBusWeeks.Fields("BusDate")) > szTemp Then
                    szTemp = CDate(objBusWeeks.Fields("BusDate"))
                End If

                objBusWeeks.MoveNext()
            End While
        End If
        objBusWeeks.Close()

        Dim blnUseFutureWeeks As Boolean = False

        Dim objControl As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, _
                                           cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, _
                                           cGlobalOptions.GetOption.m_szStockLinkDataBasePass, _
                                           cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, _
                                           False)
        ' A NextNo above zero makes the list run forward from the latest business date; a missing
        ' row or a zero value makes it run backward.
        If objControl.Open("Select * From Control Where SeqType='WEEKSTART'") = True AndAlso objControl.EOF = False Then
            If cUtilities.ObjectToLong(objControl.Fields("NextNo")) > 0 Then
                blnUseFutureWeeks = True
            End If
        End If
        objControl.Close()

        ' With no matching rows this stores 1 January 1900, which the WCDate getter treats as
        ' unset, so callers then get the current week's Monday.
        m_objReturnData.WCDate = szTemp

        ' If the latest BusDate is a Monday, the forward branch lists Monday through Sunday, and
        ' the backward branch lists that Monday down to the Tuesday before it.
        If blnUseFutureWeeks = True Then
            For iDay As Integer = 1 To 7
                Dim objItem As New CustomControl.ComboBoxExItem
                objItem.SetItem(1, cUtilities.FormatDateString(szTemp, False, "/"))
                ' ItemData carries the Date itself, which OnSelect reads back, so the display
                ' format never has to be parsed.
                objItem.ItemData = szTemp
                comDateTaken.Items.Add(objItem)

                szTemp = szTemp.AddDays(1)
            Next
        Else
            For iDay As Integer = 7 To 1 Step -1
                Dim objItem As New CustomControl.ComboBoxExItem
                objItem.SetItem(1, cUtilities.FormatDateString(szTemp, False, "/"))
                objItem.ItemData = szTemp
                comDateTaken.Items.Add(objItem)

                szTemp = szTemp.AddDays(-1)
            Next
        End If

        ' Both branches add exactly seven items, so the first one, the latest business date, is
        ' always preselected.
        If comDateTaken.Items.Count > 0 Then
            comDateTaken.SelectedIndex = 0
        End If
    End Sub

    Private Sub OnCancel()
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmCustomerSearch_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    Public ReadOnly Property ReturnData() As cLedgerDetails
        Get
            Return m_objReturnData
        End Get
    End Property

    Private Sub OnSelect()
        ' Converts the Date that the load handler stored in the selected item's ItemData.
        m_objReturnData.DateTaken = CDate(comDateTaken.SelectedItemData)

        ' The form has no card inputs, so the issue number and card fields are cleared instead of
        ' keeping any earlier values.
        m_objReturnData.m_iIssueNo = 0
        m_objReturnData.m_szContactEmail = txtEmail.Text
        m_objReturnData.m_szContactFax = txtFax.Text
        m_objReturnData.m_szContactName = txtContactName.Text
        m_objReturnData.m_szContactPhone = txtPhone.Text
        m_objReturnData.m_szCreditCardNo = String.Empty
        m_objReturnData.m_szExpireDate = String.Empty
        m_objReturnData.m_szStartDate = String.Empty

        CloseForm(DialogResult.OK)
    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(ByVal szText As String, ByVal bFromOKButton As Boolean)
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed()
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        OnSelect()
    End Sub

    ''' <summary>
    ''' The customer must be supplied here because the load handler and HasOpenBusWeek both read its
    ''' location.
    ''' </summary>
    Public Sub New(ByVal objCustomer As cCustomerInfo)
        MyBase.New()

        InitializeComponent()

        m_objCustomer = objCustomer

        ' These prefilled values go back unchanged unless the user edits them before OnSelect
        ' copies them.
        txtContactName.Text = objCustomer.FormattedName
        txtEmail.Text = objCustomer.m_szEmail
        txtFax.Text = objCustomer.m_szFax
        txtPhone.Text = objCustomer.m_szPhone

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        OnSelect()
    End Sub

End Class
