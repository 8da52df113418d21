' A dialog that gathers deposit booking details for one customer. The constructor fills the
' contact fields from the customer. The Load handler then reads the newest incomplete business
' date for the customer's location and a week-start flag from the stock database, and uses them to
' list seven candidate dates. Every confirm path (OK, keyboard enter, list double-click or OK)
' runs OnSelect, which copies the inputs into a cDepositDetails exposed through ReturnData and
' closes with OK. Every cancel path closes with Cancel. The customer must be supplied through the
' constructor before Load, because both queries filter on its location.
Imports CustomControl
Imports EposDatabase
Public Class frmEnterDepositDetails
    Private m_objCustomer As cCustomerInfo
    Private m_objReturnData As New cDepositDetails
    ''' <summary>
    ''' Returns True when at least one incomplete WrbdDates row for the customer's location has a
    ''' BusDate after 1 Jan 1900. It returns False when the query fails or finds no rows, and it
    ''' does not keep the date it found.
    ''' </summary>
    Public Function HasOpenBusWeek() As Boolean
        Dim flgRes As Boolean = False

        Dim dtWeekStart As Date = New Date(1900, 1, 1) 'Only used to make sure the first openDate is taken
        Dim rs As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, False)

        ' Doubling each apostrophe keeps a location such as O'Neil valid inside the quoted
        ' literal, as O''Neil.
        If (rs.Open("Select * From WrbdDates Where Location = '" & Replace(m_objCustomer.m_szLocation, "'", "''") & "' AND Complete = 0")) Then
            Do While Not rs.EOF
                If (CDate(rs.Fields("BusDate")) > dtWeekStart) Then
                    flgRes = True
                End If
                rs.MoveNext()
            Loop


        End If
        ' Close runs whether or not Open succeeded.
        rs.Close()

        Return flgRes
    End Function

    Private Sub frmCustomerSearch_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' The business date is formatted with "/" separators and then parsed back into a Date for
        ' the picker.
        dtPartyDate.Value = CDate(EposDatabase.cUtilities.FormatDateString(gblOptions.cThisECR.BusinessDate, False, "/"))
        GTimePicker1.Time = Now.ToShortTimeString

        Dim strOpenBusWeekDate As Date
        strOpenBusWeekDate = New Date(1900, 1, 1) 'Only used to make sure the first openDate is taken
        Dim blnWeekstart As Boolean = False
        Dim rs As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, False)

        ' The loop keeps the largest BusDate among incomplete rows, so rows for 3 Mar and 10 Mar
        ' leave 10 Mar.
        If (rs.Open("Select * From WrbdDates Where Location = '" & Replace(m_objCustomer.m_szLocation, "'", "''") & "' AND Complete = 0")) Then
            Do While Not rs.EOF
                If (CDate(rs.Fields("BusDate")) > strOpenBusWeekDate) Then
                    strOpenBusWeekDate = CDate(rs.Fields("BusDate"))
                End If
                rs.MoveNext()
            Loop


        End If
        rs.Close()


        rs = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, False)

        ' The flag is set only when the first WEEKSTART row has a NextNo above zero. A missing row
        ' or a failed open leaves it False.
        If (rs.Open("Select * From Control Where SeqType='WEEKSTART'")) Then
            If rs.EOF = False Then
                If (cUtilities.ObjectToLong(rs.Fields("NextNo")) > 0) Then
                    blnWeekstart = True
                End If
            End If
        End If
        rs.Close()
        ' The date is stored even when it is still the 1900 sentinel, in which case the WCDate
        ' getter substitutes the Monday of the current week.
        m_objReturnData.WCDate = strOpenBusWeekDate
        ' A year of 1900 means no open date was found, so the list stays empty and the OK button
        ' is hidden.
        If strOpenBusWeekDate.Year > 1900 Then 'This is just in case no proper open 

            If blnWeekstart Then 'As if the resturant uses week start options, then you cannot use the replenishmnet manager to get old restock sheets
                ' With week start in use, the list shows the open date and the six days after it,
                ' so 10 Mar gives 10 to 16 Mar.
                For intCount As Integer = 1 To 7
                    Dim objItem As New ComboBoxExItem

                    objItem.SetItem(1, EposDatabase.cUtilities.FormatDateString(strOpenBusWeekDate, False, "/"))
                    objItem.ItemData = strOpenBusWeekDate
                    comDateTaken.Items.Add(objItem)

                    strOpenBusWeekDate = strOpenBusWeekDate.AddDays(1)
                Next
            Else 'Go backwards not to complicate things!
                ' Otherwise the list shows the open date and the six days before it, newest first,
                ' so 10 Mar gives 10, 9 and so on down to 4 Mar. The counter only counts
                ' iterations.
                For intCount As Integer = 7 To 1 Step -1
                    Dim objItem As New ComboBoxExItem

                    objItem.SetItem(1, EposDatabase.cUtilities.FormatDateString(strOpenBusWeekDate, False, "/"))
                    objItem.ItemData = strOpenBusWeekDate
                    comDateTaken.Items.Add(objItem)

                    strOpenBusWeekDate = strOpenBusWeekDate.AddDays(-1)
                Next

            End If
        Else
            Me.WantOKButton = False
        End If



    End Sub

    Private Sub OnCancel()
        CloseForm(DialogResult.Cancel)
    End Sub
    Private Sub frmCustomerSearch_OnCancelPressed(sender As Object, e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(sender As Object, e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub


    Public ReadOnly Property ReturnData As cDepositDetails
        Get
            Return m_objReturnData
        End Get
    End Property

    Private Sub OnSelect()



        ' Each combo item carries its Date in ItemData, which is read back here.
        m_objReturnData.DateTaken = CDate(comDateTaken.SelectedItemData)
        m_objReturnData.m_dtPartyDate = dtPartyDate.Value
        m_objReturnData.m_dtPartyTime = CDate(GTimePicker1.Time)
        ' The card fields are not collected by this form, so they are blanked and the issue number
        ' is zeroed.
        m_objReturnData.m_iIssueNo = 0
        ' Val reads the leading number, so "12 people" gives 12 and an empty box gives 0.
        m_objReturnData.m_iNoInParty = CInt(Val(txtNoInParty.Text))
        m_objReturnData.m_szContactEmail = txtEmail.Text
        m_objReturnData.m_szContactFax = txtFax.Text
        m_objReturnData.m_szContactName = txtContactName.Text
        m_objReturnData.m_szContactPhone = txtPhone.Text
        m_objReturnData.m_szCreditCardNo = String.Empty
        m_objReturnData.m_szExpireDate = String.Empty
        m_objReturnData.m_szStartDate = String.Empty

        CloseForm(DialogResult.OK)
    End Sub


    ''' <summary>
    ''' These handlers have no Handles clause and route keyboard and list events to the same select
    ''' and cancel paths.
    ''' </summary>
    Private Sub InputKeyboard1_OnButtonEnter(ByVal szText As String, ByVal bFromOKButton As Boolean)
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed()
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        OnSelect()
    End Sub

    Public Sub New(ByVal objCustomer As cCustomerInfo)

        ' This call is required by the designer.
        InitializeComponent()

        ' The customer is stored here so that the Load queries can filter on its location.
        m_objCustomer = objCustomer

        ' The party date is set again in Load from the same business date.
        dtPartyDate.Value = CDate(EposDatabase.cUtilities.FormatDateString(gblOptions.cThisECR.BusinessDate, False, "/"))
        txtContactName.Text = objCustomer.FormattedName
        txtEmail.Text = objCustomer.m_szEmail
        txtFax.Text = objCustomer.m_szFax
        txtPhone.Text = objCustomer.m_szPhone
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        OnSelect()
    End Sub

    ''' <summary>
    ''' The trailing comments give the column sizes. Nothing in this class enforces those lengths.
    ''' </summary>
    Public Class cDepositDetails
        Public m_dtPartyDate As Date
        Public m_dtPartyTime As Date
        Public m_iNoInParty As Integer 'smallint
        Private m_dtDateTaken As Date
        Public m_szContactName As String 'varchar(40)
        Public m_szContactFax As String 'varchar(16)
        Public m_szContactPhone As String 'varchar(16)
        Public m_szContactEmail As String 'varchar(80)
        Public m_szCreditCardNo As String 'varchar(30)
        Public m_szExpireDate As String 'varchar(5)
        Public m_szStartDate As String 'varchar(5)
        Public m_iIssueNo As Integer 'tinyint  

        Private m_dtWCDate As Date

        ''' <summary>
        ''' When no date after 1900 is stored, the getter returns the Monday of the current week,
        ''' keeping today's time of day. On a Thursday, for example, it steps back three days.
        ''' </summary>
        Public Property WCDate() As Date
            Get
                If m_dtWCDate.Year > 1900 Then
                    Return m_dtWCDate
                Else
                    Dim dtWeekStart As Date = Date.Now()
                    While dtWeekStart.DayOfWeek <> DayOfWeek.Monday
                        dtWeekStart = dtWeekStart.AddDays(-1)
                    End While
                    Return dtWeekStart
                End If
            End Get
            Set(value As Date)
                m_dtWCDate = value
            End Set
        End Property

        ''' <summary>
        ''' When no date after 1900 is stored, the getter returns the current date and time instead.
        ''' </summary>
        Public Property DateTaken() As Date
            Get
                If m_dtDateTaken.Year > 1900 Then
                    Return m_dtDateTaken
                Else
                    Return Date.Now()
                End If
            End Get
            Set(value As Date)
                m_dtDateTaken = value
            End Set
        End Property
    End Class

End Class
