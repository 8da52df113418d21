' A two-stage picker where the user first chooses a sales group, then a PLU from that group. The
' chosen PLU number is returned through SelectedPlu with an OK result. The SelectMode setter
' rebuilds the single list view for the current stage, reading SalesGroup, SearchByPluNumber and
' the constructor's price level. OnSelect moves to the next stage or finishes, and OnCancel steps
' back from PLUs to groups or closes. The form's OK and Cancel, the list's own OK, Cancel and
' double-click, and the keyboard's Enter and user key all lead into these two methods.
Imports EposDatabase

Public Class frmPLUSearch
    Private m_iSalesGroup As Integer = 0
    Private m_bSalesGroupOnly As Boolean = False
    ''' <summary>
    ''' Decides how the PLU list is built and whether its search uses column 1 (when true) or column
    ''' 2.
    ''' </summary>
    Private m_bSearchByPluNumber As Boolean = False
    Private m_iCurrentPriceLevel As Integer = 0
    Public Enum eSelectMode
        eSalesGroup
        ePlu
    End Enum

    Private m_eSelectMode As eSelectMode = eSelectMode.eSalesGroup
    ''' <summary>
    ''' Reset to 0 each time the picker drops back to the group stage, so a confirmed pick is the
    ''' only way it ends non-zero.
    ''' </summary>
    Private m_lPluSelected As Long = 0

    Public Property SearchByPluNumber() As Boolean
        Get
            Return m_bSearchByPluNumber
        End Get
        Set(ByVal Value As Boolean)
            m_bSearchByPluNumber = Value
        End Set
    End Property
    ReadOnly Property SelectedPlu() As Long
        Get
            Return m_lPluSelected
        End Get
    End Property

    Public Property SalesGroupOnly() As Boolean
        Get
            Return m_bSalesGroupOnly
        End Get
        Set(ByVal Value As Boolean)
            m_bSalesGroupOnly = Value
        End Set
    End Property

    Private Sub frmPLUSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs when the form is first shown, so this clears the user key even if an earlier
        ' SelectMode assignment had labelled it.
        InputKeyboard1.UserKey1 = ""
    End Sub
    Public Property SelectMode() As eSelectMode
        Get
            Return m_eSelectMode
        End Get
        Set(ByVal value As eSelectMode)
            m_eSelectMode = value
            ' The field initializer does not run this setter, and each assignment rebuilds the
            ' list view for the chosen stage.
            Select Case m_eSelectMode
                Case eSelectMode.eSalesGroup
                    Dim oSalesGroups As New cSalesGroups
                    RoundedListview1.SearchCol = 2
                    ' The group stage adds an extra <ALL GROUPS> entry and searches column 2.
                    oSalesGroups.InitListView(RoundedListview1, cUsrTxt.Txt("<ALL GROUPS>"), False)
                    InputKeyboard1.UserKey1 = ""
                Case eSelectMode.ePlu
                    Dim oPlu As New cPlu
                    ' Lists the PLUs of m_iSalesGroup at the price level given to the constructor,
                    ' so SalesGroup must already hold the chosen group.
                    oPlu.InitListView(RoundedListview1, m_iSalesGroup, m_bSearchByPluNumber, True, m_iCurrentPriceLevel)
                    ' ESC labels the keyboard's user key, which InputKeyboard1_OnButton handles by
                    ' going back to the group stage.
                    InputKeyboard1.UserKey1 = "ESC"
                    If m_bSearchByPluNumber = True Then
                        RoundedListview1.SearchCol = 1

                    Else
                        RoundedListview1.SearchCol = 2
                    End If
            End Select


        End Set
    End Property
    Public Property SalesGroup() As Integer
        Get
            Return m_iSalesGroup
        End Get
        Set(ByVal value As Integer)
            m_iSalesGroup = value
        End Set
    End Property

    Private Sub OnCancel()

        ' In the PLU stage, cancel first returns to the group list, and the form then closes only
        ' when SalesGroupOnly is set. From the group stage it always closes with Cancel.
        If m_eSelectMode = eSelectMode.ePlu Then
            m_lPluSelected = 0
            SelectMode = eSelectMode.eSalesGroup
            If m_bSalesGroupOnly = True Then
                CloseForm(Windows.Forms.DialogResult.Cancel)
            End If
        Else
            CloseForm(Windows.Forms.DialogResult.Cancel)
        End If
    End Sub
    Private Sub frmPLUSearch_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmPLUSearch_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub
    Private Sub OnSelect()
        Dim oLvi As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem()
        ' With no item selected, nothing happens and the stage is unchanged.
        If oLvi Is Nothing = False Then
            Select Case m_eSelectMode
                Case eSelectMode.eSalesGroup
                    ' ItemData holds the group id here, and it must be stored before SelectMode
                    ' changes because the setter reads it to load the PLUs.
                    SalesGroup = CInt(oLvi.ItemData)
                    SelectMode = eSelectMode.ePlu
                Case eSelectMode.ePlu
                    ' In the PLU stage ItemData holds the PLU number that SelectedPlu returns.
                    m_lPluSelected = CLng(oLvi.ItemData)
                    CloseForm(Windows.Forms.DialogResult.OK)

            End Select
        End If
    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        Dim oKey As CustomControl.OnScreenKeyboard.sKeyDef = e.ButtonKey
        ' Only user-defined key 1 is handled, and only in the PLU stage, where it goes back to the
        ' groups without closing the form.
        If oKey.m_eKeyType = CustomControl.OnScreenKeyboard.eKeyTypes.eUserDefined1 Then
            Select Case m_eSelectMode
                Case eSelectMode.ePlu
                    m_lPluSelected = 0
                    SelectMode = eSelectMode.eSalesGroup
            End Select

        End If
    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnSelect()
    End Sub
    Public Sub New(ByVal iCurrentPriceLevel As Integer)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Me.Title = cUsrTxt.Txt("Plu Search")
        m_iCurrentPriceLevel = iCurrentPriceLevel
        ' Keyboard input is directed at the list view, whose search column the SelectMode setter
        ' picks.
        InputKeyboard1.FocusControl = RoundedListview1
        ' Beep settings are copied only when a current register record exists; otherwise the
        ' controls keep their defaults.
        If gblOptions.cThisECR Is Nothing = False Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableButtonBeeps)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableButtonBeeps)
        End If

        RoundedListview1.ItemPadding = 10
        RoundedListview1.UseFilteredSearch = True

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

End Class
