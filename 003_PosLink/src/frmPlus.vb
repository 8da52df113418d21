' Declares one part of a designer-generated partial form class derived from
' PosLink.frmProgramBase. It holds the WithEvents control fields the designer creates and private
' fields for record objects from EposDatabase (PLU, prices, barcodes, info, stock, condiment
' options header, variants and options), along with untyped collections. Nothing here runs on its
' own: the fields are filled and used by code in the class's other parts.
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.cDataSet
Imports System.Runtime.InteropServices
Imports EposComms.LocalOSSocketClient.EPOSIntegration
Imports SoapApis.EpayResources.IEpayNWMLWebService

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPlus
   Inherits PosLink.frmProgramBase

   'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

   ''' <summary>
   ''' Each WithEvents field is a property in VB, so assigning a new control detaches the
   ''' Handles-bound handlers from the old object and attaches them to the new one, while assigning
   ''' Nothing leaves those handlers unbound.
   ''' </summary>
   Friend WithEvents comPluOptionsList As CustomControl.ComboBoxEx
   Friend WithEvents Label48 As System.Windows.Forms.Label
   Friend WithEvents TreeGlobalFlags As CustomControl.TriStateTreeViewEx
   Friend WithEvents comQSRItemType As CustomControl.ComboBoxEx
   Friend WithEvents Label49 As System.Windows.Forms.Label
   Friend WithEvents comPriorityKVPrinter As CustomControl.ComboBoxEx
   Friend WithEvents Label50 As System.Windows.Forms.Label
   Friend WithEvents Label26 As System.Windows.Forms.Label
   Friend WithEvents Label28 As System.Windows.Forms.Label
   ''' <summary>
   ''' These three sets each have nine controls numbered 10 to 18 and are declared from highest to
   ''' lowest: txtCondPrice, txtModPrice and the lblModDesc labels.
   ''' </summary>
   Friend WithEvents txtCondPrice18 As CustomControl.InputBox
   Friend WithEvents txtCondPrice17 As CustomControl.InputBox
   Friend WithEvents txtCondPrice16 As CustomControl.InputBox
   Friend WithEvents txtCondPrice15 As CustomControl.InputBox
   Friend WithEvents txtCondPrice14 As CustomControl.InputBox
   Friend WithEvents txtCondPrice13 As CustomControl.InputBox
   Friend WithEvents txtCondPrice12 As CustomControl.InputBox
   Friend WithEvents txtCondPrice11 As CustomControl.InputBox
   Friend WithEvents txtCondPrice10 As CustomControl.InputBox
   Friend WithEvents txtModPrice18 As CustomControl.InputBox
   Friend WithEvents txtModPrice17 As CustomControl.InputBox
   Friend WithEvents txtModPrice16 As CustomControl.InputBox
   Friend WithEvents txtModPrice15 As CustomControl.InputBox
   Friend WithEvents txtModPrice14 As CustomControl.InputBox
   Friend WithEvents txtModPrice13 As CustomControl.InputBox
   Friend WithEvents txtModPrice12 As CustomControl.InputBox
   Friend WithEvents txtModPrice11 As CustomControl.InputBox
   Friend WithEvents txtModPrice10 As CustomControl.InputBox
   Friend WithEvents lblModDesc18 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc17 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc16 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc15 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc14 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc13 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc12 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc11 As System.Windows.Forms.Label
   Friend WithEvents lblModDesc10 As System.Windows.Forms.Label
   Friend WithEvents Label27 As System.Windows.Forms.Label
   Friend WithEvents Label51 As System.Windows.Forms.Label
   Friend WithEvents txtSecondaryDescription As CustomControl.InputBox
   Friend WithEvents Label29 As System.Windows.Forms.Label
   Friend WithEvents txtCoversQtyFactor As CustomControl.InputBox
   Friend WithEvents Label30 As System.Windows.Forms.Label
   Friend WithEvents txtEmployeePointsValue As CustomControl.InputBox
   Friend WithEvents Label31 As System.Windows.Forms.Label
   Friend WithEvents txtModifier1Prefix As CustomControl.InputBox
   Friend WithEvents lblModifier1Prefix As System.Windows.Forms.Label
   Friend WithEvents txtModifier1Suffix As CustomControl.InputBox
   Friend WithEvents Label32 As System.Windows.Forms.Label
   ''' <summary>
   ''' This tab page pairs a RoundedListview with a ComboBoxEx, whereas tabVariants further down
   ''' uses a plain ListView.
   ''' </summary>
   Friend WithEvents tabDietarySuitability As System.Windows.Forms.TabPage
   Friend WithEvents lstDietSuitability As CustomControl.RoundedListview
   Friend WithEvents comContainsDeitarySuitability As CustomControl.ComboBoxEx
   Friend WithEvents Label33 As System.Windows.Forms.Label
   Friend WithEvents tabAllergens As System.Windows.Forms.TabPage
   ''' <summary>
   ''' This combo keeps a designer default name, so its purpose has to be read from the code that
   ''' uses it.
   ''' </summary>
   Friend WithEvents ComboBoxEx1 As CustomControl.ComboBoxEx
   Friend WithEvents Label34 As System.Windows.Forms.Label
   Friend WithEvents chkIsMealDeal As System.Windows.Forms.CheckBox
   Friend WithEvents txtShelfLife As CustomControl.InputBox
   Friend WithEvents Label52 As System.Windows.Forms.Label
   Friend WithEvents comDRSValue As CustomControl.ComboBoxEx
   Friend WithEvents Label53 As System.Windows.Forms.Label
   ''' <summary>
   ''' The variants tab has add and delete buttons over a standard ListView.
   ''' </summary>
   Friend WithEvents tabVariants As System.Windows.Forms.TabPage
   Friend WithEvents btnDeleteVariants As CustomControl.fsButton
   Friend WithEvents btnAddNewVariants As CustomControl.fsButton
   Friend WithEvents lstVariants As System.Windows.Forms.ListView

