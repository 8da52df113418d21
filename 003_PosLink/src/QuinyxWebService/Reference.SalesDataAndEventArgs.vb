' Defines the SOAP-encoded data contracts and the asynchronous completion types used to exchange
' forecasts, sales figures, time records and admin group relations with a remote web service, plus
' event handler delegates in three service namespaces. The four data classes are plain property
' bags. Each public property name becomes the XML element name, and SoapTypeAttribute places every
' type in the service's SOAP namespace. Each CompletedEventArgs class is built from the Object
' array of a finished call. Its Result property first rethrows any stored error or cancellation,
' then casts the first array slot to the typed result. The delegates fix the signature that
' completion events are raised with, so a handler receives one of these argument objects.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace QuinyxWebService
    
    ''' <summary>
    ''' Data contract for one forecast row. No element-name overrides are given, so each public
    ''' property name is sent exactly as written, and renaming a property changes the wire format.
    ''' Serializable also allows runtime serialization of instances. DebuggerStepThrough makes the
    ''' debugger step over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class Forecast
        
        ''' <summary>
        ''' An Integer with no Specified companion, so it is always written. An object whose id was
        ''' never assigned sends 0.
        ''' </summary>
        Private idField As Integer
        
        ''' <summary>
        ''' Backing value for forecastDate. Because of the DataType on that property, only the date
        ''' part survives serialization.
        ''' </summary>
        Private forecastDateField As Date
        
        ''' <summary>
        ''' Set independently of the twenty-four slot fields below. Nothing in this class computes
        ''' it from those slots or checks it against them.
        ''' </summary>
        Private salesTotalField As Decimal
        
        ''' <summary>
        ''' A reference type, so an unset instance holds Nothing, unlike the value-typed fields
        ''' around it, which default to zero.
        ''' </summary>
        Private commentsField As String
        
        ''' <summary>
        ''' First of twenty-four Decimal slots named by consecutive two-digit pairs, 00_01 through
        ''' 23_24. Each slot is a separate field and property, with no array or index. Code that
        ''' walks all slots must name each one, and adding a slot means a new field, property and
        ''' element name on the wire.
        ''' </summary>
        Private forecast00_01Field As Decimal
        
        Private forecast01_02Field As Decimal
        
        Private forecast02_03Field As Decimal
        
        Private forecast03_04Field As Decimal
        
        Private forecast04_05Field As Decimal
        
        Private forecast05_06Field As Decimal
        
        Private forecast06_07Field As Decimal
        
        Private forecast07_08Field As Decimal
        
        Private forecast08_09Field As Decimal
        
        Private forecast09_10Field As Decimal
        
        Private forecast10_11Field As Decimal
        
        Private forecast11_12Field As Decimal
        
        Private forecast12_13Field As Decimal
        
        Private forecast13_14Field As Decimal
        
        Private forecast14_15Field As Decimal
        
        Private forecast15_16Field As Decimal
        
        Private forecast16_17Field As Decimal
        
        Private forecast17_18Field As Decimal
        
        Private forecast18_19Field As Decimal
        
        Private forecast19_20Field As Decimal
        
        Private forecast20_21Field As Decimal
        
        Private forecast21_22Field As Decimal
        
        Private forecast22_23Field As Decimal
        
        Private forecast23_24Field As Decimal
        
        ''' <summary>
        ''' Paired with sectionIdFieldSpecified by the serializer's Specified naming convention,
        ''' which uses that flag to decide whether this value is written at all.
        ''' </summary>
        Private sectionIdField As Integer
        
        ''' <summary>
        ''' Starts False, so setting sectionId without also setting sectionIdSpecified to True sends
        ''' nothing. For example, sectionId = 7 with the flag left False produces no sectionId
        ''' element.
        ''' </summary>
        Private sectionIdFieldSpecified As Boolean
        
        ''' <summary>
        ''' A Date with no DataType override, so unlike forecastDate it keeps its time of day when
        ''' serialized.
        ''' </summary>
        Private tsField As Date
        
        ''' <summary>
        ''' The accessors throughout this class store and return values unchanged. There is no
        ''' validation, range check or change notification here, so any rule on values must be kept
        ''' by callers.
        ''' </summary>
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataType date makes the serializer write only the calendar date. For example, a value
        ''' holding a 14:30 time goes out with the time dropped, and a value read back has midnight
        ''' as its time.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property forecastDate() As Date
            Get
                Return Me.forecastDateField
            End Get
            Set
                Me.forecastDateField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Sent as its own element whatever the slot values are, so a caller that edits slots
        ''' leaves this unchanged unless it sets it too.
        ''' </summary>
        Public Property salesTotal() As Decimal
            Get
                Return Me.salesTotalField
            End Get
            Set
                Me.salesTotalField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Text passes through untouched; no trimming or length limit is applied here.
        ''' </summary>
        Public Property comments() As String
            Get
                Return Me.commentsField
            End Get
            Set
                Me.commentsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The slot properties from here to forecast23_24 are identical pass-throughs, each mapping
        ''' to one element of the same name.
        ''' </summary>
        Public Property forecast00_01() As Decimal
            Get
                Return Me.forecast00_01Field
            End Get
            Set
                Me.forecast00_01Field = value
            End Set
        End Property
        
        Public Property forecast01_02() As Decimal
            Get
                Return Me.forecast01_02Field
            End Get
            Set
                Me.forecast01_02Field = value
            End Set
        End Property
        
        Public Property forecast02_03() As Decimal
            Get
                Return Me.forecast02_03Field
            End Get
            Set
                Me.forecast02_03Field = value
            End Set
        End Property
        
        Public Property forecast03_04() As Decimal
            Get
                Return Me.forecast03_04Field
            End Get
            Set
                Me.forecast03_04Field = value
            End Set
        End Property
        
        Public Property forecast04_05() As Decimal
            Get
                Return Me.forecast04_05Field
            End Get
            Set
                Me.forecast04_05Field = value
            End Set
        End Property
        
        Public Property forecast05_06() As Decimal
            Get
                Return Me.forecast05_06Field
            End Get
            Set
                Me.forecast05_06Field = value
            End Set
        End Property
        
        Public Property forecast06_07() As Decimal
            Get
                Return Me.forecast06_07Field
            End Get
            Set
                Me.forecast06_07Field = value
            End Set
        End Property
        
        Public Property forecast07_08() As Decimal
            Get
                Return Me.forecast07_08Field
            End Get
            Set
                Me.forecast07_08Field = value
            End Set
        End Property
        
        Public Property forecast08_09() As Decimal
            Get
                Return Me.forecast08_09Field
            End Get
            Set
                Me.forecast08_09Field = value
            End Set
        End Property
        
        Public Property forecast09_10() As Decimal
            Get
                Return Me.forecast09_10Field
            End Get
            Set
                Me.forecast09_10Field = value
            End Set
        End Property
        
        Public Property forecast10_11() As Decimal
            Get
                Return Me.forecast10_11Field
            End Get
            Set
                Me.forecast10_11Field = value
            End Set
        End Property
        
        Public Property forecast11_12() As Decimal
            Get
                Return Me.forecast11_12Field
            End Get
            Set
                Me.forecast11_12Field = value
            End Set
        End Property
        
        Public Property forecast12_13() As Decimal
            Get
                Return Me.forecast12_13Field
            End Get
            Set
                Me.forecast12_13Field = value
            End Set
        End Property
        
        Public Property forecast13_14() As Decimal
            Get
                Return Me.forecast13_14Field
            End Get
            Set
                Me.forecast13_14Field = value
            End Set
        End Property
        
        Public Property forecast14_15() As Decimal
            Get
                Return Me.forecast14_15Field
            End Get
            Set
                Me.forecast14_15Field = value
            End Set
        End Property
        
        Public Property forecast15_16() As Decimal
            Get
                Return Me.forecast15_16Field
            End Get
            Set
                Me.forecast15_16Field = value
            End Set
        End Property
        
        Public Property forecast16_17() As Decimal
            Get
                Return Me.forecast16_17Field
            End Get
            Set
                Me.forecast16_17Field = value
            End Set
        End Property
        
        Public Property forecast17_18() As Decimal
            Get
                Return Me.forecast17_18Field
            End Get
            Set
                Me.forecast17_18Field = value
            End Set
        End Property
        
        Public Property forecast18_19() As Decimal
            Get
                Return Me.forecast18_19Field
            End Get
            Set
                Me.forecast18_19Field = value
            End Set
        End Property
        
        Public Property forecast19_20() As Decimal
            Get
                Return Me.forecast19_20Field
            End Get
            Set
                Me.forecast19_20Field = value
            End Set
        End Property
        
        Public Property forecast20_21() As Decimal
            Get
                Return Me.forecast20_21Field
            End Get
            Set
                Me.forecast20_21Field = value
            End Set
        End Property
        
        Public Property forecast21_22() As Decimal
            Get
                Return Me.forecast21_22Field
            End Get
            Set
                Me.forecast21_22Field = value
            End Set
        End Property
        
        Public Property forecast22_23() As Decimal
            Get
                Return Me.forecast22_23Field
            End Get
            Set
                Me.forecast22_23Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' Last slot. Code that loops over slots by name must stop here, since there is no 24_25
        ''' slot.
        ''' </summary>
        Public Property forecast23_24() As Decimal
            Get
                Return Me.forecast23_24Field
            End Get
            Set
                Me.forecast23_24Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' The element is named sectionId here but section in SalesData, so code that copies
        ''' between the two classes must map the names by hand.
        ''' </summary>
        Public Property sectionId() As Integer
            Get
                Return Me.sectionIdField
            End Get
            Set
                Me.sectionIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' SoapIgnore keeps this flag itself off the wire. It only controls whether sectionId is
        ''' written, and on reading it is set when that element arrived.
        ''' </summary>
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property sectionIdSpecified() As Boolean
            Get
                Return Me.sectionIdFieldSpecified
            End Get
            Set
                Me.sectionIdFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' A plain Date with no Specified flag, so it is always written. An unset instance sends
        ''' Date.MinValue.
        ''' </summary>
        Public Property ts() As Date
            Get
                Return Me.tsField
            End Get
            Set
                Me.tsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Data contract for one sales row, shaped like Forecast but with salesdata slot names and its
    ''' own date property. The two types share no base class or interface, so logic written for one
    ''' cannot take the other without conversion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class SalesData
        
        Private idField As Integer
        
        ''' <summary>
        ''' Backing value for salesdataDate. As in Forecast, only the date part is serialized.
        ''' </summary>
        Private salesdataDateField As Date
        
        ''' <summary>
        ''' Set independently of the slot fields; nothing here sums the slots into it.
        ''' </summary>
        Private salesTotalField As Decimal
        
        Private commentsField As String
        
        ''' <summary>
        ''' First of twenty-four Decimal slots from 00_01 to 23_24, each a separate field. Their
        ''' element names carry the salesdata prefix, so they never match Forecast's
        ''' forecast-prefixed names, even for the same slot.
        ''' </summary>
        Private salesdata00_01Field As Decimal
        
        Private salesdata01_02Field As Decimal
        
        Private salesdata02_03Field As Decimal
        
        Private salesdata03_04Field As Decimal
        
        Private salesdata04_05Field As Decimal
        
        Private salesdata05_06Field As Decimal
        
        Private salesdata06_07Field As Decimal
        
        Private salesdata07_08Field As Decimal
        
        Private salesdata08_09Field As Decimal
        
        Private salesdata09_10Field As Decimal
        
        Private salesdata10_11Field As Decimal
        
        Private salesdata11_12Field As Decimal
        
        Private salesdata12_13Field As Decimal
        
        Private salesdata13_14Field As Decimal
        
        Private salesdata14_15Field As Decimal
        
        Private salesdata15_16Field As Decimal
        
        Private salesdata16_17Field As Decimal
        
        Private salesdata17_18Field As Decimal
        
        Private salesdata18_19Field As Decimal
        
        Private salesdata19_20Field As Decimal
        
        Private salesdata20_21Field As Decimal
        
        Private salesdata21_22Field As Decimal
        
        Private salesdata22_23Field As Decimal
        
        Private salesdata23_24Field As Decimal
        
        ''' <summary>
        ''' Named section rather than sectionId, so it travels under a different element name than
        ''' the matching Forecast field.
        ''' </summary>
        Private sectionField As Integer
        
        ''' <summary>
        ''' Starts False, and section is written only when this is True. On reading, it separates an
        ''' absent section (flag False, value 0) from a section explicitly sent as 0 (flag True).
        ''' </summary>
        Private sectionFieldSpecified As Boolean
        
        Private tsField As Date
        
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same date-only serialization as forecastDate.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property salesdataDate() As Date
            Get
                Return Me.salesdataDateField
            End Get
            Set
                Me.salesdataDateField = value
            End Set
        End Property
        
        Public Property salesTotal() As Decimal
            Get
                Return Me.salesTotalField
            End Get
            Set
                Me.salesTotalField = value
            End Set
        End Property
        
        Public Property comments() As String
            Get
                Return Me.commentsField
            End Get
            Set
                Me.commentsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The slot accessors down to salesdata23_24 pass values through unchanged.
        ''' </summary>
        Public Property salesdata00_01() As Decimal
            Get
                Return Me.salesdata00_01Field
            End Get
            Set
                Me.salesdata00_01Field = value
            End Set
        End Property
        
        Public Property salesdata01_02() As Decimal
            Get
                Return Me.salesdata01_02Field
            End Get
            Set
                Me.salesdata01_02Field = value
            End Set
        End Property
        
        Public Property salesdata02_03() As Decimal
            Get
                Return Me.salesdata02_03Field
            End Get
            Set
                Me.salesdata02_03Field = value
            End Set
        End Property
        
        Public Property salesdata03_04() As Decimal
            Get
                Return Me.salesdata03_04Field
            End Get
            Set
                Me.salesdata03_04Field = value
            End Set
        End Property
        
        Public Property salesdata04_05() As Decimal
            Get
                Return Me.salesdata04_05Field
            End Get
            Set
                Me.salesdata04_05Field = value
            End Set
        End Property
        
        Public Property salesdata05_06() As Decimal
            Get
                Return Me.salesdata05_06Field
            End Get
            Set
                Me.salesdata05_06Field = value
            End Set
        End Property
        
        Public Property salesdata06_07() As Decimal
            Get
                Return Me.salesdata06_07Field
            End Get
            Set
                Me.salesdata06_07Field = value
            End Set
        End Property
        
        Public Property salesdata07_08() As Decimal
            Get
                Return Me.salesdata07_08Field
            End Get
            Set
                Me.salesdata07_08Field = value
            End Set
        End Property
        
        Public Property salesdata08_09() As Decimal
            Get
                Return Me.salesdata08_09Field
            End Get
            Set
                Me.salesdata08_09Field = value
            End Set
        End Property
        
        Public Property salesdata09_10() As Decimal
            Get
                Return Me.salesdata09_10Field
            End Get
            Set
                Me.salesdata09_10Field = value
            End Set
        End Property
        
        Public Property salesdata10_11() As Decimal
            Get
                Return Me.salesdata10_11Field
            End Get
            Set
                Me.salesdata10_11Field = value
            End Set
        End Property
        
        Public Property salesdata11_12() As Decimal
            Get
                Return Me.salesdata11_12Field
            End Get
            Set
                Me.salesdata11_12Field = value
            End Set
        End Property
        
        Public Property salesdata12_13() As Decimal
            Get
                Return Me.salesdata12_13Field
            End Get
            Set
                Me.salesdata12_13Field = value
            End Set
        End Property
        
        Public Property salesdata13_14() As Decimal
            Get
                Return Me.salesdata13_14Field
            End Get
            Set
                Me.salesdata13_14Field = value
            End Set
        End Property
        
        Public Property salesdata14_15() As Decimal
            Get
                Return Me.salesdata14_15Field
            End Get
            Set
                Me.salesdata14_15Field = value
            End Set
        End Property
        
        Public Property salesdata15_16() As Decimal
            Get
                Return Me.salesdata15_16Field
            End Get
            Set
                Me.salesdata15_16Field = value
            End Set
        End Property
        
        Public Property salesdata16_17() As Decimal
            Get
                Return Me.salesdata16_17Field
            End Get
            Set
                Me.salesdata16_17Field = value
            End Set
        End Property
        
        Public Property salesdata17_18() As Decimal
            Get
                Return Me.salesdata17_18Field
            End Get
            Set
                Me.salesdata17_18Field = value
            End Set
        End Property
        
        Public Property salesdata18_19() As Decimal
            Get
                Return Me.salesdata18_19Field
            End Get
            Set
                Me.salesdata18_19Field = value
            End Set
        End Property
        
        Public Property salesdata19_20() As Decimal
            Get
                Return Me.salesdata19_20Field
            End Get
            Set
                Me.salesdata19_20Field = value
            End Set
        End Property
        
        Public Property salesdata20_21() As Decimal
            Get
                Return Me.salesdata20_21Field
            End Get
            Set
                Me.salesdata20_21Field = value
            End Set
        End Property
        
        Public Property salesdata21_22() As Decimal
            Get
                Return Me.salesdata21_22Field
            End Get
            Set
                Me.salesdata21_22Field = value
            End Set
        End Property
        
        Public Property salesdata22_23() As Decimal
            Get
                Return Me.salesdata22_23Field
            End Get
            Set
                Me.salesdata22_23Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' Final slot; there is none beyond 23_24.
        ''' </summary>
        Public Property salesdata23_24() As Decimal
            Get
                Return Me.salesdata23_24Field
            End Get
            Set
                Me.salesdata23_24Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' Paired with sectionSpecified below by the serializer's naming convention. Setting only
        ''' this value is not enough to send it.
        ''' </summary>
        Public Property section() As Integer
            Get
                Return Me.sectionField
            End Get
            Set
                Me.sectionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' SoapIgnore keeps the flag out of the message; it only gates section.
        ''' </summary>
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property sectionSpecified() As Boolean
            Get
                Return Me.sectionFieldSpecified
            End Get
            Set
                Me.sectionFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Always serialized with its time of day, since no DataType narrows it.
        ''' </summary>
        Public Property ts() As Date
            Get
                Return Me.tsField
            End Get
            Set
                Me.tsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Data contract for one time record. It is also the element type of the typed result in
    ''' wsdlInsertTimeRecordsCompletedEventArgs, so values read from a completed call come back in
    ''' this same shape, validationErrors included.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class TimeRecord
        
        ''' <summary>
        ''' An Integer with no Specified flag, so it is always written, and an unset value goes out
        ''' as 0.
        ''' </summary>
        Private persIdField As Integer
        
        ''' <summary>
        ''' Backing value for punchDate, which is sent date-only.
        ''' </summary>
        Private punchDateField As Date
        
        ''' <summary>
        ''' punchIn and punchOut are Strings, not Dates, so this class does no parsing or format
        ''' check. Whatever text is set goes out unchanged, and an unset value stays Nothing.
        ''' </summary>
        Private punchInField As String
        
        Private punchOutField As String
        
        Private commentField As String
        
        ''' <summary>
        ''' costCentre and projectNo have no Specified flag, so both are always written, with 0 for
        ''' unset values.
        ''' </summary>
        Private costCentreField As Integer
        
        Private projectNoField As Integer
        
        ''' <summary>
        ''' An array field that stays Nothing until assigned, so readers must check for Nothing as
        ''' well as for an empty array.
        ''' </summary>
        Private validationErrorsField() As String
        
        Public Property persId() As Integer
            Get
                Return Me.persIdField
            End Get
            Set
                Me.persIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Date-only serialization, as on the other date properties in this document.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property punchDate() As Date
            Get
                Return Me.punchDateField
            End Get
            Set
                Me.punchDateField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The time text is stored as given; comparing or ordering punch times needs parsing by the
        ''' caller.
        ''' </summary>
        Public Property punchIn() As String
            Get
                Return Me.punchInField
            End Get
            Set
                Me.punchInField = value
            End Set
        End Property
        
        Public Property punchOut() As String
            Get
                Return Me.punchOutField
            End Get
            Set
                Me.punchOutField = value
            End Set
        End Property
        
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        Public Property costCentre() As Integer
            Get
                Return Me.costCentreField
            End Get
            Set
                Me.costCentreField = value
            End Set
        End Property
        
        Public Property projectNo() As Integer
            Get
                Return Me.projectNoField
            End Get
            Set
                Me.projectNoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returns the stored array itself, not a copy, so changing its elements changes this
        ''' object's state.
        ''' </summary>
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Data contract for a relation between two badge numbers. It is also the element type of
    ''' wsdlUpdateAdminGroupRelationshipsCompletedEventArgs.Result, so each returned entry has this
    ''' same shape.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class adminGroupRelation
        
        ''' <summary>
        ''' Badge numbers are Strings, so leading zeros or non-digit characters are kept exactly as
        ''' set; nothing here checks them.
        ''' </summary>
        Private managerBadgeNoField As String
        
        Private employeeBadgeNoField As String
        
        ''' <summary>
        ''' A plain Integer with no enum. This class gives its values no meaning and always sends
        ''' it, as 0 when unset.
        ''' </summary>
        Private actionField As Integer
        
        ''' <summary>
        ''' Kept as a String rather than a Date, so unlike the Date properties above there is no
        ''' date-only conversion. The text is sent exactly as set, and its format is up to the
        ''' caller.
        ''' </summary>
        Private scheduledDateField As String
        
        ''' <summary>
        ''' Always written; an unset value sends 0.
        ''' </summary>
        Private idField As Integer
        
        Private validationErrorsField() As String
        
        Public Property managerBadgeNo() As String
            Get
                Return Me.managerBadgeNoField
            End Get
            Set
                Me.managerBadgeNoField = value
            End Set
        End Property
        
        Public Property employeeBadgeNo() As String
            Get
                Return Me.employeeBadgeNoField
            End Get
            Set
                Me.employeeBadgeNoField = value
            End Set
        End Property
        
        Public Property action() As Integer
            Get
                Return Me.actionField
            End Get
            Set
                Me.actionField = value
            End Set
        End Property
        
        Public Property scheduledDate() As String
            Get
                Return Me.scheduledDateField
            End Get
            Set
                Me.scheduledDateField = value
            End Set
        End Property
        
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returns the same array reference that was set, so it may be Nothing.
        ''' </summary>
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for the admin group relations update call. The base class carries the
    ''' error, the cancelled flag and the user state. This class adds only the raw result array and
    ''' a typed view of its first slot. Every CompletedEventArgs class below follows this same
    ''' pattern and differs only in its Result type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateAdminGroupRelationshipsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results of the finished call. Only index 0 is ever read, and only by Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Declared Friend, so only code in the same assembly can build one. The exception,
        ''' cancelled flag and user state go straight to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the array reference as passed, without copying it or checking its length or
            ' contents.
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Read this only after checking Error and Cancelled, or inside a Try block, because the
        ''' getter throws in those cases.
        ''' </summary>
        Public ReadOnly Property Result() As adminGroupRelation()
            Get
                ' Runs before any cast. If the base class holds an error, it is thrown wrapped in
                ' a TargetInvocationException; if the call was cancelled, an
                ' InvalidOperationException is thrown. In either case results is never touched.
                Me.RaiseExceptionIfNecessary
                ' Casts slot 0 to the typed array. A Nothing slot yields Nothing, and an object of
                ' another type raises InvalidCastException.
                Return CType(Me.results(0),adminGroupRelation())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern as the class above, with Result typed as an array of Schedule.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetUnassignedShiftsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Schedule()
            Get
                Me.RaiseExceptionIfNecessary
                ' Same guard-then-cast as above; slot 0 must hold a Schedule array or Nothing.
                Return CType(Me.results(0),Schedule())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result here is an array of the TimeRecord class defined above, so callers get those same
    ''' properties back, including validationErrors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlInsertTimeRecordsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As TimeRecord()
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing slot gives Nothing, not an empty array, so loops over the result must
                ' check for it first.
                Return CType(Me.results(0),TimeRecord())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a SalesData array. In each element, section means something only when
    ''' sectionSpecified is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetSalesDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As SalesData()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),SalesData())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is an array of Forecast. The matching handler delegate,
    ''' wsdlGetForecastsCompletedEventHandler, is declared at the end of this document.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetForecastsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Forecast()
            Get
                Me.RaiseExceptionIfNecessary
                ' Each returned Forecast carries only its date part in forecastDate, because of
                ' that property's date-only serialization.
                Return CType(Me.results(0),Forecast())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern, typed to a VariableType array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetVariableTypesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As VariableType()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),VariableType())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern, typed to a MonthlyView array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetMonthlyViewCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As MonthlyView()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),MonthlyView())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Unlike the others, Result here is a single OptimalStaffingOutput object rather than an
    ''' array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetOptimalStaffingCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As OptimalStaffingOutput
            Get
                Me.RaiseExceptionIfNecessary
                ' Casts to a single object: a Nothing slot gives Nothing, and any other type fails
                ' with InvalidCastException.
                Return CType(Me.results(0),OptimalStaffingOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern, with UpdateForecast elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateForecastsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateForecast()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateForecast())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' UpdateForecastV2 is a separate type from UpdateForecast and UpdateForecastV3, so a result of
    ''' one cannot be cast to another.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateForecastsV2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateForecastV2()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateForecastV2())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern, typed to an UpdateForecastV3 array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateForecastsV3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateForecastV3()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateForecastV3())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern, typed to a Project array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetProjectsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Project()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Project())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The three Crm argument classes that start here share the pattern, each typed to its own
    ''' update element array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateCrmRolesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateCrmRole()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateCrmRole())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern, typed to an UpdateCrmCustomer array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateCrmCustomersCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateCrmCustomer()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateCrmCustomer())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern, typed to an UpdateCrmOrder array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateCrmOrdersCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateCrmOrder()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateCrmOrder())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The user-defined argument classes from here to the end of the namespace follow the same
    ''' pattern. Three are typed to Get element arrays and three to Update element arrays.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetUserDefinedFieldsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As GetUserDefinedField()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),GetUserDefinedField())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetUserDefinedFieldValuesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same guard-then-cast, typed to a GetUserDefinedFieldValue array.
        ''' </summary>
        Public ReadOnly Property Result() As GetUserDefinedFieldValue()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),GetUserDefinedFieldValue())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlGetUserDefinedShiftsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As GetUserDefinedShift()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),GetUserDefinedShift())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateUserDefinedFieldsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateUserDefinedField()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateUserDefinedField())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateUserDefinedValuesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateUserDefinedValue()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateUserDefinedValue())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Last of the completion argument classes, with the same guard-then-cast Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsdlUpdateUserDefinedShiftsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UpdateUserDefinedShift()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UpdateUserDefinedShift())
            End Get
        End Property
    End Class
    
End Namespace

Namespace EposTabService
    
    ''' <summary>
    ''' Handler signature for EncryptSettings completion: sender is the raising object and e carries
    ''' the outcome. Any method with this parameter list can be attached to the matching event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub EncryptSettingsCompletedEventHandler(ByVal sender As Object, ByVal e As EncryptSettingsCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for GetEncryption completion, shaped like the delegate above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetEncryptionCompletedEventHandler(ByVal sender As Object, ByVal e As GetEncryptionCompletedEventArgs)
    
End Namespace

Namespace EposFileImportService
    
    ''' <summary>
    ''' Handler signature for PopulateWeatherForPostCode completion, declared in its own service
    ''' namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub PopulateWeatherForPostCodeCompletedEventHandler(ByVal sender As Object, ByVal e As PopulateWeatherForPostCodeCompletedEventArgs)
    
End Namespace

Namespace QuinyxWebService
    
    ''' <summary>
    ''' Handler for the forecasts fetch. Its e is the wsdlGetForecastsCompletedEventArgs defined
    ''' above, so reading e.Result throws when the call failed or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub wsdlGetForecastsCompletedEventHandler(ByVal sender As Object, ByVal e As wsdlGetForecastsCompletedEventArgs)
    
End Namespace
