' Holds the designer half of a pop-up payment form that runs card-terminal transactions and
' reports across several payment integrations. Its fields keep per-transaction state, such as
' amounts, receipt-printed flags, the result object and cancel counters, alongside one connection
' or request object per integration. Most of those objects are declared WithEvents so that their
' handlers bind through Handles clauses. Dispose closes the transaction socket before releasing
' designer components and then the base form. InitializeComponent lays out a keypad, a countdown
' label, a cancel button, a display label and a list view, with the countdown, cancel button and
' display label starting hidden.
Imports EposDatabase
Imports EposDatabase.cGlobalSettings.cHardwareOptions
Imports EposDatabase.cGlobalSettings.cLocalOptions
Imports EposComms.cSocket
Imports System.Xml.XPath.Extensions
Imports System.Net.Sockets
Imports System.Threading
Imports EposWebComms.clsXMLToCSV
Imports CustomControl
Imports System.Web
Imports PosLink.cEposEngine
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports Newtonsoft

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

    ''' <summary>
    ''' The Ocius status and transaction connections use different ports, one apart.
    ''' </summary>
    Public Const OCIUS_STATUS_PORT As Integer = 25001
    Public Const OCIUS_TRANS_PORT As Integer = 25000
    Public Const ILINK_PORT As Integer = 29000
    Public Const DELAY_AFTERLOGON As Integer = 1300
    Public Const PAYSCENCE_PORT As Integer = 10000

    Private m_szTitle As String
    Private m_szPrompt As String
    Private m_yScale As Integer
    ''' <summary>
    ''' One declaration gives three separate Color fields. Color is a structure, so each starts as
    ''' Color.Empty until it is assigned.
    ''' </summary>
    Private m_Colour1, m_Colour2, m_ButtonColour As Color
    Private m_lSeconds As Integer
    Private m_eMainMode As cChipAndPin.enumChipPinMode
    Private m_iEftCashMediaNo As Integer
    Private m_eReportNo As EposDatabase.FunctionFlags.cOciusReport.eOciusReports
    Private m_eZFunctions As eNumZFunctions
    Private m_ePaySenseReports As ePaySenseReports
    Private m_bCustomerReceiptPrinted As Boolean
    Private m_bMerchantReceiptPrinted As Boolean
    Private m_bLogoffAfterSale As Boolean
    Private m_bSuppressEFTCharitableDonation As Boolean
    Private m_bSuppressEFTGratuity As Boolean
    Private m_eEFTType As cEFTDevices.eEFTSystem
    Private m_objWorldPayStatusRec As cWorldPayStatusRec
    Private m_bWorldPayHosted As Boolean
    ''' <summary>
    ''' Created when the form is constructed, so it is not Nothing until code assigns over it.
    ''' </summary>
    Private m_objResult As New cChipPinResult
    Private m_dAmountToProcess As Double
    Private m_szSelectedReturnValue As String
    Private m_eSelectedButtonPrompt As eButtonSelected
    Private m_dCashBackAmount As Decimal
    Private m_dTipsAmount As Decimal
    Private m_objKeyPadResult As KeyPadDialogResult
    Private m_lMediaNo As Long
    Private m_dTax As Double
    Private m_bGotComms As Boolean
    Private m_objTransaction As cTransaction
    Private m_objPort As System.IO.Ports.SerialPort
    Private m_objReportView As ReportView
    Private m_szCurrencySymbol As String
    Private m_szCurrencyCode As String
    Private m_objCurrencyRec As cGlobalSettings.cCurrencySettings
    Private m_objCurrencyObject As cCurrencylist
    Private m_iCancelClickTimes As Integer
    Private m_iNumClicksToCancel As Integer
    Private m_objJournalFontColour As Color
    Private m_objiLinkServer As cBillManager
    Private m_szTransGUID As String
    Private m_AdyenObjResp As cAdyenRequests.cDoTransactionResult
    ''' <summary>
    ''' Unlike the print server below, this socket is not WithEvents, so no Handles clause can bind
    ''' to it and any events must be wired with AddHandler.
    ''' </summary>
    Private m_objPayScenceSocket As EposComms.cSocket
    ''' <summary>
    ''' Declaring these fields WithEvents lets Handles clauses bind to them. Assigning a new object
    ''' to the field moves the handlers to it, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents m_objPayScencePrintServer As EposComms.cSimpleTCPServer
    Private WithEvents m_objPaySenseConnectRequest As cPaymentSenseRequests
    Private WithEvents m_objDojoApiRequest As cDojoApiRequests
    Private WithEvents m_objAdyenRequest As cAdyenRequests
    Private WithEvents m_objAdyenNotifications As cWebSocket
    Private WithEvents m_objWorldPayHost As cWorldPayHosp
    Private WithEvents m_objGuestPay As cGuestPayRequests


    ''' <summary>
    ''' These are the standard ASCII control character codes, kept as Integer rather than Byte or
    ''' Char.
    ''' </summary>
    Private Const ENQ As Integer = &H5
    Private Const ACK As Integer = &H6
    Private Const NAK As Integer = &H15
    Private Const STX As Integer = &H2
    Private Const ETX As Integer = &H3
    Private Const EOT As Integer = &H4

    Private m_bCancelPressed As Boolean
    Private m_bIsRefund As Boolean
    Private m_eLogID As cLog.eLogType

    ''' <summary>
    ''' An AutoResetEvent releases a single waiting thread for each Set and then resets itself. Two
    ''' waiters need two Set calls.
    ''' </summary>
    Private m_objButtonPromptWait As Threading.AutoResetEvent

    ''' <summary>
    ''' Each cTCP field is WithEvents on its own, so a Handles clause naming one field receives only
    ''' that connection's events even though the fields share a type.
    ''' </summary>
    Private WithEvents m_objOciusStatus As cTCP
    Private WithEvents m_objWorldPayStatus As cTCP
    ''' <summary>
    ''' This socket is not declared WithEvents, unlike the other WorldPay connections. Dispose
    ''' closes it explicitly for that reason.
    ''' </summary>
    Private m_objWorldPayTrans As System.Net.Sockets.Socket
    Private WithEvents m_objWorldPayPrinter As cTCP
    Private WithEvents m_objOciusTransaction As cTCP
    Private m_bNpasTypeSent As Boolean
    Private WithEvents m_objEFTConnectv3Transaction As EposComms.cSimpleTCPClient
    Private WithEvents m_objeServiceTransaction As ceServiceEFT
    Private WithEvents m_objEFTConnectv3TransactionStatus As EposComms.cSimpleTCPServer
    Private WithEvents m_objOciusLogon As cTCP
    Private WithEvents m_objSagemTransaction As cTCP

    Private m_szOciusLastTransStatus As String

    Private m_objButtonReplyStatus As cOciusStatusRec
    Private m_objPrintDoc As cPrintDocument
    Private m_bBeepDisabled As Boolean
    Private m_eButtonTheme As fsButton.Themes

    Private m_iConsecuitiveLogonAttepts As Integer
    Private m_szLastStatusPacket As String
    Private m_bLogonSent As Boolean

    ''' <summary>
    ''' These record objects are created once per form instance, together with the form, not on each
    ''' call that fills them.
    ''' </summary>
    Private m_objOciusTRecord As New cOciusTRecord
    Private m_objEFTInfoRecord As New cOciusEFTRecord
    Private m_objOciusZRecord As New cOciusZRecord
    Private m_objOciusLRecord As New cOciusLoginRecord
    Private m_objWorldPayTRecord As New cWorldPayTRecord
    Private m_objPayScenseRecord As New cPayScenseRecord
    Private m_objWorldPayReport As New cWorldPayReportRecord

    Private m_bResultRecieved As Boolean
    Private m_objDevice As cEFTDeviceRec
    ''' <summary>
    ''' Size and Point are structures, so these start at zero width, height and position until
    ''' assigned.
    ''' </summary>
    Private m_objInitSize As Size
    Private m_objInitLocation As Point

    Private m_objInitKeypadSize As Size
    Private m_objInitKeypadLocation As Point

    ''' <summary>
    ''' Two separate instances of the same type, each WithEvents, so their handlers can be bound to
    ''' each object individually.
    ''' </summary>
    Private WithEvents m_objVerifonePoint As cVerifonePoint
    Private WithEvents m_objVerifonePointSecond As cVerifonePoint
    Private m_eVerifonePointReport As EposDatabase.FunctionFlags.cVerifonePointReport.eReport
    Private m_szAppPath As String

    Private m_objDialogSize As Size
    Private m_objEngine As cEposEngine
    Private m_iThisEcrNo As Integer
    Private m_dtBusDate As Date
    Private m_szLocation As String
    Private m_objGotCardDetails As EposDatabase.cCreditCardDetails
    Private m_bCNP As Boolean
    Private m_bGotTransMessage As Boolean
    Private m_eLastMessage As cOciusStatusRec.eStatusIDs

    Private m_bGotPastPinStage As Boolean

    Private m_bMonitorStatusRunning As Boolean
    Private m_lEFTSeqNo As Long

    Private m_iStatusCount As Long
    Private m_eLastStatus As cOciusStatusRec.eStatusIDs

    ''' <summary>
    ''' Neither field is WithEvents, so events from these objects can only reach the form through
    ''' AddHandler.
    ''' </summary>
    Private m_objGlobalPay As cIngenicoHosp
    Private m_objGlobalPaySession As cIngenicoHosp.cSession

    Private m_bWorldPayStatusConnected As Boolean
    Private m_bWorldPayPrinterConnected As Boolean

    Private m_lLastPerc As Long

    Private m_bKioskMode As Boolean

    Private m_objClerk As cClerkRec
    Private m_objEcr As cECRRec
    Private m_bUnattendedMode As Boolean

    Private m_szLastReceiptXML As String
    ''' <summary>
    ''' Because this is Shared, one lock object serves every instance of this form. Anything
    ''' synchronised on it is serialised across all open payment windows, not just this one.
    ''' </summary>
    Private Shared m_objAdLock As Object = New Object
    ''' <summary>
    ''' Built while the form is constructed and bound to this instance, so each open form calls its
    ''' own SafeShowMsgBox through this delegate.
    ''' </summary>
    Private InvokeShowMsgBox As New DelegateShowMsgBox(AddressOf SafeShowMsgBox)

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' This runs whether or not disposing is True, so the WorldPay transaction socket is closed
        ' even when the form is finalised rather than disposed explicitly. Any exception from
        ' Close is swallowed so that the rest of Dispose and the base class still run.
        If m_objWorldPayTrans IsNot Nothing Then
            Try
                m_objWorldPayTrans.Close()
            Catch ex As Exception

            End Try
            ' Clearing the field means a second call to Dispose skips the close.
            m_objWorldPayTrans = Nothing
        End If
        ' The designer component list is released only on an explicit Dispose. From a finaliser
        ' those objects may already have been collected.
        If disposing AndAlso components IsNot Nothing Then
            ' InitializeComponent here never assigns components, so this branch runs only if other
            ' code has set it.
            components.Dispose()
        End If
        ' The base form is disposed last, after this form's own socket and components have been
        ' released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.KeyPadControl1 = New CustomControl.Keypad
        Me.lblCountdown = New System.Windows.Forms.Label
        Me.btnCancel = New CustomControl.fsButton
        Me.lblDisplay = New System.Windows.Forms.Label
        Me.RoundedListview1 = New CustomControl.RoundedListview
        Me.SuspendLayout()
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.Theme16
        Me.KeyPadControl1.Cols = 3
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.FreeDecimal = False
        Me.KeyPadControl1.Keygap = 2
        Me.KeyPadControl1.Location = New System.Drawing.Point(40, 219)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.Mask = CustomControl.Keypad.eMaskOptions.NumericEntry
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = CType(0, Long)
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 1
        Me.KeyPadControl1.Size = New System.Drawing.Size(329, 60)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 6
        Me.KeyPadControl1.Value = ""
        Me.KeyPadControl1.WantABCText = False
        '
        'lblCountdown
        '
        Me.lblCountdown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCountdown.AutoSize = True
        Me.lblCountdown.BackColor = System.Drawing.Color.Transparent
        Me.lblCountdown.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountdown.ForeColor = System.Drawing.Color.White
        Me.lblCountdown.Location = New System.Drawing.Point(367, 8)
        Me.lblCountdown.Name = "lblCountdown"
        Me.lblCountdown.Size = New System.Drawing.Size(32, 24)
        Me.lblCountdown.TabIndex = 7
        Me.lblCountdown.Text = "10"
        Me.lblCountdown.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblCountdown.Visible = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.Color.Transparent
        Me.btnCancel.ButtonTheme = CustomControl.fsButton.Themes.Theme16
        Me.btnCancel.Location = New System.Drawing.Point(358, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(37, 31)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.btnCancel.Visible = False
        '
        'lblDisplay
        '
        Me.lblDisplay.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblDisplay.BackColor = System.Drawing.Color.Transparent
        Me.lblDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplay.Location = New System.Drawing.Point(73, 132)
        Me.lblDisplay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(260, 37)
        Me.lblDisplay.TabIndex = 9
        Me.lblDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDisplay.Visible = False
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.Theme16
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 2
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 9.75!
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 0
        Me.RoundedListview1.Location = New System.Drawing.Point(40, 38)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowOkCancelKeys = False
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(312, 91)
        Me.RoundedListview1.TabIndex = 10
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = 0
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'frmChipAndPinProcess
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(407, 301)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Controls.Add(Me.lblDisplay)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblCountdown)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Name = "frmChipAndPinProcess"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmMsgBox"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.lblCountdown, 0)
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.Controls.SetChildIndex(Me.lblDisplay, 0)
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Controls declared WithEvents here are bound to Handles clauses elsewhere in the class.
    ''' Renaming one in the designer changes the field these clauses refer to.
    ''' </summary>
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    ''' <summary>
    ''' Created hidden, with placeholder text "10" and AutoSize on, so its width follows any text
    ''' set later. Top-right anchoring keeps it in the corner when the form is resized.
    ''' </summary>
    Friend WithEvents lblCountdown As System.Windows.Forms.Label
    ''' <summary>
    ''' Created hidden at (358,12), 37 by 31. That area overlaps the countdown label at (367,8), and
    ''' both are anchored top-right, so they keep their overlap on resize.
    ''' </summary>
    Friend WithEvents btnCancel As CustomControl.fsButton
    ''' <summary>
    ''' Anchor None keeps this label at its position relative to the form's centre instead of
    ''' stretching. It has a sunken border and starts hidden.
    ''' </summary>
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    ''' <summary>
    ''' Each SetChildIndex(x, 0) in InitializeComponent moves that control to the front. After the
    ''' five calls, the order from front to back is RoundedListview1, lblDisplay, btnCancel,
    ''' lblCountdown, KeyPadControl1, so the cancel button draws over the countdown label.
    ''' </summary>
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview

End Class