#Region " Private Members "

   ''' <summary>
   ''' The cPlu object is held for the life of the form, alongside the record objects for prices,
   ''' barcodes, info and stock declared below.
   ''' </summary>
   Private m_rstPlu As cPlu
   ''' <summary>
   ''' The Integer defaults to 0 until it is assigned.
   ''' </summary>
   Private m_iCurrentPriceLevel As Integer
   Private m_rstPluPrices As cPluPrices
   ''' <summary>
   ''' A non-generic Hashtable stores keys and values as Object, so reads need a cast, and indexing
   ''' a missing key returns Nothing instead of throwing.
   ''' </summary>
   Private m_arrPricesCache As System.Collections.Hashtable
   Private m_rstBarCodes As cBarcodes
   Private m_rstPluInfo As cPluInfo
   Private m_rstPluStock As cPluStock
   ''' <summary>
   ''' A VB Long is a signed 64-bit integer.
   ''' </summary>
   Private m_lOrigPrinterControlFlag As Long
   ''' <summary>
   ''' ArrayList is untyped, so the element type is fixed only by the code that adds to it.
   ''' </summary>
   Private m_arrOffsets As System.Collections.ArrayList
   Private m_iCurrentPOS As Integer
   ''' <summary>
   ''' This list starts as Nothing and must be created before anything can be added to it.
   ''' </summary>
   Private m_arrDeletedTaxGroups As System.Collections.ArrayList

   Private m_rstPluCondimentOptionsHeader As cCondimentOptionsHeader
   Private m_rstVariants As cPLUVariants
   Private m_rstPluOptions As cPluOptions

   ''' <summary>
   ''' These three fields are a control list, a single ComboBoxEx and a combo list, and each stays
   ''' Nothing until assigned.
   ''' </summary>
   Private m_arrAllergenControls As ArrayList
   Private m_objMainAllergenCombo As ComboBoxEx
   Private m_arrAllergenCombos As ArrayList

#End Region

End Class
