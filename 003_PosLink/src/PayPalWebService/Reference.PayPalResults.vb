' Defines the XML-serializable data types that a SOAP web service client reads and writes:
' thirteen classes, eight of them result envelopes and five of them records. Every member is a
' public read/write property over one private field, with no logic. All meaning therefore comes
' from the XML element names, which XmlSerializer takes from the property names inside the
' namespace set on each class. When reading, the serializer builds each object through its
' implicit parameterless constructor, fills it through the setters, and descends into nested
' members, for example from a tab list into each tab's wallet items. Instances share no state, and
' no call order is needed beyond filling an object before reading it.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PayPalWebService
    
    ''' <summary>
    ''' Holds the outcome of a refund. It starts with the error pair, then has acknowledgement and
    ''' tracing strings, one indexed error slot, refund status and identifiers, and four Double
    ''' amounts with a currency code. The XmlType attribute places the class, and by default its
    ''' member elements, in the service's XML namespace. The serializer matches elements by name
    ''' within that namespace and ignores elements it does not recognise. A changed namespace string
    ''' or property name therefore leaves members at their defaults without raising any error.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cIssueRefundResult
        
        ''' <summary>
        ''' The error flag and text form a pair that opens every result class here. The class does
        ''' not require the text when the flag is True, nor clear it when the flag is False, so the
        ''' two values are independent and each must be read on its own.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' Kept as raw text rather than Date, so the serializer parses nothing and any format the
        ''' service sends passes through unchanged; sorting, comparing or subtracting timestamps
        ''' needs an explicit parse first.
        ''' </summary>
        Private m_szTIMESTAMPField As String
        
        Private m_szCORRELATIONIDField As String
        
        ''' <summary>
        ''' A String rather than an enumeration, so any acknowledgement value is accepted. Tests
        ''' against it are plain string comparisons, which are case-sensitive under the default
        ''' binary Option Compare.
        ''' </summary>
        Private m_szACKField As String
        
        ''' <summary>
        ''' Only slot 0 of the indexed L_ fields exists here (error code, short message, long
        ''' message, severity), so at most one error entry can be held. Elements for any higher
        ''' index have no matching property and are skipped by the serializer.
        ''' </summary>
        Private m_szL_ERRORCODE0Field As String
        
        Private m_szL_SHORTMESSAGE0Field As String
        
        Private m_szL_LONGMESSAGE0Field As String
        
        Private m_szVersionField As String
        
        Private m_szBuildField As String
        
        Private m_szL_SEVERITYCODE0Field As String
        
        Private m_szREFUNDSTATUSField As String
        
        Private m_szPENDINGREASONField As String
        
        Private m_szREFUNDTRANSACTIONIDField As String
        
        ''' <summary>
        ''' The four refund amounts are Double, a binary floating-point type. A value such as 0.1
        ''' has no exact form, so 0.1 + 0.2 gives 0.30000000000000004, and an equality test on
        ''' summed amounts fails unless it uses a tolerance or converts to Decimal first.
        ''' </summary>
        Private m_dFEEREFUNDAMTField As Double
        
        Private m_dGROSSREFUNDAMTField As Double
        
        Private m_dNETREFUNDAMTField As Double
        
        Private m_szCURRENCYCODEField As String
        
        ''' <summary>
        ''' Value-type members like this one have no companion Specified flag. When the element is
        ''' absent the field stays 0, which cannot be told apart from a real zero total. When the
        ''' object is serialized, the value is always written, even if it was never set.
        ''' </summary>
        Private m_dTOTALREFUNDEDAMOUNTField As Double
        
        ''' <summary>
        ''' Property names are the XML element names, so this property and every sibling must keep
        ''' its exact spelling and case for the service's elements to bind to it.
        ''' </summary>
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        Public Property m_szTIMESTAMP() As String
            Get
                Return Me.m_szTIMESTAMPField
            End Get
            Set
                Me.m_szTIMESTAMPField = value
            End Set
        End Property
        
        Public Property m_szCORRELATIONID() As String
            Get
                Return Me.m_szCORRELATIONIDField
            End Get
            Set
                Me.m_szCORRELATIONIDField = value
            End Set
        End Property
        
        Public Property m_szACK() As String
            Get
                Return Me.m_szACKField
            End Get
            Set
                Me.m_szACKField = value
            End Set
        End Property
        
        Public Property m_szL_ERRORCODE0() As String
            Get
                Return Me.m_szL_ERRORCODE0Field
            End Get
            Set
                Me.m_szL_ERRORCODE0Field = value
            End Set
        End Property
        
        Public Property m_szL_SHORTMESSAGE0() As String
            Get
                Return Me.m_szL_SHORTMESSAGE0Field
            End Get
            Set
                Me.m_szL_SHORTMESSAGE0Field = value
            End Set
        End Property
        
        Public Property m_szL_LONGMESSAGE0() As String
            Get
                Return Me.m_szL_LONGMESSAGE0Field
            End Get
            Set
                Me.m_szL_LONGMESSAGE0Field = value
            End Set
        End Property
        
        Public Property m_szVersion() As String
            Get
                Return Me.m_szVersionField
            End Get
            Set
                Me.m_szVersionField = value
            End Set
        End Property
        
        Public Property m_szBuild() As String
            Get
                Return Me.m_szBuildField
            End Get
            Set
                Me.m_szBuildField = value
            End Set
        End Property
        
        Public Property m_szL_SEVERITYCODE0() As String
            Get
                Return Me.m_szL_SEVERITYCODE0Field
            End Get
            Set
                Me.m_szL_SEVERITYCODE0Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' Refund status and pending reason are separate free-text values. The class does not tie a
        ''' pending reason to any status, so both may be set, both may be empty, or either may
        ''' appear alone.
        ''' </summary>
        Public Property m_szREFUNDSTATUS() As String
            Get
                Return Me.m_szREFUNDSTATUSField
            End Get
            Set
                Me.m_szREFUNDSTATUSField = value
            End Set
        End Property
        
        Public Property m_szPENDINGREASON() As String
            Get
                Return Me.m_szPENDINGREASONField
            End Get
            Set
                Me.m_szPENDINGREASONField = value
            End Set
        End Property
        
        Public Property m_szREFUNDTRANSACTIONID() As String
            Get
                Return Me.m_szREFUNDTRANSACTIONIDField
            End Get
            Set
                Me.m_szREFUNDTRANSACTIONIDField = value
            End Set
        End Property
        
        Public Property m_dFEEREFUNDAMT() As Double
            Get
                Return Me.m_dFEEREFUNDAMTField
            End Get
            Set
                Me.m_dFEEREFUNDAMTField = value
            End Set
        End Property
        
        Public Property m_dGROSSREFUNDAMT() As Double
            Get
                Return Me.m_dGROSSREFUNDAMTField
            End Get
            Set
                Me.m_dGROSSREFUNDAMTField = value
            End Set
        End Property
        
        Public Property m_dNETREFUNDAMT() As Double
            Get
                Return Me.m_dNETREFUNDAMTField
            End Get
            Set
                Me.m_dNETREFUNDAMTField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The currency code is a single text value next to the Double amounts. None of those
        ''' amounts carries its own currency, so each is read together with this one code.
        ''' </summary>
        Public Property m_szCURRENCYCODE() As String
            Get
                Return Me.m_szCURRENCYCODEField
            End Get
            Set
                Me.m_szCURRENCYCODEField = value
            End Set
        End Property
        
        Public Property m_dTOTALREFUNDEDAMOUNT() As Double
            Get
                Return Me.m_dTOTALREFUNDEDAMOUNTField
            End Get
            Set
                Me.m_dTOTALREFUNDEDAMOUNTField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the outcome of a payment along with invoice details. The invoice is identified both as
    ''' text in m_szInvoiceID and as a 64-bit number in m_lInvoiceNo, followed by a Double total,
    ''' terms, a transaction number, payer email, invoice date and customer fields. The two invoice
    ''' identifiers are independent members, and nothing here keeps them consistent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cMakePaymentResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_szInvoiceIDField As String
        
        ''' <summary>
        ''' VB Long is 64-bit and maps to xs:long. A missing element leaves 0, but an element whose
        ''' text is not a valid integer in that range makes deserialization throw instead of leaving
        ''' a default.
        ''' </summary>
        Private m_lInvoiceNoField As Long
        
        Private m_szCurrencyCodeField As String
        
        ''' <summary>
        ''' The total has the same Double rounding behaviour as the refund amounts. Its currency
        ''' comes only from m_szCurrencyCode beside it.
        ''' </summary>
        Private m_dTotalField As Double
        
        Private m_szPaymentTermsField As String
        
        Private m_szTransactionNumberField As String
        
        Private m_szPayerEmailField As String
        
        ''' <summary>
        ''' When the element is missing, this field stays at Date.MinValue. Comparing against that
        ''' value is the only way to detect that no invoice date was supplied.
        ''' </summary>
        Private m_dtInvoiceDateField As Date
        
        Private m_szCustomerIDField As String
        
        Private m_szCustomerNameField As String
        
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        Public Property m_szInvoiceID() As String
            Get
                Return Me.m_szInvoiceIDField
            End Get
            Set
                Me.m_szInvoiceIDField = value
            End Set
        End Property
        
        Public Property m_lInvoiceNo() As Long
            Get
                Return Me.m_lInvoiceNoField
            End Get
            Set
                Me.m_lInvoiceNoField = value
            End Set
        End Property
        
        Public Property m_szCurrencyCode() As String
            Get
                Return Me.m_szCurrencyCodeField
            End Get
            Set
                Me.m_szCurrencyCodeField = value
            End Set
        End Property
        
        Public Property m_dTotal() As Double
            Get
                Return Me.m_dTotalField
            End Get
            Set
                Me.m_dTotalField = value
            End Set
        End Property
        
        Public Property m_szPaymentTerms() As String
            Get
                Return Me.m_szPaymentTermsField
            End Get
            Set
                Me.m_szPaymentTermsField = value
            End Set
        End Property
        
        Public Property m_szTransactionNumber() As String
            Get
                Return Me.m_szTransactionNumberField
            End Get
            Set
                Me.m_szTransactionNumberField = value
            End Set
        End Property
        
        Public Property m_szPayerEmail() As String
            Get
                Return Me.m_szPayerEmailField
            End Get
            Set
                Me.m_szPayerEmailField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer writes the Date as xs:dateTime text. The value's Kind decides whether a
        ''' UTC marker, a local offset or no zone is written, so the same clock time can go out in
        ''' three different forms.
        ''' </summary>
        Public Property m_dtInvoiceDate() As Date
            Get
                Return Me.m_dtInvoiceDateField
            End Get
            Set
                Me.m_dtInvoiceDateField = value
            End Set
        End Property
        
        Public Property m_szCustomerID() As String
            Get
                Return Me.m_szCustomerIDField
            End Get
            Set
                Me.m_szCustomerIDField = value
            End Set
        End Property
        
        Public Property m_szCustomerName() As String
            Get
                Return Me.m_szCustomerNameField
            End Get
            Set
                Me.m_szCustomerNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Returns a single tab in m_objTab, plus first and last name strings and a Double call time,
    ''' next to the error pair. Unlike cGetTabsResult, it holds one cPayPalTabRec rather than an
    ''' array. A missing tab element leaves m_objTab as Nothing, so it must be checked before any of
    ''' its members are read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cGetTabsInfoResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_objTabField As cPayPalTabRec
        
        Private m_dCallTimeField As Double
        
        Private m_szFirstNameField As String
        
        Private m_szLastNameField As String
        
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The setter stores the reference it is given, not a copy. If the same cPayPalTabRec is
        ''' assigned to two results, a change made through one is visible through the other.
        ''' </summary>
        Public Property m_objTab() As cPayPalTabRec
            Get
                Return Me.m_objTabField
            End Get
            Set
                Me.m_objTabField = value
            End Set
        End Property
        
        Public Property m_dCallTime() As Double
            Get
                Return Me.m_dCallTimeField
            End Get
            Set
                Me.m_dCallTimeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The first and last name sit beside the tab rather than inside it, so they can differ
        ''' from the tab's own CustomerName; nothing in these classes reconciles the two.
        ''' </summary>
        Public Property m_szFirstName() As String
            Get
                Return Me.m_szFirstNameField
            End Get
            Set
                Me.m_szFirstNameField = value
            End Set
        End Property
        
        Public Property m_szLastName() As String
            Get
                Return Me.m_szLastNameField
            End Get
            Set
                Me.m_szLastNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes one tab: identifiers, customer name, create and update dates, a status string,
    ''' gratuity settings, a photo given both as a URL and as inline bytes, and the attached wallet
    ''' items. Most property names here are PascalCase without the m_ prefix; m_arrWalletItems is
    ''' the exception, so this type's element names mix both conventions and each must be matched
    ''' exactly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cPayPalTabRec
        
        ''' <summary>
        ''' By default the array is written as a wrapper element named after the property, holding
        ''' one child per item named after the item type. A missing wrapper leaves the array
        ''' Nothing, while an empty wrapper gives zero items, so any loop over it has to guard
        ''' against Nothing first.
        ''' </summary>
        Private m_arrWalletItemsField() As cWalletItem
        
        Private photoBytesField() As Byte
        
        Private statusField As String
        
        Private gratCurrencyCodeField As String
        
        ''' <summary>
        ''' The gratuity amount and percentage are separate Doubles, with GratType beside them. This
        ''' class derives neither value from the other and does not check that only one of them is
        ''' set.
        ''' </summary>
        Private gratAmountField As Double
        
        Private gratPercField As Double
        
        Private gratTypeField As String
        
        Private photoURLField As String
        
        ''' <summary>
        ''' This is a String, while UpdateDate and CreateDate are Date. The serializer never parses
        ''' this one, so malformed text is accepted here, whereas the same text in the Date fields
        ''' would make deserialization throw.
        ''' </summary>
        Private expirationDateField As String
        
        Private updateDateField As Date
        
        Private createDateField As Date
        
        Private customerNameField As String
        
        Private customerIDField As String
        
        Private idField As String
        
        Public Property m_arrWalletItems() As cWalletItem()
            Get
                Return Me.m_arrWalletItemsField
            End Get
            Set
                Me.m_arrWalletItemsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The base64Binary data type makes the serializer write the bytes as base64 text and
        ''' decode them on read. A photo of n bytes takes about 4n/3 characters in the XML: 3000
        ''' bytes become 4000 characters.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property PhotoBytes() As Byte()
            Get
                Return Me.photoBytesField
            End Get
            Set
                Me.photoBytesField = value
            End Set
        End Property
        
        Public Property Status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property GratCurrencyCode() As String
            Get
                Return Me.gratCurrencyCodeField
            End Get
            Set
                Me.gratCurrencyCodeField = value
            End Set
        End Property
        
        Public Property GratAmount() As Double
            Get
                Return Me.gratAmountField
            End Get
            Set
                Me.gratAmountField = value
            End Set
        End Property
        
        Public Property GratPerc() As Double
            Get
                Return Me.gratPercField
            End Get
            Set
                Me.gratPercField = value
            End Set
        End Property
        
        Public Property GratType() As String
            Get
                Return Me.gratTypeField
            End Get
            Set
                Me.gratTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The photo may arrive as a URL, as inline bytes, as both or as neither. The class does
        ''' not prefer either form, so display code has to choose between them and handle the case
        ''' where both are Nothing.
        ''' </summary>
        Public Property PhotoURL() As String
            Get
                Return Me.photoURLField
            End Get
            Set
                Me.photoURLField = value
            End Set
        End Property
        
        Public Property ExpirationDate() As String
            Get
                Return Me.expirationDateField
            End Get
            Set
                Me.expirationDateField = value
            End Set
        End Property
        
        Public Property UpdateDate() As Date
            Get
                Return Me.updateDateField
            End Get
            Set
                Me.updateDateField = value
            End Set
        End Property
        
        Public Property CreateDate() As Date
            Get
                Return Me.createDateField
            End Get
            Set
                Me.createDateField = value
            End Set
        End Property
        
        Public Property CustomerName() As String
            Get
                Return Me.customerNameField
            End Get
            Set
                Me.customerNameField = value
            End Set
        End Property
        
        Public Property CustomerID() As String
            Get
                Return Me.customerIDField
            End Get
            Set
                Me.customerIDField = value
            End Set
        End Property
        
        Public Property ID() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One entry in a tab's wallet: code, name and type strings plus an m_bValid flag. The flag is
    ''' a plain Boolean with no Specified companion, so an item whose element omits it reads as
    ''' False, exactly like an item explicitly marked invalid.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cWalletItem
        
        Private m_szItemCodeField As String
        
        Private m_szItemNameField As String
        
        Private m_szItemTypeField As String
        
        Private m_bValidField As Boolean
        
        Public Property m_szItemCode() As String
            Get
                Return Me.m_szItemCodeField
            End Get
            Set
                Me.m_szItemCodeField = value
            End Set
        End Property
        
        Public Property m_szItemName() As String
            Get
                Return Me.m_szItemNameField
            End Get
            Set
                Me.m_szItemNameField = value
            End Set
        End Property
        
        Public Property m_szItemType() As String
            Get
                Return Me.m_szItemTypeField
            End Get
            Set
                Me.m_szItemTypeField = value
            End Set
        End Property
        
        Public Property m_bValid() As Boolean
            Get
                Return Me.m_bValidField
            End Get
            Set
                Me.m_bValidField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Returns a list of tabs as an array of cPayPalTabRec, with the error pair and a call time.
    ''' Each tab can hold its own wallet-item array, so walking the full result goes two levels
    ''' deep, and the array at either level can be Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cGetTabsResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_arrTabsField() As cPayPalTabRec
        
        Private m_dCallTimeField As Double
        
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The getter hands out the stored array itself. Assigning to an element through it changes
        ''' this result object, and the setter accepts Nothing without complaint.
        ''' </summary>
        Public Property m_arrTabs() As cPayPalTabRec()
            Get
                Return Me.m_arrTabsField
            End Get
            Set
                Me.m_arrTabsField = value
            End Set
        End Property
        
        Public Property m_dCallTime() As Double
            Get
                Return Me.m_dCallTimeField
            End Get
            Set
                Me.m_dCallTimeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One transaction row. Its date is split into separate Integer day, month and year fields plus
    ''' an Integer m_iTime; the rest are identifiers, payer names and three Double values. Nothing
    ''' checks the date parts, so New Date(m_iYear, m_iMonth, m_iDay) throws
    ''' ArgumentOutOfRangeException when a part is out of range. That includes the all-zero state
    ''' left when those elements are missing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cPayPalTransaction
        
        ''' <summary>
        ''' The date parts are stored independently, so a day of 31 with a month of 2 is held
        ''' without complaint. The invalid combination only surfaces when a caller builds a Date
        ''' from the parts.
        ''' </summary>
        Private m_iDayField As Integer
        
        Private m_iMonthField As Integer
        
        Private m_iYearField As Integer
        
        Private m_iTimeField As Integer
        
        Private m_szEmailField As String
        
        Private m_szTxnIDField As String
        
        Private m_szFirstNameField As String
        
        Private m_szLastNameField As String
        
        Private m_szInvIDField As String
        
        Private m_szCustomerIDField As String
        
        ''' <summary>
        ''' The balance, sale and refund values are independent Doubles. The class computes no
        ''' relationship among them, so any net or remaining figure has to be worked out by the
        ''' caller.
        ''' </summary>
        Private m_dTotalBalanceField As Double
        
        Private m_dSalValueField As Double
        
        Private m_dRefundValueField As Double
        
        Public Property m_iDay() As Integer
            Get
                Return Me.m_iDayField
            End Get
            Set
                Me.m_iDayField = value
            End Set
        End Property
        
        Public Property m_iMonth() As Integer
            Get
                Return Me.m_iMonthField
            End Get
            Set
                Me.m_iMonthField = value
            End Set
        End Property
        
        Public Property m_iYear() As Integer
            Get
                Return Me.m_iYearField
            End Get
            Set
                Me.m_iYearField = value
            End Set
        End Property
        
        Public Property m_iTime() As Integer
            Get
                Return Me.m_iTimeField
            End Get
            Set
                Me.m_iTimeField = value
            End Set
        End Property
        
        Public Property m_szEmail() As String
            Get
                Return Me.m_szEmailField
            End Get
            Set
                Me.m_szEmailField = value
            End Set
        End Property
        
        Public Property m_szTxnID() As String
            Get
                Return Me.m_szTxnIDField
            End Get
            Set
                Me.m_szTxnIDField = value
            End Set
        End Property
        
        Public Property m_szFirstName() As String
            Get
                Return Me.m_szFirstNameField
            End Get
            Set
                Me.m_szFirstNameField = value
            End Set
        End Property
        
        Public Property m_szLastName() As String
            Get
                Return Me.m_szLastNameField
            End Get
            Set
                Me.m_szLastNameField = value
            End Set
        End Property
        
        Public Property m_szInvID() As String
            Get
                Return Me.m_szInvIDField
            End Get
            Set
                Me.m_szInvIDField = value
            End Set
        End Property
        
        Public Property m_szCustomerID() As String
            Get
                Return Me.m_szCustomerIDField
            End Get
            Set
                Me.m_szCustomerIDField = value
            End Set
        End Property
        
        Public Property m_dTotalBalance() As Double
            Get
                Return Me.m_dTotalBalanceField
            End Get
            Set
                Me.m_dTotalBalanceField = value
            End Set
        End Property
        
        Public Property m_dSalValue() As Double
            Get
                Return Me.m_dSalValueField
            End Get
            Set
                Me.m_dSalValueField = value
            End Set
        End Property
        
        Public Property m_dRefundValue() As Double
            Get
                Return Me.m_dRefundValueField
            End Get
            Set
                Me.m_dRefundValueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps the transaction array with the error pair and, unlike the tab results, no call time. A
    ''' missing array wrapper leaves m_arrTransactions as Nothing, so the array alone does not show
    ''' whether the call failed; m_bError is the only flag for that.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cGetTransactionsResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_arrTransactionsField() As cPayPalTransaction
        
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        Public Property m_arrTransactions() As cPayPalTransaction()
            Get
                Return Me.m_arrTransactionsField
            End Get
            Set
                Me.m_arrTransactionsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries only the error pair, so the flag and its text are all a caller can learn from this
    ''' result. The DebuggerStepThrough attribute, here as on every class in this namespace, makes
    ''' the debugger step over these accessors rather than into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cSendLogoResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One invoice: payer and merchant email, identifiers, a Double total and gratuity, a currency
    ''' code, the invoice date, payment terms, and merchant contact and address details. The
    ''' merchant details are flattened into underscore-named properties rather than a nested type,
    ''' so each part is its own XML element directly under the invoice.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cPayPalInvoiceRec
        
        Private payerEmailField As String
        
        Private invoiceIDField As String
        
        Private totalField As Double
        
        ''' <summary>
        ''' The invoice number is kept as text, so leading zeros and non-digit characters survive;
        ''' this class never converts it to a number.
        ''' </summary>
        Private invoiceNumberField As String
        
        Private paymentTermsField As String
        
        Private invoiceDateField As Date
        
        Private gratuityAmountField As Double
        
        Private currencyCodeField As String
        
        Private merchantInfo_Address_CountryField As String
        
        Private merchantInfo_Address_PostCodeField As String
        
        Private merchantInfo_Address_StateField As String
        
        Private merchantInfo_Address_CityField As String
        
        Private merchantInfo_Address_Line2Field As String
        
        Private merchantInfo_Address_Line1Field As String
        
        Private merchantInfo_WebSiteField As String
        
        Private merchantInfo_FaxNumberField As String
        
        Private merchantInfo_PhoneNumberField As String
        
        Private merchantInfo_BusinessNameField As String
        
        Private merchantInfo_LastNameField As String
        
        Private merchantInfo_FirstNameField As String
        
        Private merchantEmailField As String
        
        Public Property PayerEmail() As String
            Get
                Return Me.payerEmailField
            End Get
            Set
                Me.payerEmailField = value
            End Set
        End Property
        
        Public Property InvoiceID() As String
            Get
                Return Me.invoiceIDField
            End Get
            Set
                Me.invoiceIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Total and GratuityAmount are stored exactly as received. This class neither adds nor
        ''' subtracts one from the other.
        ''' </summary>
        Public Property Total() As Double
            Get
                Return Me.totalField
            End Get
            Set
                Me.totalField = value
            End Set
        End Property
        
        Public Property InvoiceNumber() As String
            Get
                Return Me.invoiceNumberField
            End Get
            Set
                Me.invoiceNumberField = value
            End Set
        End Property
        
        Public Property PaymentTerms() As String
            Get
                Return Me.paymentTermsField
            End Get
            Set
                Me.paymentTermsField = value
            End Set
        End Property
        
        Public Property InvoiceDate() As Date
            Get
                Return Me.invoiceDateField
            End Get
            Set
                Me.invoiceDateField = value
            End Set
        End Property
        
        Public Property GratuityAmount() As Double
            Get
                Return Me.gratuityAmountField
            End Get
            Set
                Me.gratuityAmountField = value
            End Set
        End Property
        
        Public Property CurrencyCode() As String
            Get
                Return Me.currencyCodeField
            End Get
            Set
                Me.currencyCodeField = value
            End Set
        End Property
        
        Public Property MerchantInfo_Address_Country() As String
            Get
                Return Me.merchantInfo_Address_CountryField
            End Get
            Set
                Me.merchantInfo_Address_CountryField = value
            End Set
        End Property
        
        Public Property MerchantInfo_Address_PostCode() As String
            Get
                Return Me.merchantInfo_Address_PostCodeField
            End Get
            Set
                Me.merchantInfo_Address_PostCodeField = value
            End Set
        End Property
        
        Public Property MerchantInfo_Address_State() As String
            Get
                Return Me.merchantInfo_Address_StateField
            End Get
            Set
                Me.merchantInfo_Address_StateField = value
            End Set
        End Property
        
        Public Property MerchantInfo_Address_City() As String
            Get
                Return Me.merchantInfo_Address_CityField
            End Get
            Set
                Me.merchantInfo_Address_CityField = value
            End Set
        End Property
        
        Public Property MerchantInfo_Address_Line2() As String
            Get
                Return Me.merchantInfo_Address_Line2Field
            End Get
            Set
                Me.merchantInfo_Address_Line2Field = value
            End Set
        End Property
        
        Public Property MerchantInfo_Address_Line1() As String
            Get
                Return Me.merchantInfo_Address_Line1Field
            End Get
            Set
                Me.merchantInfo_Address_Line1Field = value
            End Set
        End Property
        
        Public Property MerchantInfo_WebSite() As String
            Get
                Return Me.merchantInfo_WebSiteField
            End Get
            Set
                Me.merchantInfo_WebSiteField = value
            End Set
        End Property
        
        Public Property MerchantInfo_FaxNumber() As String
            Get
                Return Me.merchantInfo_FaxNumberField
            End Get
            Set
                Me.merchantInfo_FaxNumberField = value
            End Set
        End Property
        
        Public Property MerchantInfo_PhoneNumber() As String
            Get
                Return Me.merchantInfo_PhoneNumberField
            End Get
            Set
                Me.merchantInfo_PhoneNumberField = value
            End Set
        End Property
        
        Public Property MerchantInfo_BusinessName() As String
            Get
                Return Me.merchantInfo_BusinessNameField
            End Get
            Set
                Me.merchantInfo_BusinessNameField = value
            End Set
        End Property
        
        Public Property MerchantInfo_LastName() As String
            Get
                Return Me.merchantInfo_LastNameField
            End Get
            Set
                Me.merchantInfo_LastNameField = value
            End Set
        End Property
        
        Public Property MerchantInfo_FirstName() As String
            Get
                Return Me.merchantInfo_FirstNameField
            End Get
            Set
                Me.merchantInfo_FirstNameField = value
            End Set
        End Property
        
        Public Property MerchantEmail() As String
            Get
                Return Me.merchantEmailField
            End Get
            Set
                Me.merchantEmailField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the invoice list with the error pair and follows the same array rule as the other list
    ''' results: a missing wrapper gives Nothing, and an empty wrapper gives zero items.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cGetInvoicesResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_arrInvoicesField() As cPayPalInvoiceRec
        
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        Public Property m_arrInvoices() As cPayPalInvoiceRec()
            Get
                Return Me.m_arrInvoicesField
            End Get
            Set
                Me.m_arrInvoicesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The widest of the result types. Besides the error pair it holds acknowledgement and build
    ''' strings, payer identity, a separate fault code and fault string, a check-in key, receipt
    ''' text, merchant and store identifiers, approval and checkout status, a transaction ID, the
    ''' amount and a timestamp. It therefore carries three independent error signals: m_bError with
    ''' m_szError, the fault pair, and m_szPayPalErrorID. Nothing here keeps these in agreement.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cPayCodePaymentResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_szACKField As String
        
        Private m_szCORRELATIONIDField As String
        
        Private m_szBUILDField As String
        
        Private m_szCHECKINKEYField As String
        
        Private m_szPAYERIDField As String
        
        ''' <summary>
        ''' This member is typed String, although other m_b members here are Boolean, so it holds
        ''' whatever text the service sends. Testing it as a flag needs an explicit comparison or
        ''' Boolean.Parse, which accepts True or False in any case but throws FormatException on
        ''' text such as 1 or an empty string.
        ''' </summary>
        Private m_bPurchaseOrderRequiredField As String
        
        Private m_szFIRSTNAMEField As String
        
        Private m_szLASTNAMEField As String
        
        Private m_szPayPalFaultStringField As String
        
        Private m_szPayPalFaultCodeField As String
        
        Private m_szPosLinkInvoiceIDField As String
        
        Private m_szReceiptDataField As String
        
        Private m_szMerchantIDField As String
        
        Private m_szApprovalCodeField As String
        
        Private m_szCheckOutStatusField As String
        
        Private m_szTransactionIDField As String
        
        ''' <summary>
        ''' This amount is Decimal, unlike the Double amounts in the other results, so a value such
        ''' as 12.10 is held exactly. Combining it with a Double needs a conversion that Option
        ''' Strict Off performs silently, and the Double side may already be inexact, as 0.1 is.
        ''' </summary>
        Private m_dAmountField As Decimal
        
        ''' <summary>
        ''' The XML element name follows this property's spelling letter for letter. The service's
        ''' element must be spelled the same way for the value to bind, and renaming the property
        ''' would silently leave the value unread.
        ''' </summary>
        Private m_szCurrecyCodeField As String
        
        Private m_szTimeStampField As String
        
        Private m_szPayPalErrorIDField As String
        
        ''' <summary>
        ''' This is the only member in the class without the m_ prefix, so its element name is
        ''' StoreID while every sibling's begins with m_.
        ''' </summary>
        Private storeIDField As String
        
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        Public Property m_szACK() As String
            Get
                Return Me.m_szACKField
            End Get
            Set
                Me.m_szACKField = value
            End Set
        End Property
        
        Public Property m_szCORRELATIONID() As String
            Get
                Return Me.m_szCORRELATIONIDField
            End Get
            Set
                Me.m_szCORRELATIONIDField = value
            End Set
        End Property
        
        Public Property m_szBUILD() As String
            Get
                Return Me.m_szBUILDField
            End Get
            Set
                Me.m_szBUILDField = value
            End Set
        End Property
        
        Public Property m_szCHECKINKEY() As String
            Get
                Return Me.m_szCHECKINKEYField
            End Get
            Set
                Me.m_szCHECKINKEYField = value
            End Set
        End Property
        
        Public Property m_szPAYERID() As String
            Get
                Return Me.m_szPAYERIDField
            End Get
            Set
                Me.m_szPAYERIDField = value
            End Set
        End Property
        
        Public Property m_bPurchaseOrderRequired() As String
            Get
                Return Me.m_bPurchaseOrderRequiredField
            End Get
            Set
                Me.m_bPurchaseOrderRequiredField = value
            End Set
        End Property
        
        Public Property m_szFIRSTNAME() As String
            Get
                Return Me.m_szFIRSTNAMEField
            End Get
            Set
                Me.m_szFIRSTNAMEField = value
            End Set
        End Property
        
        Public Property m_szLASTNAME() As String
            Get
                Return Me.m_szLASTNAMEField
            End Get
            Set
                Me.m_szLASTNAMEField = value
            End Set
        End Property
        
        Public Property m_szPayPalFaultString() As String
            Get
                Return Me.m_szPayPalFaultStringField
            End Get
            Set
                Me.m_szPayPalFaultStringField = value
            End Set
        End Property
        
        Public Property m_szPayPalFaultCode() As String
            Get
                Return Me.m_szPayPalFaultCodeField
            End Get
            Set
                Me.m_szPayPalFaultCodeField = value
            End Set
        End Property
        
        Public Property m_szPosLinkInvoiceID() As String
            Get
                Return Me.m_szPosLinkInvoiceIDField
            End Get
            Set
                Me.m_szPosLinkInvoiceIDField = value
            End Set
        End Property
        
        Public Property m_szReceiptData() As String
            Get
                Return Me.m_szReceiptDataField
            End Get
            Set
                Me.m_szReceiptDataField = value
            End Set
        End Property
        
        Public Property m_szMerchantID() As String
            Get
                Return Me.m_szMerchantIDField
            End Get
            Set
                Me.m_szMerchantIDField = value
            End Set
        End Property
        
        Public Property m_szApprovalCode() As String
            Get
                Return Me.m_szApprovalCodeField
            End Get
            Set
                Me.m_szApprovalCodeField = value
            End Set
        End Property
        
        Public Property m_szCheckOutStatus() As String
            Get
                Return Me.m_szCheckOutStatusField
            End Get
            Set
                Me.m_szCheckOutStatusField = value
            End Set
        End Property
        
        Public Property m_szTransactionID() As String
            Get
                Return Me.m_szTransactionIDField
            End Get
            Set
                Me.m_szTransactionIDField = value
            End Set
        End Property
        
        Public Property m_dAmount() As Decimal
            Get
                Return Me.m_dAmountField
            End Get
            Set
                Me.m_dAmountField = value
            End Set
        End Property
        
        Public Property m_szCurrecyCode() As String
            Get
                Return Me.m_szCurrecyCodeField
            End Get
            Set
                Me.m_szCurrecyCodeField = value
            End Set
        End Property
        
        Public Property m_szTimeStamp() As String
            Get
                Return Me.m_szTimeStampField
            End Get
            Set
                Me.m_szTimeStampField = value
            End Set
        End Property
        
        Public Property m_szPayPalErrorID() As String
            Get
                Return Me.m_szPayPalErrorIDField
            End Get
            Set
                Me.m_szPayPalErrorIDField = value
            End Set
        End Property
        
        Public Property StoreID() As String
            Get
                Return Me.storeIDField
            End Get
            Set
                Me.storeIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes one location: name and internal name, postal address, phone, logo URL, display
    ''' message, coordinates, create and update dates, status, and several tab and gratuity
    ''' settings. Availability, Mobility, Formfactors, TabType, TabExtensionType and GratuityType
    ''' are all free text. The class checks none of them against a set of allowed values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.pelvivioonline.example/")>  _
    Public Class cPayPalLocationRec
        
        Private tabExtensionButtonTypeField As String
        
        ''' <summary>
        ''' CreateDate and UpdateDate are separate Dates with no ordering check, so an update
        ''' earlier than the creation is stored as given.
        ''' </summary>
        Private updateDateField As Date
        
        Private createDateField As Date
        
        Private statusField As String
        
        Private tabExtensionUrlField As String
        
        Private formfactorsField As String
        
        Private tabExtensionTypeField As String
        
        ''' <summary>
        ''' The duration is an Integer with no unit stated in this class. A missing element reads as
        ''' 0, which cannot be told apart from an explicit zero duration.
        ''' </summary>
        Private tabDurationField As Integer
        
        Private availabilityField As String
        
        Private tabTypeField As String
        
        Private gratuityTypeField As String
        
        ''' <summary>
        ''' The coordinates are Doubles with no range check. A missing element leaves 0, which is
        ''' also a valid coordinate, so absence cannot be detected from the value alone.
        ''' </summary>
        Private longitudeField As Double
        
        Private latitudeField As Double
        
        Private displayMessageField As String
        
        Private phoneNumberField As String
        
        Private logoURLField As String
        
        Private countryField As String
        
        Private postCodeField As String
        
        Private stateField As String
        
        Private cityField As String
        
        Private address2Field As String
        
        Private address1Field As String
        
        Private mobilityField As String
        
        Private idField As String
        
        Private nameField As String
        
        Private internalNameField As String
        
        Public Property TabExtensionButtonType() As String
            Get
                Return Me.tabExtensionButtonTypeField
            End Get
            Set
                Me.tabExtensionButtonTypeField = value
            End Set
        End Property
        
        Public Property UpdateDate() As Date
            Get
                Return Me.updateDateField
            End Get
            Set
                Me.updateDateField = value
            End Set
        End Property
        
        Public Property CreateDate() As Date
            Get
                Return Me.createDateField
            End Get
            Set
                Me.createDateField = value
            End Set
        End Property
        
        Public Property Status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property TabExtensionUrl() As String
            Get
                Return Me.tabExtensionUrlField
            End Get
            Set
                Me.tabExtensionUrlField = value
            End Set
        End Property
        
        Public Property Formfactors() As String
            Get
                Return Me.formfactorsField
            End Get
            Set
                Me.formfactorsField = value
            End Set
        End Property
        
        Public Property TabExtensionType() As String
            Get
                Return Me.tabExtensionTypeField
            End Get
            Set
                Me.tabExtensionTypeField = value
            End Set
        End Property
        
        Public Property TabDuration() As Integer
            Get
                Return Me.tabDurationField
            End Get
            Set
                Me.tabDurationField = value
            End Set
        End Property
        
        Public Property Availability() As String
            Get
                Return Me.availabilityField
            End Get
            Set
                Me.availabilityField = value
            End Set
        End Property
        
        Public Property TabType() As String
            Get
                Return Me.tabTypeField
            End Get
            Set
                Me.tabTypeField = value
            End Set
        End Property
        
        Public Property GratuityType() As String
            Get
                Return Me.gratuityTypeField
            End Get
            Set
                Me.gratuityTypeField = value
            End Set
        End Property
        
        Public Property Longitude() As Double
            Get
                Return Me.longitudeField
            End Get
            Set
                Me.longitudeField = value
            End Set
        End Property
        
        Public Property Latitude() As Double
            Get
                Return Me.latitudeField
            End Get
            Set
                Me.latitudeField = value
            End Set
        End Property
        
        Public Property DisplayMessage() As String
            Get
                Return Me.displayMessageField
            End Get
            Set
                Me.displayMessageField = value
            End Set
        End Property
        
        Public Property PhoneNumber() As String
            Get
                Return Me.phoneNumberField
            End Get
            Set
                Me.phoneNumberField = value
            End Set
        End Property
        
        Public Property LogoURL() As String
            Get
                Return Me.logoURLField
            End Get
            Set
                Me.logoURLField = value
            End Set
        End Property
        
        Public Property Country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
        
        Public Property PostCode() As String
            Get
                Return Me.postCodeField
            End Get
            Set
                Me.postCodeField = value
            End Set
        End Property
        
        Public Property State() As String
            Get
                Return Me.stateField
            End Get
            Set
                Me.stateField = value
            End Set
        End Property
        
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        Public Property Address2() As String
            Get
                Return Me.address2Field
            End Get
            Set
                Me.address2Field = value
            End Set
        End Property
        
        Public Property Address1() As String
            Get
                Return Me.address1Field
            End Get
            Set
                Me.address1Field = value
            End Set
        End Property
        
        Public Property Mobility() As String
            Get
                Return Me.mobilityField
            End Get
            Set
                Me.mobilityField = value
            End Set
        End Property
        
        Public Property ID() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' InternalName is kept apart from Name; both are plain text, and this class checks neither
        ''' for uniqueness nor for emptiness.
        ''' </summary>
        Public Property InternalName() As String
            Get
                Return Me.internalNameField
            End Get
            Set
                Me.internalNameField = value
            End Set
        End Property
    End Class
    
End Namespace
