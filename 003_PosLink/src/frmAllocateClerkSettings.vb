''' <summary>
''' A popup that shows one clerk's restrictions in four combo boxes and hands the chosen values back
''' through read-only properties: the terminal the clerk may use, the payment terminal, the POS
''' location and the cash drawer. The constructor sets translated label text and looks the clerk up
''' in the cache. It then fills each combo and, only after that, selects the clerk's stored values.
''' OK and Cancel close the form with the matching dialog result, and the caller reads the
''' properties afterwards. Every combo change calls ResetActivity.
''' </summary>
Public Class frmAllocateClerkSettings

    ''' <summary>
    ''' Stays 0 when the clerk is not found in the cache, so SelectedClerk then reports 0.
    ''' </summary>
    Private m_lSelectedClerk As Long

    Public ReadOnly Property SelectedClerk() As Long
        Get
            Return m_lSelectedClerk
        End Get
    End Property

    Public ReadOnly Property OnlyAllowedOnEcr As Long
        Get
            ' With no item selected this returns 0 instead of converting Nothing; the other
            ' combo-backed properties follow the same pattern.
            If Me.comOnlyAllowedOnEcr.SelectedItemData IsNot Nothing Then
                Return CLng(Me.comOnlyAllowedOnEcr.SelectedItemData)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property PaymentOnlyOnECR As Integer
        Get
            If Me.comPaymentOnlyTerminal.SelectedItemData IsNot Nothing Then
                Return CInt(Me.comPaymentOnlyTerminal.SelectedItemData)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property OnlyAllowedOnPosLocation As Long
        Get
            If Me.comOnlyAllowedOnLocation.SelectedItemData IsNot Nothing Then
                Return CLng(Me.comOnlyAllowedOnLocation.SelectedItemData)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property CashDrawer As EposDatabase.FunctionFlags.cBaseFunctionFlags.ClerkDrawerFlags
        Get
            If Me.comCashDrawer.SelectedItemData IsNot Nothing Then
                ' Casts the item data back to the drawer flag enum, falling back to None when
                ' nothing is selected.
                Return CType(Me.comCashDrawer.SelectedItemData, EposDatabase.FunctionFlags.cBaseFunctionFlags.ClerkDrawerFlags)
            Else
                Return EposDatabase.FunctionFlags.cBaseFunctionFlags.ClerkDrawerFlags.None
            End If
        End Get
    End Property

    ''' <summary>
    ''' Handles the frmPopup OnCancelPressed event.  Cancels and exits the popup.
    ''' </summary>
    ''' <param name="sender">Calling object</param>
    ''' <param name="e">EventArgs</param>
    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ' Clears ReturnString so a cancelled popup carries no result.
        Me.ReturnString = String.Empty
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Me.CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Public Sub New(ByVal lSelectedClerk As Long)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Label2.Text = EposDatabase.cUsrTxt.Txt("Cash Drawer")
        Label16.Text = EposDatabase.cUsrTxt.Txt("Terminal Restriction") & ":"
        Label1.Text = EposDatabase.cUsrTxt.Txt("Clerk") & ":"
        Me.Title = EposDatabase.cUsrTxt.Txt("Allocate Clerk Settings")
        ' If the lookup returns Nothing, the name label stays unchanged and the combos keep
        ' whatever default InitCombo selects.
        Dim oClerk As EposDatabase.cClerkRec = New EposDatabase.cClerk().FindCache(lSelectedClerk)
        If oClerk IsNot Nothing Then
            Me.lblClerkName.Text = oClerk.Description
            m_lSelectedClerk = oClerk.ClerkID
        End If

        Dim ircFile As New EposDatabase.cIRCFile
        ' Both terminal combos are filled from the same source, with "<NO RESTRICTION>" as the
        ' extra entry.
        ircFile.InitCombo(Me.comOnlyAllowedOnEcr, "<NO RESTRICTION>", -1, mainModule.gblOptions.cThisECR)
        ircFile.InitCombo(Me.comPaymentOnlyTerminal, "<NO RESTRICTION>", -1, mainModule.gblOptions.cThisECR)

        Dim Locations As New EposDatabase.cLocations
        Locations.InitCombo(Me.comOnlyAllowedOnLocation, "<NO RESTRICTION>")

        EposDatabase.FunctionFlags.cBaseFunctionFlags.InitClerkDrawerCombo(Me.comCashDrawer)

        ' Initialise clerk settings...
        If oClerk IsNot Nothing Then
            ' These selections must come after every combo has been filled, or the stored values
            ' would have no items to match. Setting them may raise SelectedValueChanged and so
            ' call ResetActivity.
            Me.comOnlyAllowedOnEcr.SelectedItemData = oClerk.OnlyAllowedOnEcr
            Me.comPaymentOnlyTerminal.SelectedItemData = oClerk.PaymentOnlyOnECR
            Me.comCashDrawer.SelectedItemData = oClerk.CashDrawer
            Me.comOnlyAllowedOnLocation.SelectedItemData = oClerk.OnlyAllowedOnPosLocation
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both the terminal and location combos.
    ''' </summary>
    Private Sub comOnlyAllowedOnEcr_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comOnlyAllowedOnEcr.SelectedValueChanged, comOnlyAllowedOnLocation.SelectedValueChanged
        ResetActivity()
    End Sub

    Private Sub comCashDrawer_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comCashDrawer.SelectedValueChanged
        ResetActivity()
    End Sub

    Private Sub comPaymentOnlyTerminal_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comPaymentOnlyTerminal.SelectedValueChanged
        ResetActivity()
    End Sub
End Class
