' Holds the data classes that XmlSerializer reads from and writes to the web service's XML. Each
' class is a flat set of public read/write properties over private fields, with no logic of its
' own. Nine result classes open with the same m_bError and m_szError pair, and several nest record
' arrays: cGetPepperTransactionsResult holds cPepperTransaction records that each hold cTranItems
' lines, cGetPepperTabsResult holds cPepperCheckinRec records, and cPepperAwardRec is shared by
' the rewards and user-detail results. Property names become element names, so renaming, retyping
' or removing a property changes the XML the service must match. Option Strict Off lets narrowing
' conversions between these fields happen implicitly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PayPalWebService
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cGetAuthURLResult
        
        Inherits Object
        
        ''' <summary>
        ''' Backing store for m_bError. As in every result class here, it starts False and stays
        ''' False when the element is missing from the response, because XmlSerializer only calls a
        ''' setter for elements it finds.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        ''' <summary>
        ''' Backing store for m_szError. Unlike the Boolean beside it, it stays Nothing rather than
        ''' an empty string when its element is absent, so code reading it must allow for Nothing.
        ''' </summary>
        Private m_szErrorField As String
        
        ''' <summary>
        ''' The only payload member of cGetAuthURLResult. The class declares no constructor, so the
        ''' implicit parameterless one that XmlSerializer needs is present. Adding a constructor
        ''' with parameters would remove that implicit one unless a parameterless constructor is
        ''' also declared, and deserialization would then fail.
        ''' </summary>
        Private m_szURLField As String
        
        ''' <summary>
        ''' The property name is used verbatim as the XML element name, since no XmlElement
        ''' attribute overrides it. Renaming it to, say, HasError would make the serializer stop
        ''' reading the service's m_bError element and leave the value False.
        ''' </summary>
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                ' Setters here store the value as given, with no validation and no change
                ' notification. The class implements no interfaces, so data-bound controls are not
                ' told when a value changes.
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
        ''' Kept as a plain String. Nothing in this class checks that it is a well-formed URI, so a
        ''' consumer that needs one can parse it with Uri.TryCreate and handle the False case.
        ''' </summary>
        Public Property m_szURL() As String
            Get
                Return Me.m_szURLField
            End Get
            Set
                Me.m_szURLField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cPepperTransaction
        
        Inherits Object
        
        ''' <summary>
        ''' cPepperTransaction is one element of
        ''' cGetPepperTransactionsResult.m_arrPepperTransactions and in turn owns its own line
        ''' array, m_arrItems. A full read therefore walks the result, then each transaction, then
        ''' each cTranItems.
        ''' </summary>
        Private m_szTransactionIDField As String
        
        ''' <summary>
        ''' The timestamp is spread over four Integer fields, m_iTime, m_iDay, m_iMonth and m_iYear,
        ''' rather than one Date. The class never combines them, so any Date a caller needs has to
        ''' be built by reading all four.
        ''' </summary>
        Private m_iTimeField As Integer
        
        ''' <summary>
        ''' Each of these Integer setters accepts any 32-bit value. Nothing here checks that day and
        ''' month form a real calendar date, so a month of 13 passes through; DateSerial would roll
        ''' it into January of the following year.
        ''' </summary>
        Private m_iDayField As Integer
        
        Private m_iMonthField As Integer
        
        ''' <summary>
        ''' An XML value outside the Integer range makes XmlSerializer throw during deserialization
        ''' rather than store a truncated number. For example, 3000000000 exceeds the maximum of
        ''' 2147483647.
        ''' </summary>
        Private m_iYearField As Integer
        
        ''' <summary>
        ''' First and last names are separate strings, and either can be Nothing on its own when its
        ''' element is absent. Concatenating them with &amp; treats Nothing as an empty string, so
        ''' joining them raises no exception.
        ''' </summary>
        Private m_szFirstNameField As String
        
        Private m_szLastNameField As String
        
        ''' <summary>
        ''' Invoice and customer identifiers are held as strings, so leading zeros and non-numeric
        ''' characters in them are kept exactly as received.
        ''' </summary>
        Private m_szInvoiceIDField As String
        
        Private m_szCustomerIDField As String
        
        ''' <summary>
        ''' The three money values in this class are Double, so decimal fractions are approximated.
        ''' For example, adding 0.1 ten times gives 0.9999999999999999 rather than 1, which matters
        ''' if totals are compared for equality.
        ''' </summary>
        Private m_dTotalBalanceField As Double
        
        ''' <summary>
        ''' m_dSalValue and m_dRefundValue are stored independently of m_dTotalBalance. Nothing in
        ''' the class derives one from the others, so each holds exactly what the service sent or
        ''' the caller set.
        ''' </summary>
        Private m_dSalValueField As Double
        
        Private m_dRefundValueField As Double
        
        ''' <summary>
        ''' Serializes as a wrapper element named m_arrItems holding one child element per item,
        ''' named after the item type. When the wrapper is missing, the field stays Nothing, so a
        ''' For Each over it throws NullReferenceException unless it is checked first.
        ''' </summary>
        Private m_arrItemsField() As cTranItems
        
        Public Property m_szTransactionID() As String
            Get
                Return Me.m_szTransactionIDField
            End Get
            Set
                Me.m_szTransactionIDField = value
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
        
        Public Property m_szInvoiceID() As String
            Get
                Return Me.m_szInvoiceIDField
            End Get
            Set
                Me.m_szInvoiceIDField = value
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
        
        Public Property m_arrItems() As cTranItems()
            Get
                ' The getter and setter hand over the same array reference without copying it.
                ' Changing an element through a returned array therefore also changes the one this
                ' transaction holds.
                Return Me.m_arrItemsField
            End Get
            Set
                Me.m_arrItemsField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cTranItems
        
        Inherits Object
        
        ''' <summary>
        ''' Each child element of a transaction's m_arrItems is read into one cTranItems instance.
        ''' Quantity times m_dUnitPrice yields a Decimal, and storing that product in the Double
        ''' m_dTotalValue converts it and can lose exactness.
        ''' </summary>
        Private m_iQtyField As Integer
        
        Private m_szNameField As String
        
        Private m_szDescriptionField As String
        
        ''' <summary>
        ''' The one Decimal among these amounts. It serializes as xs:decimal, so a value such as
        ''' 0.10 round-trips exactly. Assigning a Double to it is a narrowing conversion that Option
        ''' Strict Off allows silently, and it throws OverflowException for NaN or for values beyond
        ''' Decimal's range.
        ''' </summary>
        Private m_dUnitPriceField As Decimal
        
        Private m_szTaxNameField As String
        
        ''' <summary>
        ''' Stored as given, with no scaling. The class does not compute m_dTax from this rate, so
        ''' the two values arrive independently and may disagree.
        ''' </summary>
        Private m_dTaxRateField As Double
        
        ''' <summary>
        ''' m_lLineType and m_lOffset are 64-bit Long values serialized as xs:long. Reading either
        ''' into an Integer narrows implicitly under Option Strict Off and throws OverflowException
        ''' above 2147483647.
        ''' </summary>
        Private m_lLineTypeField As Long
        
        Private m_lOffsetField As Long
        
        ''' <summary>
        ''' m_dTotalValue and m_dTax are independent Doubles. The class keeps no rule tying them to
        ''' m_iQty, m_dUnitPrice or m_dTaxRate, so a consumer that needs them to agree has to check
        ''' that itself.
        ''' </summary>
        Private m_dTotalValueField As Double
        
        Private m_dTaxField As Double
        
        Public Property m_iQty() As Integer
            Get
                Return Me.m_iQtyField
            End Get
            Set
                Me.m_iQtyField = value
            End Set
        End Property
        
        Public Property m_szName() As String
            Get
                Return Me.m_szNameField
            End Get
            Set
                Me.m_szNameField = value
            End Set
        End Property
        
        Public Property m_szDescription() As String
            Get
                Return Me.m_szDescriptionField
            End Get
            Set
                Me.m_szDescriptionField = value
            End Set
        End Property
        
        Public Property m_dUnitPrice() As Decimal
            Get
                Return Me.m_dUnitPriceField
            End Get
            Set
                Me.m_dUnitPriceField = value
            End Set
        End Property
        
        Public Property m_szTaxName() As String
            Get
                Return Me.m_szTaxNameField
            End Get
            Set
                Me.m_szTaxNameField = value
            End Set
        End Property
        
        Public Property m_dTaxRate() As Double
            Get
                Return Me.m_dTaxRateField
            End Get
            Set
                Me.m_dTaxRateField = value
            End Set
        End Property
        
        Public Property m_lLineType() As Long
            Get
                Return Me.m_lLineTypeField
            End Get
            Set
                Me.m_lLineTypeField = value
            End Set
        End Property
        
        Public Property m_lOffset() As Long
            Get
                Return Me.m_lOffsetField
            End Get
            Set
                Me.m_lOffsetField = value
            End Set
        End Property
        
        Public Property m_dTotalValue() As Double
            Get
                Return Me.m_dTotalValueField
            End Get
            Set
                Me.m_dTotalValueField = value
            End Set
        End Property
        
        Public Property m_dTax() As Double
            Get
                Return Me.m_dTaxField
            End Get
            Set
                Me.m_dTaxField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cGetPepperTransactionsResult
        
        Inherits Object
        
        ''' <summary>
        ''' The error pair and the transaction array are separate elements. A response can hold
        ''' both, either or neither, and nothing here enforces that one excludes the other.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' XmlSerializer builds this whole nested graph in one pass when it reads the result: every
        ''' transaction together with every item array inside it.
        ''' </summary>
        Private m_arrPepperTransactionsField() As cPepperTransaction
        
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
        
        Public Property m_arrPepperTransactions() As cPepperTransaction()
            Get
                ' Reading Length through this property throws NullReferenceException when no
                ' transactions element came back, so test IsNot Nothing before counting. An empty
                ' wrapper element instead gives an array of length 0.
                Return Me.m_arrPepperTransactionsField
            End Get
            Set
                Me.m_arrPepperTransactionsField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cPepperEndTransactionDetailsResult
        
        Inherits Object
        
        ''' <summary>
        ''' This result has only the error pair, so m_bError and m_szError are all a caller can read
        ''' from it; there is no identifier or other payload.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' This pair matches the one in the other result classes in name and type, but the classes
        ''' share no base type or interface. Code that handles the pair generically must repeat
        ''' itself per class or use reflection.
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
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cMakePepperPaymentResult
        
        Inherits Object
        
        ''' <summary>
        ''' The widest record here. It combines the error pair with identifiers, amounts, loyalty
        ''' counts, status strings and three Date stamps, and the serializer fills each one
        ''' independently from its own response element.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_szIDField As String
        
        ''' <summary>
        ''' These identifiers end in Id with a lower-case d, while some other classes use ID. XML
        ''' names are case-sensitive, so m_szTenantId here is a different element from m_szTenantID
        ''' in cPepperAwardRec.
        ''' </summary>
        Private m_szTenantIdField As String
        
        Private m_szUserIdField As String
        
        Private m_szLocationIdField As String
        
        Private m_szRegisterIdField As String
        
        ''' <summary>
        ''' The four Double totals are stored as received and no method relates them. For example,
        ''' m_dTotalToPay is not computed here from m_dTotalPrice or m_dTotalPayment.
        ''' </summary>
        Private m_dTotalPriceField As Double
        
        Private m_dTotalTaxField As Double
        
        Private m_dTotalPaymentField As Double
        
        Private m_dTotalToPayField As Double
        
        ''' <summary>
        ''' Loyalty counts are Long, unlike the Integer counters in cPepperAwardRec. Copying one
        ''' into those fields narrows the value and overflows above 2147483647.
        ''' </summary>
        Private m_loyaltyEarnedField As Long
        
        Private m_loyaltyBurnedField As Long
        
        ''' <summary>
        ''' m_szType, m_szState and m_szPaymentType are plain strings rather than enumerations, so
        ''' any value the service sends is accepted without checking.
        ''' </summary>
        Private m_szTypeField As String
        
        Private m_szStateField As String
        
        Private m_szFullNameField As String
        
        Private m_szPaymentTypeField As String
        
        Private m_szShortCodeField As String
        
        ''' <summary>
        ''' Each Date property serializes as xs:dateTime. When its element is missing, it stays at
        ''' Date.MinValue, the default for Date, so that value signals absence; in Visual Basic,
        ''' comparing it with Nothing using = gives True.
        ''' </summary>
        Private m_dtDateField As Date
        
        Private m_dtUpdatedField As Date
        
        ''' <summary>
        ''' Nothing here orders m_dtCreated before m_dtUpdated or converts between time zones. Each
        ''' Date holds whatever the serializer parsed or the caller set.
        ''' </summary>
        Private m_dtCreatedField As Date
        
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
        
        Public Property m_szID() As String
            Get
                Return Me.m_szIDField
            End Get
            Set
                Me.m_szIDField = value
            End Set
        End Property
        
        Public Property m_szTenantId() As String
            Get
                Return Me.m_szTenantIdField
            End Get
            Set
                Me.m_szTenantIdField = value
            End Set
        End Property
        
        Public Property m_szUserId() As String
            Get
                Return Me.m_szUserIdField
            End Get
            Set
                Me.m_szUserIdField = value
            End Set
        End Property
        
        Public Property m_szLocationId() As String
            Get
                Return Me.m_szLocationIdField
            End Get
            Set
                Me.m_szLocationIdField = value
            End Set
        End Property
        
        Public Property m_szRegisterId() As String
            Get
                Return Me.m_szRegisterIdField
            End Get
            Set
                Me.m_szRegisterIdField = value
            End Set
        End Property
        
        Public Property m_dTotalPrice() As Double
            Get
                Return Me.m_dTotalPriceField
            End Get
            Set
                Me.m_dTotalPriceField = value
            End Set
        End Property
        
        Public Property m_dTotalTax() As Double
            Get
                Return Me.m_dTotalTaxField
            End Get
            Set
                Me.m_dTotalTaxField = value
            End Set
        End Property
        
        Public Property m_dTotalPayment() As Double
            Get
                Return Me.m_dTotalPaymentField
            End Get
            Set
                Me.m_dTotalPaymentField = value
            End Set
        End Property
        
        Public Property m_dTotalToPay() As Double
            Get
                Return Me.m_dTotalToPayField
            End Get
            Set
                Me.m_dTotalToPayField = value
            End Set
        End Property
        
        Public Property m_loyaltyEarned() As Long
            Get
                Return Me.m_loyaltyEarnedField
            End Get
            Set
                Me.m_loyaltyEarnedField = value
            End Set
        End Property
        
        Public Property m_loyaltyBurned() As Long
            Get
                Return Me.m_loyaltyBurnedField
            End Get
            Set
                Me.m_loyaltyBurnedField = value
            End Set
        End Property
        
        Public Property m_szType() As String
            Get
                Return Me.m_szTypeField
            End Get
            Set
                Me.m_szTypeField = value
            End Set
        End Property
        
        Public Property m_szState() As String
            Get
                Return Me.m_szStateField
            End Get
            Set
                Me.m_szStateField = value
            End Set
        End Property
        
        Public Property m_szFullName() As String
            Get
                Return Me.m_szFullNameField
            End Get
            Set
                Me.m_szFullNameField = value
            End Set
        End Property
        
        Public Property m_szPaymentType() As String
            Get
                Return Me.m_szPaymentTypeField
            End Get
            Set
                Me.m_szPaymentTypeField = value
            End Set
        End Property
        
        Public Property m_szShortCode() As String
            Get
                Return Me.m_szShortCodeField
            End Get
            Set
                Me.m_szShortCodeField = value
            End Set
        End Property
        
        Public Property m_dtDate() As Date
            Get
                Return Me.m_dtDateField
            End Get
            Set
                Me.m_dtDateField = value
            End Set
        End Property
        
        Public Property m_dtUpdated() As Date
            Get
                Return Me.m_dtUpdatedField
            End Get
            Set
                Me.m_dtUpdatedField = value
            End Set
        End Property
        
        Public Property m_dtCreated() As Date
            Get
                Return Me.m_dtCreatedField
            End Get
            Set
                Me.m_dtCreatedField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cGetPepperUserRewardsResult
        
        Inherits Object
        
        ''' <summary>
        ''' Awards come back as cPepperAwardRec records, the same type that
        ''' cGetPepperUserDetailResult.m_arrAwards uses. A change to cPepperAwardRec therefore
        ''' alters the XML mapping of both responses at once.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        ''' <summary>
        ''' The Serializable attribute lets field-based formatters, unlike XmlSerializer, save
        ''' private fields such as this one by field name. Renaming a backing field changes that
        ''' form, while renaming a property changes the XML form.
        ''' </summary>
        Private m_szErrorField As String
        
        Private m_arrAwardsField() As cPepperAwardRec
        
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
        
        Public Property m_arrAwards() As cPepperAwardRec()
            Get
                Return Me.m_arrAwardsField
            End Get
            Set
                Me.m_arrAwardsField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cPepperAwardRec
        
        Inherits Object
        
        ''' <summary>
        ''' One award record. Its four Integer counters, m_iAvailable, m_iCurrent, m_iLimit and
        ''' m_iRemainder, are stored separately and never derived from one another in this class.
        ''' </summary>
        Private m_szIDField As String
        
        ''' <summary>
        ''' None of these classes overrides Equals or GetHashCode. Two cPepperAwardRec objects with
        ''' identical values compare unequal, and a set or dictionary keyed on them will not merge
        ''' duplicates by content.
        ''' </summary>
        Private m_szTenantIDField As String
        
        Private m_szUserIDField As String
        
        Private m_szPerkIDField As String
        
        Private m_szTypeField As String
        
        Private m_iAvailableField As Integer
        
        ''' <summary>
        ''' Arithmetic a caller does across these counters runs in Integer. For example, subtracting
        ''' m_iCurrent from m_iLimit throws OverflowException when the result leaves the 32-bit
        ''' range, as 2147483647 minus -1 does.
        ''' </summary>
        Private m_iCurrentField As Integer
        
        Private m_iLimitField As Integer
        
        Private m_iRemainderField As Integer
        
        Private m_szRedemptionTypeField As String
        
        ''' <summary>
        ''' Held as an ordinary String, with no encoding or masking in the class. XmlSerializer
        ''' writes it out as element text, escaping characters such as &lt; and &amp; on the way out
        ''' and restoring them on the way in.
        ''' </summary>
        Private m_szRedemptionTokenField As String
        
        Private m_szStateField As String
        
        ''' <summary>
        ''' Priority defaults to 0, so an award whose priority element is missing cannot be told
        ''' apart from one sent with 0.
        ''' </summary>
        Private m_iPriorityField As Integer
        
        Public Property m_szID() As String
            Get
                Return Me.m_szIDField
            End Get
            Set
                Me.m_szIDField = value
            End Set
        End Property
        
        Public Property m_szTenantID() As String
            Get
                Return Me.m_szTenantIDField
            End Get
            Set
                Me.m_szTenantIDField = value
            End Set
        End Property
        
        Public Property m_szUserID() As String
            Get
                Return Me.m_szUserIDField
            End Get
            Set
                Me.m_szUserIDField = value
            End Set
        End Property
        
        Public Property m_szPerkID() As String
            Get
                Return Me.m_szPerkIDField
            End Get
            Set
                Me.m_szPerkIDField = value
            End Set
        End Property
        
        Public Property m_szType() As String
            Get
                Return Me.m_szTypeField
            End Get
            Set
                Me.m_szTypeField = value
            End Set
        End Property
        
        Public Property m_iAvailable() As Integer
            Get
                Return Me.m_iAvailableField
            End Get
            Set
                Me.m_iAvailableField = value
            End Set
        End Property
        
        Public Property m_iCurrent() As Integer
            Get
                Return Me.m_iCurrentField
            End Get
            Set
                Me.m_iCurrentField = value
            End Set
        End Property
        
        Public Property m_iLimit() As Integer
            Get
                Return Me.m_iLimitField
            End Get
            Set
                Me.m_iLimitField = value
            End Set
        End Property
        
        Public Property m_iRemainder() As Integer
            Get
                Return Me.m_iRemainderField
            End Get
            Set
                Me.m_iRemainderField = value
            End Set
        End Property
        
        Public Property m_szRedemptionType() As String
            Get
                Return Me.m_szRedemptionTypeField
            End Get
            Set
                Me.m_szRedemptionTypeField = value
            End Set
        End Property
        
        Public Property m_szRedemptionToken() As String
            Get
                Return Me.m_szRedemptionTokenField
            End Get
            Set
                Me.m_szRedemptionTokenField = value
            End Set
        End Property
        
        Public Property m_szState() As String
            Get
                Return Me.m_szStateField
            End Get
            Set
                Me.m_szStateField = value
            End Set
        End Property
        
        Public Property m_iPriority() As Integer
            Get
                Return Me.m_iPriorityField
            End Get
            Set
                Me.m_iPriorityField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cPepperLocation
        
        Inherits Object
        
        ''' <summary>
        ''' A record of two strings, used as the element type of
        ''' cGetPepperUserDetailResult.m_arrFavoriteLocations.
        ''' </summary>
        Private m_szLocationField As String
        
        ''' <summary>
        ''' Because the class is Partial, another declaration of cPepperLocation can add members.
        ''' Any public read/write property added that way is serialized too and produces an extra
        ''' element in the XML.
        ''' </summary>
        Private m_szDescriptionField As String
        
        Public Property m_szLocation() As String
            Get
                Return Me.m_szLocationField
            End Get
            Set
                Me.m_szLocationField = value
            End Set
        End Property
        
        Public Property m_szDescription() As String
            Get
                Return Me.m_szDescriptionField
            End Get
            Set
                Me.m_szDescriptionField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cGetPepperUserDetailResult
        
        Inherits Object
        
        ''' <summary>
        ''' Aggregates one user's profile: the error pair, identity strings, a favourite-location
        ''' array, money and points values, several flags, a creation Date, and the same
        ''' cPepperAwardRec array type as the rewards result.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_szIDField As String
        
        Private m_szFirstNameField As String
        
        Private m_szLastNameField As String
        
        Private m_szFullNameField As String
        
        Private m_szStateField As String
        
        Private m_szTenantIDField As String
        
        ''' <summary>
        ''' Nothing and an empty array produce different XML here. Nothing omits the
        ''' m_arrFavoriteLocations element, while an empty array writes it with no cPepperLocation
        ''' children.
        ''' </summary>
        Private m_arrFavoriteLocationsField() As cPepperLocation
        
        ''' <summary>
        ''' m_dBalanceField and m_bBalanceField are both Double and map to two distinct elements,
        ''' m_dBalance and m_bBalance. They are not linked, so setting one leaves the other
        ''' unchanged.
        ''' </summary>
        Private m_dBalanceField As Double
        
        Private m_lPointsField As Long
        
        ''' <summary>
        ''' The element name keeps the capital S in m_bSubScribed. Because XML matching is
        ''' case-sensitive, an element spelled m_bSubscribed would be ignored and the flag left
        ''' False.
        ''' </summary>
        Private m_bSubScribedField As Boolean
        
        Private m_bBalanceField As Double
        
        Private m_bIsRegisteredForPushNotificationsField As Boolean
        
        Private m_bReviewCandidateField As Boolean
        
        ''' <summary>
        ''' Each Boolean flag defaults to False, so an absent element and an explicit false read the
        ''' same. As element text, the serializer accepts true, false, 1 and 0.
        ''' </summary>
        Private m_bHasPhotoField As Boolean
        
        Private m_dtCreatedField As Date
        
        Private m_bHasPaymentCardField As Boolean
        
        Private m_bDemoField As Boolean
        
        ''' <summary>
        ''' Kept as a single String; this class does not parse its contents.
        ''' </summary>
        Private m_szTokensActivationField As String
        
        ''' <summary>
        ''' Same element type as cGetPepperUserRewardsResult.m_arrAwards, so award records from
        ''' either response can be handled by one routine.
        ''' </summary>
        Private m_arrAwardsField() As cPepperAwardRec
        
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
        
        Public Property m_szID() As String
            Get
                Return Me.m_szIDField
            End Get
            Set
                Me.m_szIDField = value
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
        
        Public Property m_szFullName() As String
            Get
                Return Me.m_szFullNameField
            End Get
            Set
                Me.m_szFullNameField = value
            End Set
        End Property
        
        Public Property m_szState() As String
            Get
                Return Me.m_szStateField
            End Get
            Set
                Me.m_szStateField = value
            End Set
        End Property
        
        Public Property m_szTenantID() As String
            Get
                Return Me.m_szTenantIDField
            End Get
            Set
                Me.m_szTenantIDField = value
            End Set
        End Property
        
        Public Property m_arrFavoriteLocations() As cPepperLocation()
            Get
                Return Me.m_arrFavoriteLocationsField
            End Get
            Set
                Me.m_arrFavoriteLocationsField = value
            End Set
        End Property
        
        Public Property m_dBalance() As Double
            Get
                Return Me.m_dBalanceField
            End Get
            Set
                Me.m_dBalanceField = value
            End Set
        End Property
        
        Public Property m_lPoints() As Long
            Get
                Return Me.m_lPointsField
            End Get
            Set
                Me.m_lPointsField = value
            End Set
        End Property
        
        Public Property m_bSubScribed() As Boolean
            Get
                Return Me.m_bSubScribedField
            End Get
            Set
                Me.m_bSubScribedField = value
            End Set
        End Property
        
        Public Property m_bBalance() As Double
            Get
                Return Me.m_bBalanceField
            End Get
            Set
                Me.m_bBalanceField = value
            End Set
        End Property
        
        Public Property m_bIsRegisteredForPushNotifications() As Boolean
            Get
                Return Me.m_bIsRegisteredForPushNotificationsField
            End Get
            Set
                Me.m_bIsRegisteredForPushNotificationsField = value
            End Set
        End Property
        
        Public Property m_bReviewCandidate() As Boolean
            Get
                Return Me.m_bReviewCandidateField
            End Get
            Set
                Me.m_bReviewCandidateField = value
            End Set
        End Property
        
        Public Property m_bHasPhoto() As Boolean
            Get
                Return Me.m_bHasPhotoField
            End Get
            Set
                Me.m_bHasPhotoField = value
            End Set
        End Property
        
        Public Property m_dtCreated() As Date
            Get
                Return Me.m_dtCreatedField
            End Get
            Set
                Me.m_dtCreatedField = value
            End Set
        End Property
        
        Public Property m_bHasPaymentCard() As Boolean
            Get
                Return Me.m_bHasPaymentCardField
            End Get
            Set
                Me.m_bHasPaymentCardField = value
            End Set
        End Property
        
        Public Property m_bDemo() As Boolean
            Get
                Return Me.m_bDemoField
            End Get
            Set
                Me.m_bDemoField = value
            End Set
        End Property
        
        Public Property m_szTokensActivation() As String
            Get
                Return Me.m_szTokensActivationField
            End Get
            Set
                Me.m_szTokensActivationField = value
            End Set
        End Property
        
        Public Property m_arrAwards() As cPepperAwardRec()
            Get
                Return Me.m_arrAwardsField
            End Get
            Set
                Me.m_arrAwardsField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cPepperCheckinRec
        
        Inherits Object
        
        ''' <summary>
        ''' One check-in record inside cGetPepperTabsResult.m_arrCheckins. Besides strings and two
        ''' Dates, it can carry a photo as raw bytes in m_arrPhotoBytes or as a URL string in
        ''' m_szPhotoURL, and the class requires neither to be set.
        ''' </summary>
        Private m_szTriggerField As String
        
        Private m_szTypeField As String
        
        Private m_szUserIdField As String
        
        Private m_szLocationIDField As String
        
        Private m_szTenantIdField As String
        
        Private m_szLocationTitleField As String
        
        Private m_szUserFullNameField As String
        
        ''' <summary>
        ''' The lower-case id gives the element name m_szid, which differs from the m_szID used by
        ''' other classes. Element matching is case-sensitive, so the two spellings are not
        ''' interchangeable.
        ''' </summary>
        Private m_szidField As String
        
        Private m_szStateField As String
        
        Private m_dtUpdatedField As Date
        
        Private m_dtCreatedField As Date
        
        ''' <summary>
        ''' Raw bytes held by reference. The getter returns this same array, so editing it in place
        ''' changes the record and whatever is serialized from it later.
        ''' </summary>
        Private m_arrPhotoBytesField() As Byte
        
        Private m_szPhotoURLField As String
        
        Public Property m_szTrigger() As String
            Get
                ' DebuggerStepThrough on the class makes step-into pass over these one-line
                ' accessors.
                Return Me.m_szTriggerField
            End Get
            Set
                Me.m_szTriggerField = value
            End Set
        End Property
        
        Public Property m_szType() As String
            Get
                Return Me.m_szTypeField
            End Get
            Set
                Me.m_szTypeField = value
            End Set
        End Property
        
        Public Property m_szUserId() As String
            Get
                Return Me.m_szUserIdField
            End Get
            Set
                Me.m_szUserIdField = value
            End Set
        End Property
        
        Public Property m_szLocationID() As String
            Get
                Return Me.m_szLocationIDField
            End Get
            Set
                Me.m_szLocationIDField = value
            End Set
        End Property
        
        Public Property m_szTenantId() As String
            Get
                Return Me.m_szTenantIdField
            End Get
            Set
                Me.m_szTenantIdField = value
            End Set
        End Property
        
        Public Property m_szLocationTitle() As String
            Get
                Return Me.m_szLocationTitleField
            End Get
            Set
                Me.m_szLocationTitleField = value
            End Set
        End Property
        
        Public Property m_szUserFullName() As String
            Get
                Return Me.m_szUserFullNameField
            End Get
            Set
                Me.m_szUserFullNameField = value
            End Set
        End Property
        
        Public Property m_szid() As String
            Get
                Return Me.m_szidField
            End Get
            Set
                Me.m_szidField = value
            End Set
        End Property
        
        Public Property m_szState() As String
            Get
                Return Me.m_szStateField
            End Get
            Set
                Me.m_szStateField = value
            End Set
        End Property
        
        Public Property m_dtUpdated() As Date
            Get
                Return Me.m_dtUpdatedField
            End Get
            Set
                Me.m_dtUpdatedField = value
            End Set
        End Property
        
        Public Property m_dtCreated() As Date
            Get
                Return Me.m_dtCreatedField
            End Get
            Set
                Me.m_dtCreatedField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Writes the bytes as base64 text, four characters for each started group of three bytes.
        ''' A 10-byte array becomes 16 characters, and a photo grows by about a third in the XML; on
        ''' reading, the text is decoded into a new array.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property m_arrPhotoBytes() As Byte()
            Get
                Return Me.m_arrPhotoBytesField
            End Get
            Set
                Me.m_arrPhotoBytesField = value
            End Set
        End Property
        
        Public Property m_szPhotoURL() As String
            Get
                Return Me.m_szPhotoURLField
            End Get
            Set
                Me.m_szPhotoURLField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cGetPepperTabsResult
        
        Inherits Object
        
        ''' <summary>
        ''' Besides the error pair, this result returns several strings, the check-in array and
        ''' m_dCallTime. The class only stores these values and performs no request itself.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' Held as a plain String. Anything that writes this object out, whether through XML or the
        ''' field-based Serializable path, includes this value as is.
        ''' </summary>
        Private m_szAuthHeaderField As String
        
        Private m_szURLField As String
        
        Private m_szAppXIDField As String
        
        Private m_szPepperLocationIDField As String
        
        ''' <summary>
        ''' Each check-in may carry a base64 photo, so the XML for this array grows with every photo
        ''' it includes.
        ''' </summary>
        Private m_arrCheckinsField() As cPepperCheckinRec
        
        ''' <summary>
        ''' A Double that is stored as set and not computed in this class.
        ''' </summary>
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
        
        Public Property m_szAuthHeader() As String
            Get
                Return Me.m_szAuthHeaderField
            End Get
            Set
                Me.m_szAuthHeaderField = value
            End Set
        End Property
        
        Public Property m_szURL() As String
            Get
                Return Me.m_szURLField
            End Get
            Set
                Me.m_szURLField = value
            End Set
        End Property
        
        Public Property m_szAppXID() As String
            Get
                Return Me.m_szAppXIDField
            End Get
            Set
                Me.m_szAppXIDField = value
            End Set
        End Property
        
        Public Property m_szPepperLocationID() As String
            Get
                Return Me.m_szPepperLocationIDField
            End Get
            Set
                Me.m_szPepperLocationIDField = value
            End Set
        End Property
        
        Public Property m_arrCheckins() As cPepperCheckinRec()
            Get
                Return Me.m_arrCheckinsField
            End Get
            Set
                Me.m_arrCheckinsField = value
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
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cSetUpLocationResult
        
        Inherits Object
        
        ''' <summary>
        ''' A flat record of address, contact, coordinate and tab settings. Each property is stored
        ''' independently, with no validation in any setter.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        Private m_eOpenTypeField As eNumOpenType
        
        Private m_szNameField As String
        
        Private m_szIDField As String
        
        Private m_szInternalNameField As String
        
        Private m_szMobilityField As String
        
        Private m_szAddress1Field As String
        
        Private m_szAddress2Field As String
        
        Private m_szCityField As String
        
        Private m_szStateField As String
        
        Private m_szPostCodeField As String
        
        Private m_szCountryField As String
        
        Private m_szLogoURLField As String
        
        Private m_szPhoneNumberField As String
        
        ''' <summary>
        ''' Coordinates are Doubles with no range check. The setters accept any value, including
        ''' NaN, which XmlSerializer writes as the text NaN.
        ''' </summary>
        Private m_dLatitudeField As Double
        
        Private m_dLongitudeField As Double
        
        Private m_szTabTypeField As String
        
        Private m_szGratuityTypeField As String
        
        Private m_iTabDurationField As Integer
        
        Private m_bNewRecordField As Boolean
        
        ''' <summary>
        ''' The only field here without the m_ prefix. The property name, not the field name,
        ''' becomes the XML element, so the element is Availability.
        ''' </summary>
        Private availabilityField As String
        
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
        
        Public Property m_eOpenType() As eNumOpenType
            Get
                Return Me.m_eOpenTypeField
            End Get
            Set
                Me.m_eOpenTypeField = value
            End Set
        End Property
        
        Public Property m_szName() As String
            Get
                Return Me.m_szNameField
            End Get
            Set
                Me.m_szNameField = value
            End Set
        End Property
        
        Public Property m_szID() As String
            Get
                Return Me.m_szIDField
            End Get
            Set
                Me.m_szIDField = value
            End Set
        End Property
        
        Public Property m_szInternalName() As String
            Get
                Return Me.m_szInternalNameField
            End Get
            Set
                Me.m_szInternalNameField = value
            End Set
        End Property
        
        Public Property m_szMobility() As String
            Get
                Return Me.m_szMobilityField
            End Get
            Set
                Me.m_szMobilityField = value
            End Set
        End Property
        
        Public Property m_szAddress1() As String
            Get
                Return Me.m_szAddress1Field
            End Get
            Set
                Me.m_szAddress1Field = value
            End Set
        End Property
        
        Public Property m_szAddress2() As String
            Get
                Return Me.m_szAddress2Field
            End Get
            Set
                Me.m_szAddress2Field = value
            End Set
        End Property
        
        Public Property m_szCity() As String
            Get
                Return Me.m_szCityField
            End Get
            Set
                Me.m_szCityField = value
            End Set
        End Property
        
        Public Property m_szState() As String
            Get
                Return Me.m_szStateField
            End Get
            Set
                Me.m_szStateField = value
            End Set
        End Property
        
        Public Property m_szPostCode() As String
            Get
                Return Me.m_szPostCodeField
            End Get
            Set
                Me.m_szPostCodeField = value
            End Set
        End Property
        
        Public Property m_szCountry() As String
            Get
                Return Me.m_szCountryField
            End Get
            Set
                Me.m_szCountryField = value
            End Set
        End Property
        
        Public Property m_szLogoURL() As String
            Get
                Return Me.m_szLogoURLField
            End Get
            Set
                Me.m_szLogoURLField = value
            End Set
        End Property
        
        Public Property m_szPhoneNumber() As String
            Get
                Return Me.m_szPhoneNumberField
            End Get
            Set
                Me.m_szPhoneNumberField = value
            End Set
        End Property
        
        Public Property m_dLatitude() As Double
            Get
                Return Me.m_dLatitudeField
            End Get
            Set
                Me.m_dLatitudeField = value
            End Set
        End Property
        
        Public Property m_dLongitude() As Double
            Get
                Return Me.m_dLongitudeField
            End Get
            Set
                Me.m_dLongitudeField = value
            End Set
        End Property
        
        Public Property m_szTabType() As String
            Get
                Return Me.m_szTabTypeField
            End Get
            Set
                Me.m_szTabTypeField = value
            End Set
        End Property
        
        Public Property m_szGratuityType() As String
            Get
                Return Me.m_szGratuityTypeField
            End Get
            Set
                Me.m_szGratuityTypeField = value
            End Set
        End Property
        
        Public Property m_iTabDuration() As Integer
            Get
                Return Me.m_iTabDurationField
            End Get
            Set
                Me.m_iTabDurationField = value
            End Set
        End Property
        
        Public Property m_bNewRecord() As Boolean
            Get
                Return Me.m_bNewRecordField
            End Get
            Set
                Me.m_bNewRecordField = value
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
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cDeleteItemResult
        
        Inherits Object
        
        ''' <summary>
        ''' Like cPepperEndTransactionDetailsResult, this result carries only the error pair, so
        ''' m_bError and m_szError are all a caller can read from it.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' No accessor in any of these classes takes a lock. An instance shared between threads
        ''' gives no ordering guarantee between one thread's sets and another's gets.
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
    End Class
    
End Namespace
