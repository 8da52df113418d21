' Defines plain SOAP-encoded data classes that carry customer and role updates, projects with
' their order types, forecast updates in three period shapes, optimal-staffing requests and
' results, monthly figures and variable types between this program and a remote SOAP service. Each
' public property reads and writes one private backing field with no checks, so values reach the
' message exactly as callers set them. The composite types nest other types through arrays: a
' Project holds OrderType items, each UpdateForecast variant holds its own period type, and
' OptimalStaffingOutput holds OptimalStaffingPerHour rows. XmlSerializer does the actual mapping
' through the Soap attributes, which choose date-only or time-only encoding and, through the
' Specified flags, whether an optional value-type element is written at all. A caller must set a
' Specified flag to True along with its value, or the value is left out of the message.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace QuinyxWebService
    
    ''' <summary>
    ''' Carries one customer record for an update call. SerializableAttribute allows runtime
    ''' serialization of the private fields, DebuggerStepThrough makes the debugger step over the
    ''' accessors, and SoapTypeAttribute places the type in the service namespace so encoded
    ''' messages name it correctly. No value-type member here has a Specified companion, so
    ''' XmlSerializer always writes them: an untouched customerId goes out as 0, and untouched
    ''' fromDate and toDate go out as 0001-01-01.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class UpdateCrmCustomer
        
        ''' <summary>
        ''' An Integer with no Specified flag, so it cannot be left out of the message; a fresh
        ''' instance sends 0.
        ''' </summary>
        Private customerIdField As Integer
        
        ''' <summary>
        ''' String fields start as Nothing, and no setter replaces Nothing or an empty string with
        ''' anything else, so an absent text is sent in whatever form the caller leaves it.
        ''' </summary>
        Private customerNoField As String
        
        Private familyNameField As String
        
        Private givenNameField As String
        
        Private emailField As String
        
        Private address1Field As String
        
        Private address2Field As String
        
        Private zipField As String
        
        Private cityField As String
        
        Private countryField As String
        
        Private cellPhoneField As String
        
        Private phoneNoField As String
        
        ''' <summary>
        ''' Held as a String rather than a number, so leading zeros and separators survive
        ''' unchanged; nothing here checks its format or length.
        ''' </summary>
        Private socsecnoField As String
        
        ''' <summary>
        ''' A bare Integer with no enumeration behind it, so any value, including a negative one,
        ''' reaches the wire.
        ''' </summary>
        Private customerCatField As Integer
        
        ''' <summary>
        ''' This role, like accountManager and payrollManager below, appears twice: as an Integer
        ''' here and as a badge-number String in the next field. The Integer is always written, so
        ''' it travels as 0 even when only the badge number is filled.
        ''' </summary>
        Private workLeaderField As Integer
        
        Private workLeaderBadgeNoField As String
        
        ''' <summary>
        ''' The same Integer-plus-badge pairing as workLeader; the class does not require both
        ''' halves or check that they match.
        ''' </summary>
        Private accountManagerField As Integer
        
        Private accountManagerBadgeNoField As String
        
        Private payrollManagerField As Integer
        
        Private payrollManagerBadgeNoField As String
        
        ''' <summary>
        ''' A flag stored as an Integer rather than a Boolean, so the type allows any value, not
        ''' only 0 and 1.
        ''' </summary>
        Private passiveField As Integer
        
        ''' <summary>
        ''' Free text with no length limit or format enforced here.
        ''' </summary>
        Private routeDescriptionField As String
        
        Private infoField As String
        
        ''' <summary>
        ''' Paired with toDateField. Both properties are mapped as xsd date, so a time of day set on
        ''' these values is dropped: a value holding 14:30 on some day goes out as that day alone.
        ''' No code here checks that fromDate comes before toDate.
        ''' </summary>
        Private fromDateField As Date
        
        Private toDateField As Date
        
        ''' <summary>
        ''' Always serialized, so an unset template id is sent as 0 instead of being left out.
        ''' </summary>
        Private agreementTemplateIdField As Integer
        
        Private externalReferenceField As String
        
        ''' <summary>
        ''' An Integer without a Specified flag, so it is written even when never assigned.
        ''' </summary>
        Private restIdField As Integer
        
        ''' <summary>
        ''' The four trailing members are String arrays that start as Nothing. Their properties
        ''' return the stored reference, so changing an element of a returned array changes this
        ''' object's data directly.
        ''' </summary>
        Private teamExtCodeField() As String
        
        Private staffBadgeNoField() As String
        
        Private approverBadgeNoField() As String
        
        ''' <summary>
        ''' Serialized like the other members; nothing in this class fills it, reads it or gives it
        ''' a default, so a fresh instance holds Nothing rather than an empty array.
        ''' </summary>
        Private validationErrorsField() As String
        
        ''' <summary>
        ''' Like every property in this file, Get returns the backing field and Set stores value
        ''' with no checks, conversion or change notification.
        ''' </summary>
        Public Property customerId() As Integer
            Get
                Return Me.customerIdField
            End Get
            Set
                Me.customerIdField = value
            End Set
        End Property
        
        Public Property customerNo() As String
            Get
                Return Me.customerNoField
            End Get
            Set
                Me.customerNoField = value
            End Set
        End Property
        
        Public Property familyName() As String
            Get
                Return Me.familyNameField
            End Get
            Set
                Me.familyNameField = value
            End Set
        End Property
        
        Public Property givenName() As String
            Get
                Return Me.givenNameField
            End Get
            Set
                Me.givenNameField = value
            End Set
        End Property
        
        Public Property email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        Public Property address1() As String
            Get
                Return Me.address1Field
            End Get
            Set
                Me.address1Field = value
            End Set
        End Property
        
        Public Property address2() As String
            Get
                Return Me.address2Field
            End Get
            Set
                Me.address2Field = value
            End Set
        End Property
        
        Public Property zip() As String
            Get
                Return Me.zipField
            End Get
            Set
                Me.zipField = value
            End Set
        End Property
        
        Public Property city() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        Public Property country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
        
        Public Property cellPhone() As String
            Get
                Return Me.cellPhoneField
            End Get
            Set
                Me.cellPhoneField = value
            End Set
        End Property
        
        Public Property phoneNo() As String
            Get
                Return Me.phoneNoField
            End Get
            Set
                Me.phoneNoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returned and stored as given; the class applies no masking or trimming to this value.
        ''' </summary>
        Public Property socsecno() As String
            Get
                Return Me.socsecnoField
            End Get
            Set
                Me.socsecnoField = value
            End Set
        End Property
        
        Public Property customerCat() As Integer
            Get
                Return Me.customerCatField
            End Get
            Set
                Me.customerCatField = value
            End Set
        End Property
        
        Public Property workLeader() As Integer
            Get
                Return Me.workLeaderField
            End Get
            Set
                Me.workLeaderField = value
            End Set
        End Property
        
        Public Property workLeaderBadgeNo() As String
            Get
                Return Me.workLeaderBadgeNoField
            End Get
            Set
                Me.workLeaderBadgeNoField = value
            End Set
        End Property
        
        Public Property accountManager() As Integer
            Get
                Return Me.accountManagerField
            End Get
            Set
                Me.accountManagerField = value
            End Set
        End Property
        
        Public Property accountManagerBadgeNo() As String
            Get
                Return Me.accountManagerBadgeNoField
            End Get
            Set
                Me.accountManagerBadgeNoField = value
            End Set
        End Property
        
        Public Property payrollManager() As Integer
            Get
                Return Me.payrollManagerField
            End Get
            Set
                Me.payrollManagerField = value
            End Set
        End Property
        
        Public Property payrollManagerBadgeNo() As String
            Get
                Return Me.payrollManagerBadgeNoField
            End Get
            Set
                Me.payrollManagerBadgeNoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Accepts any Integer; a caller that treats this as a yes/no flag must keep to its own
        ''' convention, because the setter enforces none.
        ''' </summary>
        Public Property passive() As Integer
            Get
                Return Me.passiveField
            End Get
            Set
                Me.passiveField = value
            End Set
        End Property
        
        Public Property routeDescription() As String
            Get
                Return Me.routeDescriptionField
            End Get
            Set
                Me.routeDescriptionField = value
            End Set
        End Property
        
        Public Property info() As String
            Get
                Return Me.infoField
            End Get
            Set
                Me.infoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataType date makes XmlSerializer write only the calendar date in yyyy-MM-dd form, and
        ''' read back a Date whose time is midnight.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property fromDate() As Date
            Get
                Return Me.fromDateField
            End Get
            Set
                Me.fromDateField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same date-only mapping as fromDate; an unset value is written as 0001-01-01 because Date
        ''' defaults to Date.MinValue and there is no Specified flag to suppress it.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property toDate() As Date
            Get
                Return Me.toDateField
            End Get
            Set
                Me.toDateField = value
            End Set
        End Property
        
        Public Property agreementTemplateId() As Integer
            Get
                Return Me.agreementTemplateIdField
            End Get
            Set
                Me.agreementTemplateIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Plain text carried alongside the numeric ids; nothing here ties it to customerId or
        ''' customerNo.
        ''' </summary>
        Public Property externalReference() As String
            Get
                Return Me.externalReferenceField
            End Get
            Set
                Me.externalReferenceField = value
            End Set
        End Property
        
        Public Property restId() As Integer
            Get
                Return Me.restIdField
            End Get
            Set
                Me.restIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Visual Basic arrays have fixed length, so the list grows only by assigning a new array
        ''' here. ReDim Preserve on a reference obtained from Get creates a new array that this
        ''' object does not see until it is assigned back.
        ''' </summary>
        Public Property teamExtCode() As String()
            Get
                ' Returns the stored reference, not a copy.
                Return Me.teamExtCodeField
            End Get
            Set
                Me.teamExtCodeField = value
            End Set
        End Property
        
        Public Property staffBadgeNo() As String()
            Get
                Return Me.staffBadgeNoField
            End Get
            Set
                Me.staffBadgeNoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A list of badge-number strings; duplicates and Nothing entries are accepted as they are.
        ''' </summary>
        Public Property approverBadgeNo() As String()
            Get
                Return Me.approverBadgeNoField
            End Get
            Set
                Me.approverBadgeNoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any number of messages fits in this array; check it for Nothing before looping, because
        ''' a fresh instance holds Nothing.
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
    ''' Describes one staff role for a customer. A person is given both by persId and by badgeNo,
    ''' and updateMode is a bare Integer whose values this class does not define. All three value
    ''' members are always written, since none has a Specified flag.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class UpdateCrmRole
        
        ''' <summary>
        ''' Text, not an enumeration, so the type imposes no set of allowed values.
        ''' </summary>
        Private staffTypeField As String
        
        ''' <summary>
        ''' Always sent, as 0 when unset, even when badgeNo is the value actually meant to identify
        ''' the person.
        ''' </summary>
        Private persIdField As Integer
        
        Private badgeNoField As String
        
        ''' <summary>
        ''' No enumeration or range check; whatever Integer is set, including 0 when never assigned,
        ''' is sent.
        ''' </summary>
        Private updateModeField As Integer
        
        ''' <summary>
        ''' Same shape as the customer list: Nothing until assigned, and never filled or read by
        ''' this class.
        ''' </summary>
        Private validationErrorsField() As String
        
        Public Property staffType() As String
            Get
                Return Me.staffTypeField
            End Get
            Set
                Me.staffTypeField = value
            End Set
        End Property
        
        Public Property persId() As Integer
            Get
                Return Me.persIdField
            End Get
            Set
                Me.persIdField = value
            End Set
        End Property
        
        Public Property badgeNo() As String
            Get
                Return Me.badgeNoField
            End Get
            Set
                Me.badgeNoField = value
            End Set
        End Property
        
        Public Property updateMode() As Integer
            Get
                Return Me.updateModeField
            End Get
            Set
                Me.updateModeField = value
            End Set
        End Property
        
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
    ''' One order type as nested in Project.orderTypes. It holds ids, a name, an Integer budget and
    ''' a ts timestamp, and every member is written on each serialization.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class OrderType
        
        Private idField As Integer
        
        ''' <summary>
        ''' Refers to a project only by value; nothing here checks that it matches the id of the
        ''' Project whose orderTypes array holds this item.
        ''' </summary>
        Private projectIdField As Integer
        
        Private orderTypeIdField As Integer
        
        Private nameField As String
        
        ''' <summary>
        ''' An Integer, so a fractional budget cannot be stored. With Option Strict Off, assigning a
        ''' Decimal such as 1250.5 converts silently and rounds half to even, giving 1250.
        ''' </summary>
        Private budgetField As Integer
        
        ''' <summary>
        ''' Has no SoapElement DataType, so XmlSerializer writes it as a full dateTime that keeps
        ''' the time of day, unlike the date-only and time-only members in this file.
        ''' </summary>
        Private tsField As Date
        
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property projectId() As Integer
            Get
                Return Me.projectIdField
            End Get
            Set
                Me.projectIdField = value
            End Set
        End Property
        
        Public Property orderTypeId() As Integer
            Get
                Return Me.orderTypeIdField
            End Get
            Set
                Me.orderTypeIdField = value
            End Set
        End Property
        
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property budget() As Integer
            Get
                Return Me.budgetField
            End Get
            Set
                Me.budgetField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stores the value as given, with no check that it is later than any other timestamp.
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
    ''' Holds a project with its dates, ownership ids, totals, a weekly window for each weekday and
    ''' its order types. The seven day blocks follow one pattern: an Integer callable flag followed
    ''' by begin and end times mapped as xsd time.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class Project
        
        Private idField As Integer
        
        Private projectNoField As String
        
        Private nameField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' begDate and endDate are date-only on the wire, and no code here enforces begDate &lt;=
        ''' endDate.
        ''' </summary>
        Private begDateField As Date
        
        Private endDateField As Date
        
        ''' <summary>
        ''' A bare Integer; this class defines no set of status values.
        ''' </summary>
        Private statusField As Integer
        
        ''' <summary>
        ''' managerId, restId, groupId and projectCategoryId are plain Integers with no Specified
        ''' flags, so each is written as 0 when never assigned.
        ''' </summary>
        Private managerIdField As Integer
        
        Private restIdField As Integer
        
        Private groupIdField As Integer
        
        Private projectCategoryIdField As Integer
        
        Private infoField As String
        
        ''' <summary>
        ''' A Decimal keeps fractional totals exact, so 37.5 hours stays 37.5, unlike the Integer
        ''' budget on OrderType.
        ''' </summary>
        Private totalHoursField As Decimal
        
        ''' <summary>
        ''' Also a Decimal; its unit is not defined by this class.
        ''' </summary>
        Private totalVolumeField As Decimal
        
        ''' <summary>
        ''' Start of the Monday block. Each weekday repeats a callable flag, a begin time and an end
        ''' time, and nothing links the flag to the times, so the times are sent even when the flag
        ''' is 0.
        ''' </summary>
        Private monCallableField As Integer
        
        ''' <summary>
        ''' A full Date that holds only a time of day here: the property maps it as xsd time, so its
        ''' date part is ignored when written.
        ''' </summary>
        Private monBegTimeField As Date
        
        Private monEndTimeField As Date
        
        Private tueCallableField As Integer
        
        Private tueBegTimeField As Date
        
        Private tueEndTimeField As Date
        
        Private wedCallableField As Integer
        
        Private wedBegTimeField As Date
        
        Private wedEndTimeField As Date
        
        Private thuCallableField As Integer
        
        Private thuBegTimeField As Date
        
        Private thuEndTimeField As Date
        
        Private friCallableField As Integer
        
        Private friBegTimeField As Date
        
        Private friEndTimeField As Date
        
        Private satCallableField As Integer
        
        Private satBegTimeField As Date
        
        Private satEndTimeField As Date
        
        Private sunCallableField As Integer
        
        Private sunBegTimeField As Date
        
        Private sunEndTimeField As Date
        
        ''' <summary>
        ''' Written as a full dateTime, since it has no DataType override.
        ''' </summary>
        Private tsField As Date
        
        ''' <summary>
        ''' Nested OrderType items; Nothing until assigned.
        ''' </summary>
        Private orderTypesField() As OrderType
        
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property projectNo() As String
            Get
                Return Me.projectNoField
            End Get
            Set
                Me.projectNoField = value
            End Set
        End Property
        
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Date-only: a value holding 17:00 on its day is written as that day alone, and it reads
        ''' back as midnight.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property begDate() As Date
            Get
                Return Me.begDateField
            End Get
            Set
                Me.begDateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property endDate() As Date
            Get
                Return Me.endDateField
            End Get
            Set
                Me.endDateField = value
            End Set
        End Property
        
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property managerId() As Integer
            Get
                Return Me.managerIdField
            End Get
            Set
                Me.managerIdField = value
            End Set
        End Property
        
        Public Property restId() As Integer
            Get
                Return Me.restIdField
            End Get
            Set
                Me.restIdField = value
            End Set
        End Property
        
        Public Property groupId() As Integer
            Get
                Return Me.groupIdField
            End Get
            Set
                Me.groupIdField = value
            End Set
        End Property
        
        Public Property projectCategoryId() As Integer
            Get
                Return Me.projectCategoryIdField
            End Get
            Set
                Me.projectCategoryIdField = value
            End Set
        End Property
        
        Public Property info() As String
            Get
                Return Me.infoField
            End Get
            Set
                Me.infoField = value
            End Set
        End Property
        
        Public Property totalHours() As Decimal
            Get
                Return Me.totalHoursField
            End Get
            Set
                Me.totalHoursField = value
            End Set
        End Property
        
        Public Property totalVolume() As Decimal
            Get
                Return Me.totalVolumeField
            End Get
            Set
                Me.totalVolumeField = value
            End Set
        End Property
        
        Public Property monCallable() As Integer
            Get
                Return Me.monCallableField
            End Get
            Set
                Me.monCallableField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataType time writes only the time of day and drops the date part. After reading,
        ''' compare TimeOfDay rather than whole Date values, because the date part carries no
        ''' information from the message.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property monBegTime() As Date
            Get
                Return Me.monBegTimeField
            End Get
            Set
                Me.monBegTimeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing prevents an end time earlier than the begin time. A window such as 22:00 to
        ''' 06:00 is stored and sent as given, and any overnight meaning is left to whoever reads
        ''' it.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property monEndTime() As Date
            Get
                Return Me.monEndTimeField
            End Get
            Set
                Me.monEndTimeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same pattern as the Monday block; the day blocks differ only in their names.
        ''' </summary>
        Public Property tueCallable() As Integer
            Get
                Return Me.tueCallableField
            End Get
            Set
                Me.tueCallableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property tueBegTime() As Date
            Get
                Return Me.tueBegTimeField
            End Get
            Set
                Me.tueBegTimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property tueEndTime() As Date
            Get
                Return Me.tueEndTimeField
            End Get
            Set
                Me.tueEndTimeField = value
            End Set
        End Property
        
        Public Property wedCallable() As Integer
            Get
                Return Me.wedCallableField
            End Get
            Set
                Me.wedCallableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property wedBegTime() As Date
            Get
                Return Me.wedBegTimeField
            End Get
            Set
                Me.wedBegTimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property wedEndTime() As Date
            Get
                Return Me.wedEndTimeField
            End Get
            Set
                Me.wedEndTimeField = value
            End Set
        End Property
        
        Public Property thuCallable() As Integer
            Get
                Return Me.thuCallableField
            End Get
            Set
                Me.thuCallableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property thuBegTime() As Date
            Get
                Return Me.thuBegTimeField
            End Get
            Set
                Me.thuBegTimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property thuEndTime() As Date
            Get
                Return Me.thuEndTimeField
            End Get
            Set
                Me.thuEndTimeField = value
            End Set
        End Property
        
        Public Property friCallable() As Integer
            Get
                Return Me.friCallableField
            End Get
            Set
                Me.friCallableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property friBegTime() As Date
            Get
                Return Me.friBegTimeField
            End Get
            Set
                Me.friBegTimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property friEndTime() As Date
            Get
                Return Me.friEndTimeField
            End Get
            Set
                Me.friEndTimeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' As on the other days, the weekend flags and times are independent values, each always
        ''' serialized.
        ''' </summary>
        Public Property satCallable() As Integer
            Get
                Return Me.satCallableField
            End Get
            Set
                Me.satCallableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property satBegTime() As Date
            Get
                Return Me.satBegTimeField
            End Get
            Set
                Me.satBegTimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property satEndTime() As Date
            Get
                Return Me.satEndTimeField
            End Get
            Set
                Me.satEndTimeField = value
            End Set
        End Property
        
        Public Property sunCallable() As Integer
            Get
                Return Me.sunCallableField
            End Get
            Set
                Me.sunCallableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property sunBegTime() As Date
            Get
                Return Me.sunBegTimeField
            End Get
            Set
                Me.sunBegTimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property sunEndTime() As Date
            Get
                Return Me.sunEndTimeField
            End Get
            Set
                Me.sunEndTimeField = value
            End Set
        End Property
        
        Public Property ts() As Date
            Get
                Return Me.tsField
            End Get
            Set
                Me.tsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The OrderType array nested in the project element. Assigning Nothing and assigning an
        ''' empty array give different values here, so code reading a project back should handle
        ''' both.
        ''' </summary>
        Public Property orderTypes() As OrderType()
            Get
                Return Me.orderTypesField
            End Get
            Set
                Me.orderTypesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One time slot of a V3 forecast with a Decimal amount. The time is offered two ways: time as
    ''' an optional xsd time governed by timeSpecified, and timeString as free text. Nothing here
    ''' keeps the two consistent.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class PeriodV3
        
        Private timeField As Date
        
        ''' <summary>
        ''' Companion flag read by XmlSerializer. While it is False the time element is not written,
        ''' whatever timeField holds, and it starts as False, so setting time alone leaves the
        ''' message unchanged.
        ''' </summary>
        Private timeFieldSpecified As Boolean
        
        Private timeStringField As String
        
        ''' <summary>
        ''' A Decimal, so fractional amounts such as 12.75 pass unchanged, unlike the Integer
        ''' amounts of PeriodV2 and Period.
        ''' </summary>
        Private amountField As Decimal
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property time() As Date
            Get
                Return Me.timeField
            End Get
            Set
                Me.timeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' SoapIgnore keeps the flag itself out of the message. XmlSerializer uses it through the
        ''' Specified naming rule: it writes time only when the flag is True, and sets the flag to
        ''' True when an incoming message carries time. For example, time = 08:00 with timeSpecified
        ''' False sends no time element.
        ''' </summary>
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property timeSpecified() As Boolean
            Get
                Return Me.timeFieldSpecified
            End Get
            Set
                Me.timeFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' A plain String with no format check; it is sent whenever it is set, independent of
        ''' timeSpecified.
        ''' </summary>
        Public Property timeString() As String
            Get
                Return Me.timeStringField
            End Get
            Set
                Me.timeStringField = value
            End Set
        End Property
        
        Public Property amount() As Decimal
            Get
                Return Me.amountField
            End Get
            Set
                Me.amountField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A forecast update for one date and one variable type, built from PeriodV3 slots. The section
    ''' can be given by a numeric sectionId, sent only when sectionIdSpecified is True, or by
    ''' extSectionId text. The variable type can be given by variableTypeId or extcodeVariableType.
    ''' The class does not choose between these.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class UpdateForecastV3
        
        ''' <summary>
        ''' One date per update, written date-only; the periods beneath it carry only times of day.
        ''' </summary>
        Private dateField As Date
        
        ''' <summary>
        ''' Always written, as 0 when unset, even when extcodeVariableType is the value in use,
        ''' because it has no Specified flag.
        ''' </summary>
        Private variableTypeIdField As Integer
        
        ''' <summary>
        ''' The slots for the date; their order and the uniqueness of their times are not checked
        ''' here, so duplicate times pass through.
        ''' </summary>
        Private periodsField() As PeriodV3
        
        Private validationErrorsField() As String
        
        ''' <summary>
        ''' Text alternative to variableTypeId, sent as set; nothing here requires that exactly one
        ''' of the two is filled.
        ''' </summary>
        Private extcodeVariableTypeField As String
        
        Private sectionIdField As Integer
        
        ''' <summary>
        ''' Starts as False, so sectionId is left out until this is set to True; setting sectionId
        ''' to 7 without it sends no section id.
        ''' </summary>
        Private sectionIdFieldSpecified As Boolean
        
        ''' <summary>
        ''' Text alternative to sectionId; it does not depend on sectionIdSpecified and is handled
        ''' like any other string.
        ''' </summary>
        Private extSectionIdField As String
        
        ''' <summary>
        ''' The brackets are needed because Date is a Visual Basic keyword; the property name and
        ''' element name stay date.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property [date]() As Date
            Get
                Return Me.dateField
            End Get
            Set
                Me.dateField = value
            End Set
        End Property
        
        Public Property variableTypeId() As Integer
            Get
                Return Me.variableTypeIdField
            End Get
            Set
                Me.variableTypeIdField = value
            End Set
        End Property
        
        Public Property periods() As PeriodV3()
            Get
                Return Me.periodsField
            End Get
            Set
                Me.periodsField = value
            End Set
        End Property
        
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
        
        Public Property extcodeVariableType() As String
            Get
                Return Me.extcodeVariableTypeField
            End Get
            Set
                Me.extcodeVariableTypeField = value
            End Set
        End Property
        
        Public Property sectionId() As Integer
            Get
                Return Me.sectionIdField
            End Get
            Set
                Me.sectionIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Never written as an element itself; it serves only as the Specified switch for
        ''' sectionId.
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
        
        Public Property extSectionId() As String
            Get
                Return Me.extSectionIdField
            End Get
            Set
                Me.extSectionIdField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The same slot idea, with the time as a free String and an Integer amount. The string is not
    ''' parsed or checked, so its format is whatever the caller writes.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class PeriodV2
        
        Private timeField As String
        
        ''' <summary>
        ''' An Integer. With Option Strict Off, a Decimal assigned here converts implicitly and
        ''' rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
        ''' </summary>
        Private amountField As Integer
        
        Public Property time() As String
            Get
                Return Me.timeField
            End Get
            Set
                Me.timeField = value
            End Set
        End Property
        
        Public Property amount() As Integer
            Get
                Return Me.amountField
            End Get
            Set
                Me.amountField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Same members and Specified rule as UpdateForecastV3, except that periods holds PeriodV2
    ''' items.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class UpdateForecastV2
        
        Private dateField As Date
        
        Private variableTypeIdField As Integer
        
        ''' <summary>
        ''' PeriodV2 items, so the times here are strings and the amounts are whole numbers.
        ''' </summary>
        Private periodsField() As PeriodV2
        
        Private validationErrorsField() As String
        
        Private extcodeVariableTypeField As String
        
        Private sectionIdField As Integer
        
        ''' <summary>
        ''' False by default; sectionId is dropped from the message until this is set.
        ''' </summary>
        Private sectionIdFieldSpecified As Boolean
        
        Private extSectionIdField As String
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property [date]() As Date
            Get
                Return Me.dateField
            End Get
            Set
                Me.dateField = value
            End Set
        End Property
        
        Public Property variableTypeId() As Integer
            Get
                Return Me.variableTypeIdField
            End Get
            Set
                Me.variableTypeIdField = value
            End Set
        End Property
        
        Public Property periods() As PeriodV2()
            Get
                Return Me.periodsField
            End Get
            Set
                Me.periodsField = value
            End Set
        End Property
        
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
        
        Public Property extcodeVariableType() As String
            Get
                Return Me.extcodeVariableTypeField
            End Get
            Set
                Me.extcodeVariableTypeField = value
            End Set
        End Property
        
        Public Property sectionId() As Integer
            Get
                Return Me.sectionIdField
            End Get
            Set
                Me.sectionIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property sectionIdSpecified() As Boolean
            Get
                Return Me.sectionIdFieldSpecified
            End Get
            Set
                Me.sectionIdFieldSpecified = value
            End Set
        End Property
        
        Public Property extSectionId() As String
            Get
                Return Me.extSectionIdField
            End Get
            Set
                Me.extSectionIdField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A slot with an xsd time and an Integer amount. Unlike PeriodV3, the time has no Specified
    ''' flag, so it is always written, as 00:00:00 when unset.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class Period
        
        Private timeField As Date
        
        ''' <summary>
        ''' An Integer like the one in PeriodV2, so fractional amounts are rounded, either by the
        ''' caller or implicitly on assignment.
        ''' </summary>
        Private amountField As Integer
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="time")>  _
        Public Property time() As Date
            Get
                Return Me.timeField
            End Get
            Set
                Me.timeField = value
            End Set
        End Property
        
        Public Property amount() As Integer
            Get
                Return Me.amountField
            End Get
            Set
                Me.amountField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Same contract as the V2 and V3 updates, built from Period slots with date-typed times.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class UpdateForecast
        
        Private dateField As Date
        
        Private variableTypeIdField As Integer
        
        ''' <summary>
        ''' Period items; each one's time is always serialized, because Period has no Specified
        ''' flag.
        ''' </summary>
        Private periodsField() As Period
        
        Private validationErrorsField() As String
        
        Private extcodeVariableTypeField As String
        
        Private sectionIdField As Integer
        
        ''' <summary>
        ''' Same switch as in the other updates: while it is False, sectionId is not written.
        ''' </summary>
        Private sectionIdFieldSpecified As Boolean
        
        Private extSectionIdField As String
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property [date]() As Date
            Get
                Return Me.dateField
            End Get
            Set
                Me.dateField = value
            End Set
        End Property
        
        Public Property variableTypeId() As Integer
            Get
                Return Me.variableTypeIdField
            End Get
            Set
                Me.variableTypeIdField = value
            End Set
        End Property
        
        Public Property periods() As Period()
            Get
                Return Me.periodsField
            End Get
            Set
                Me.periodsField = value
            End Set
        End Property
        
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
        
        Public Property extcodeVariableType() As String
            Get
                Return Me.extcodeVariableTypeField
            End Get
            Set
                Me.extcodeVariableTypeField = value
            End Set
        End Property
        
        Public Property sectionId() As Integer
            Get
                Return Me.sectionIdField
            End Get
            Set
                Me.sectionIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property sectionIdSpecified() As Boolean
            Get
                Return Me.sectionIdFieldSpecified
            End Get
            Set
                Me.sectionIdFieldSpecified = value
            End Set
        End Property
        
        Public Property extSectionId() As String
            Get
                Return Me.extSectionIdField
            End Get
            Set
                Me.extSectionIdField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One staffing row of the output: a span from fromDate plus fromTime to toDate plus toTime,
    ''' with a Decimal headCount for a category and an optional section. Dates are xsd date and
    ''' times are plain strings, so building a full timestamp means parsing the time string and
    ''' adding it to the date.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class OptimalStaffingPerHour
        
        Private fromDateField As Date
        
        ''' <summary>
        ''' Kept as a String; no format is enforced here, so a consumer must parse it itself and
        ''' handle bad text.
        ''' </summary>
        Private fromTimeField As String
        
        Private toDateField As Date
        
        ''' <summary>
        ''' Also a String, and nothing checks that the end of the span lies after its start.
        ''' </summary>
        Private toTimeField As String
        
        ''' <summary>
        ''' A Decimal, so fractional staffing such as 2.5 is representable; round it deliberately
        ''' when a whole number is needed.
        ''' </summary>
        Private headCountField As Decimal
        
        ''' <summary>
        ''' Always present on the row; 0 is what an unset category looks like.
        ''' </summary>
        Private categoryIdField As Integer
        
        Private sectionIdField As Integer
        
        ''' <summary>
        ''' On read, XmlSerializer sets this to True only when the row carries a sectionId, so check
        ''' it before trusting sectionId. A False flag with sectionId 0 means no section was given,
        ''' not section 0.
        ''' </summary>
        Private sectionIdFieldSpecified As Boolean
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property fromDate() As Date
            Get
                Return Me.fromDateField
            End Get
            Set
                Me.fromDateField = value
            End Set
        End Property
        
        Public Property fromTime() As String
            Get
                Return Me.fromTimeField
            End Get
            Set
                Me.fromTimeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property toDate() As Date
            Get
                Return Me.toDateField
            End Get
            Set
                Me.toDateField = value
            End Set
        End Property
        
        Public Property toTime() As String
            Get
                Return Me.toTimeField
            End Get
            Set
                Me.toTimeField = value
            End Set
        End Property
        
        Public Property headCount() As Decimal
            Get
                Return Me.headCountField
            End Get
            Set
                Me.headCountField = value
            End Set
        End Property
        
        Public Property categoryId() As Integer
            Get
                Return Me.categoryIdField
            End Get
            Set
                Me.categoryIdField = value
            End Set
        End Property
        
        Public Property sectionId() As Integer
            Get
                Return Me.sectionIdField
            End Get
            Set
                Me.sectionIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property sectionIdSpecified() As Boolean
            Get
                Return Me.sectionIdFieldSpecified
            End Get
            Set
                Me.sectionIdFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Result wrapper holding an array of hourly rows and a list of strings. Both are Nothing when
    ''' absent, so check them before looping.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class OptimalStaffingOutput
        
        Private optimalStaffingPerHourField() As OptimalStaffingPerHour
        
        Private validationErrorsField() As String
        
        Public Property optimalStaffingPerHour() As OptimalStaffingPerHour()
            Get
                Return Me.optimalStaffingPerHourField
            End Get
            Set
                Me.optimalStaffingPerHourField = value
            End Set
        End Property
        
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
    ''' A request for a date range, with an optional variable type and an optional section. Each
    ''' optional member is paired with its own Specified flag.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class OptimalStaffingInput
        
        ''' <summary>
        ''' fromDate and toDate are date-only range bounds; a time set on them is dropped, and no
        ''' check enforces fromDate &lt;= toDate.
        ''' </summary>
        Private fromDateField As Date
        
        Private toDateField As Date
        
        Private variableTypeIdField As Integer
        
        ''' <summary>
        ''' Leave it False to omit variableTypeId entirely; setting variableTypeId to 3 while this
        ''' is False sends no variable type.
        ''' </summary>
        Private variableTypeIdFieldSpecified As Boolean
        
        Private sectionIdField As Integer
        
        ''' <summary>
        ''' The same rule applies to sectionId: it is sent only once this is True.
        ''' </summary>
        Private sectionIdFieldSpecified As Boolean
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property fromDate() As Date
            Get
                Return Me.fromDateField
            End Get
            Set
                Me.fromDateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property toDate() As Date
            Get
                Return Me.toDateField
            End Get
            Set
                Me.toDateField = value
            End Set
        End Property
        
        Public Property variableTypeId() As Integer
            Get
                Return Me.variableTypeIdField
            End Get
            Set
                Me.variableTypeIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property variableTypeIdSpecified() As Boolean
            Get
                Return Me.variableTypeIdFieldSpecified
            End Get
            Set
                Me.variableTypeIdFieldSpecified = value
            End Set
        End Property
        
        Public Property sectionId() As Integer
            Get
                Return Me.sectionIdField
            End Get
            Set
                Me.sectionIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapIgnoreAttribute()>  _
        Public Property sectionIdSpecified() As Boolean
            Get
                Return Me.sectionIdFieldSpecified
            End Get
            Set
                Me.sectionIdFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One day's figures for a monthly view: a date, a Boolean red flag, two comment strings, a
    ''' memo, and Decimal sales and hour figures.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class MonthlyView
        
        Private dateField As Date
        
        ''' <summary>
        ''' A real Boolean, unlike the Integer flags elsewhere in this file, so it can only be True
        ''' or False, and it is False when unset.
        ''' </summary>
        Private redField As Boolean
        
        Private commentField As String
        
        ''' <summary>
        ''' sales, bSales and the three hours fields are Decimals that default to 0, so after
        ''' construction a missing figure and a true zero look the same.
        ''' </summary>
        Private salesField As Decimal
        
        Private bSalesField As Decimal
        
        ''' <summary>
        ''' fctHours, actHours and budHours are separate values; nothing here computes one from
        ''' another or compares them.
        ''' </summary>
        Private fctHoursField As Decimal
        
        Private actHoursField As Decimal
        
        Private budHoursField As Decimal
        
        ''' <summary>
        ''' A second comment string beside commentField; the class keeps the two independent.
        ''' </summary>
        Private cCommentField As String
        
        Private memoField As String
        
        ''' <summary>
        ''' Date-only, and the brackets are needed for the same keyword reason as in the forecast
        ''' classes.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="date")>  _
        Public Property [date]() As Date
            Get
                Return Me.dateField
            End Get
            Set
                Me.dateField = value
            End Set
        End Property
        
        Public Property red() As Boolean
            Get
                Return Me.redField
            End Get
            Set
                Me.redField = value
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
        
        Public Property sales() As Decimal
            Get
                Return Me.salesField
            End Get
            Set
                Me.salesField = value
            End Set
        End Property
        
        Public Property bSales() As Decimal
            Get
                Return Me.bSalesField
            End Get
            Set
                Me.bSalesField = value
            End Set
        End Property
        
        Public Property fctHours() As Decimal
            Get
                Return Me.fctHoursField
            End Get
            Set
                Me.fctHoursField = value
            End Set
        End Property
        
        Public Property actHours() As Decimal
            Get
                Return Me.actHoursField
            End Get
            Set
                Me.actHoursField = value
            End Set
        End Property
        
        Public Property budHours() As Decimal
            Get
                Return Me.budHoursField
            End Get
            Set
                Me.budHoursField = value
            End Set
        End Property
        
        Public Property cComment() As String
            Get
                Return Me.cCommentField
            End Get
            Set
                Me.cCommentField = value
            End Set
        End Property
        
        Public Property memo() As String
            Get
                Return Me.memoField
            End Get
            Set
                Me.memoField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A variable type record with an id, a name, four Integer flags and a ts timestamp, all
    ''' written on every serialization.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Public Class VariableType
        
        Private idField As Integer
        
        Private nameField As String
        
        ''' <summary>
        ''' An Integer flag; several of these flags may be nonzero at once, since nothing here makes
        ''' them exclusive.
        ''' </summary>
        Private isSalesField As Integer
        
        Private isTransactionsField As Integer
        
        Private isWorkedHoursField As Integer
        
        ''' <summary>
        ''' Same Integer flag form as isSales; any value is accepted.
        ''' </summary>
        Private isCalculatedField As Integer
        
        ''' <summary>
        ''' A full dateTime on the wire, like the other ts members.
        ''' </summary>
        Private tsField As Date
        
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property isSales() As Integer
            Get
                Return Me.isSalesField
            End Get
            Set
                Me.isSalesField = value
            End Set
        End Property
        
        Public Property isTransactions() As Integer
            Get
                Return Me.isTransactionsField
            End Get
            Set
                Me.isTransactionsField = value
            End Set
        End Property
        
        Public Property isWorkedHours() As Integer
            Get
                Return Me.isWorkedHoursField
            End Get
            Set
                Me.isWorkedHoursField = value
            End Set
        End Property
        
        Public Property isCalculated() As Integer
            Get
                Return Me.isCalculatedField
            End Get
            Set
                Me.isCalculatedField = value
            End Set
        End Property
        
        Public Property ts() As Date
            Get
                Return Me.tsField
            End Get
            Set
                Me.tsField = value
            End Set
        End Property
    End Class
    
End Namespace
