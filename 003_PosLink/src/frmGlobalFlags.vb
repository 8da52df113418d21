' Declares the controls of a settings form that inherits frmProgramBase: custom input boxes,
' drop-down combo boxes, colour pickers, one custom button, a tab control with one tab page field,
' a group box and many labels. Every control field is declared Friend WithEvents, so code anywhere
' in the assembly can reach it, and handlers elsewhere in the partial class can attach to it
' through Handles clauses. Each field stays Nothing until something assigns it a control, so any
' code that reads these fields must run after that assignment. The designer-generated attribute
' marks the class as owned by the Windows Forms designer.
Imports EposComms.eposComms
Imports EposDatabase.cDatabase
Imports EposDatabase.modDatabase
Imports EposDatabase.modIntegers
Imports EposDatabase.modStrings
Imports System.IO.Ports

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmGlobalFlags
    Inherits frmProgramBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Fields of type CustomControl.InputBox are the form's free-text entries. Because they are
    ''' WithEvents, assigning a new InputBox to the field moves any Handles-bound handlers from the
    ''' old instance to the new one.
    ''' </summary>
    Friend WithEvents txtLocationCode As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtWebService As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCompanyCode As CustomControl.InputBox
    ''' <summary>
    ''' Holds the form's tab pages; tabFlags4 is the only TabPage with a field here, so other pages,
    ''' if any, can only be reached through this control's collection.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Label278 As System.Windows.Forms.Label
    Friend WithEvents txtYourServerTextLine2 As CustomControl.InputBox
    Friend WithEvents Label267 As System.Windows.Forms.Label
    Friend WithEvents txtYourServerTextLine1 As CustomControl.InputBox
    Friend WithEvents Label222 As System.Windows.Forms.Label
    Friend WithEvents txtStorePostCode As CustomControl.InputBox
    Friend WithEvents Label100 As System.Windows.Forms.Label
    Friend WithEvents txtCustomTotalizer5 As CustomControl.InputBox
    Friend WithEvents Label99 As System.Windows.Forms.Label
    Friend WithEvents txtCustomTotalizer4 As CustomControl.InputBox
    Friend WithEvents Label98 As System.Windows.Forms.Label
    Friend WithEvents txtCustomTotalizer3 As CustomControl.InputBox
    Friend WithEvents Label96 As System.Windows.Forms.Label
    Friend WithEvents txtCustomTotalizer2 As CustomControl.InputBox
    Friend WithEvents Label97 As System.Windows.Forms.Label
    Friend WithEvents txtCustomTotalizer1 As CustomControl.InputBox
    ''' <summary>
    ''' CustomControl.ComboBoxEx fields are the drop-down choices; their item lists and selected
    ''' values are not set anywhere in this class.
    ''' </summary>
    Friend WithEvents comFeedBackSystem As CustomControl.ComboBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comUnknownprinterGroup As CustomControl.ComboBoxEx
    Friend WithEvents Label242 As System.Windows.Forms.Label
    Friend WithEvents comWIFIManagement As CustomControl.ComboBoxEx
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents comZeroPricePriceLevel As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' The only CustomControl.fsButton on the form, and so the only control here of the custom
    ''' button type that a click handler could bind to with Handles btnAuthTill.
    ''' </summary>
    Friend WithEvents btnAuthTill As CustomControl.fsButton
    ''' <summary>
    ''' A container control; which of the receipt and KP combo boxes below sit inside it is decided
    ''' where the controls are added, not by the order of these declarations.
    ''' </summary>
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label282 As System.Windows.Forms.Label
    Friend WithEvents comAtTableKP As CustomControl.ComboBoxEx
    Friend WithEvents Label280 As System.Windows.Forms.Label
    Friend WithEvents comCollectionsKP As CustomControl.ComboBoxEx
    Friend WithEvents Label281 As System.Windows.Forms.Label
    Friend WithEvents comDeliveriesKP As CustomControl.ComboBoxEx
    Friend WithEvents Label271 As System.Windows.Forms.Label
    Friend WithEvents comAtTableReceipt As CustomControl.ComboBoxEx
    Friend WithEvents Label269 As System.Windows.Forms.Label
    Friend WithEvents comCollectionsReceipt As CustomControl.ComboBoxEx
    Friend WithEvents Label268 As System.Windows.Forms.Label
    Friend WithEvents comDeliveriesReceipt As CustomControl.ComboBoxEx
    Friend WithEvents comEmailReceiptType As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comKeyGap As CustomControl.ComboBoxEx
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents comEmbeddedBarCodeType As CustomControl.ComboBoxEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDialogTimeout As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtMaxBillNo As CustomControl.InputBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtPlayLinkUnitDescription As CustomControl.InputBox
    Friend WithEvents comStatusBarTheme As CustomControl.ComboBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    ''' <summary>
    ''' Five CustomControl.ColorPicker fields are declared, this one and the four journal and
    ''' sent-to-KP pickers, even though four of their names begin with btn.
    ''' </summary>
    Friend WithEvents comKioskOrderFontColour As CustomControl.ColorPicker
    Friend WithEvents comKioskOrderFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnJournalBackColour As CustomControl.ColorPicker
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents btnJournalTextColour As CustomControl.ColorPicker
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnJournalSelectColour As CustomControl.ColorPicker
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents btnSentToKPColour As CustomControl.ColorPicker
    Friend WithEvents comShowTableInfo As CustomControl.ComboBoxEx
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtFeedBackQRCode As CustomControl.InputBox
    ''' <summary>
    ''' The only TabPage field; pages hosted by TabControl1 that have no field can be reached only
    ''' through its TabPages collection.
    ''' </summary>
    Friend WithEvents tabFlags4 As System.Windows.Forms.TabPage
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtDontUseDepositsAfterDays As CustomControl.InputBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtPullProgramDays As CustomControl.InputBox
    Friend WithEvents comAllergenAndDietarySuitabilityMethod As CustomControl.ComboBoxEx
    Friend WithEvents Label23 As System.Windows.Forms.Label
    ''' <summary>
    ''' Written as Windows.Forms.Label without the System prefix used on the other labels.
    ''' </summary>
    Friend WithEvents Label299 As Windows.Forms.Label
    Friend WithEvents comMealDealModifier As CustomControl.ComboBoxEx
    Friend WithEvents comNonRoomSalesSiteId As CustomControl.ComboBoxEx
    ''' <summary>
    ''' The last label field; the labels carry numbered names that do not follow the order of
    ''' declaration, so a label's number says nothing about its place on the form.
    ''' </summary>
    Friend WithEvents Label24 As System.Windows.Forms.Label

#Region "Global Variables"

    ''' <summary>
    ''' A Boolean field starts as False until the form sets it.
    ''' </summary>
    ''' <summary>
    ''' This reference stays Nothing until it is assigned, so any use before then must allow for
    ''' Nothing.
    ''' </summary>

#End Region

End Class
