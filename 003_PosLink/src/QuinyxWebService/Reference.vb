' Defines seven SOAP-encoded record types for user-defined fields, their values, the link from a
' shift to a value, and an order record. Each property reads and writes one private backing field
' with no validation. The SoapTypeAttribute namespace and the public property names together fix
' how the records appear in the encoded message. The Update records each end with a
' validationErrors string array, which the Get records lack. Some values differ in name or type
' between the Update and Get forms of the same record, so code that copies between them has to
' convert.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace QuinyxWebService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class UpdateUserDefinedShift
        
        ''' <summary>
        ''' Every Integer field in these records is a value type, so it defaults to 0 and is written
        ''' to the message even when never set; 0 cannot stand for a value left out.
        ''' </summary>
        Private idField As Integer
        
        ''' <summary>
        ''' A String here, whereas GetUserDefinedShift holds udf_value_id as an Integer, so copying
        ''' between the two records needs CStr or CInt, and CInt throws on text that is not a
        ''' number.
        ''' </summary>
        Private udf_value_idField As String
        
        ''' <summary>
        ''' Starts as Nothing; code reading it must handle Nothing as well as an empty array before
        ''' looping over it.
        ''' </summary>
        Private validationErrorsField() As String
        
        '''<remarks/>
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property udf_value_id() As String
            Get
                Return Me.udf_value_idField
            End Get
            Set
                Me.udf_value_idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                ' Stores the array reference it is given, so later changes the caller makes to
                ' that array show through this property.
                Me.validationErrorsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class UpdateUserDefinedValue
        
        ''' <summary>
        ''' Besides the members it shares with GetUserDefinedFieldValue, this record carries
        ''' filterable and validationErrors, which the Get form does not have.
        ''' </summary>
        Private idField As Integer
        
        ''' <summary>
        ''' Kept as an Integer in both the Update and Get forms of the value record, so it can be
        ''' copied across without conversion.
        ''' </summary>
        Private udf_idField As Integer
        
        ''' <summary>
        ''' Strings default to Nothing; the setter stores whatever it is given, including Nothing or
        ''' an empty string, without checks.
        ''' </summary>
        Private nameField As String
        
        ''' <summary>
        ''' filterable, uniqueResource and active are Integers rather than Booleans; assigning a
        ''' Boolean converts True to -1 in Visual Basic, so set them with explicit Integer values.
        ''' </summary>
        Private filterableField As Integer
        
        Private uniqueResourceField As Integer
        
        Private activeField As Integer
        
        ''' <summary>
        ''' restaurant_id is sent under this exact name; the underscore-style names come from the
        ''' public properties, so renaming a property changes the element it maps to.
        ''' </summary>
        Private restaurant_idField As Integer
        
        ''' <summary>
        ''' Only the Update records declare a validationErrors array; none of the Get records has
        ''' one.
        ''' </summary>
        Private validationErrorsField() As String
        
        '''<remarks/>
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property udf_id() As Integer
            Get
                Return Me.udf_idField
            End Get
            Set
                Me.udf_idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                ' Setters do no trimming or validation, so a name with surrounding spaces is sent
                ' with those spaces.
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property filterable() As Integer
            Get
                Return Me.filterableField
            End Get
            Set
                Me.filterableField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property uniqueResource() As Integer
            Get
                Return Me.uniqueResourceField
            End Get
            Set
                Me.uniqueResourceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property active() As Integer
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property restaurant_id() As Integer
            Get
                Return Me.restaurant_idField
            End Get
            Set
                Me.restaurant_idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class UpdateUserDefinedField
        
        ''' <summary>
        ''' UpdateUserDefinedField shares id, name, filterable and type with GetUserDefinedField,
        ''' but lacks that record's customer_id and isDeleted members.
        ''' </summary>
        Private idField As Integer
        
        Private nameField As String
        
        Private filterableField As Integer
        
        ''' <summary>
        ''' functionGroup is a String, while GetUserDefinedField has function_group as an Integer;
        ''' both name and type differ, so they map to different elements and need an explicit
        ''' conversion when copied.
        ''' </summary>
        Private functionGroupField As String
        
        ''' <summary>
        ''' The field is typeField, but the property below is bracketed as [type] because Type is a
        ''' Visual Basic keyword; the brackets do not change the serialized name.
        ''' </summary>
        Private typeField As Integer
        
        Private validationErrorsField() As String
        
        '''<remarks/>
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property filterable() As Integer
            Get
                Return Me.filterableField
            End Get
            Set
                Me.filterableField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property functionGroup() As String
            Get
                Return Me.functionGroupField
            End Get
            Set
                ' Accepts any string, including one that is not a number, which matters if it is
                ' later converted to the Integer function_group.
                Me.functionGroupField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property [type]() As Integer
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class GetUserDefinedShift
        
        ''' <summary>
        ''' GetUserDefinedShift holds only two Integers, id and udf_value_id, and unlike
        ''' UpdateUserDefinedShift it has no validationErrors member.
        ''' </summary>
        Private idField As Integer
        
        Private udf_value_idField As Integer
        
        '''<remarks/>
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property udf_value_id() As Integer
            Get
                Return Me.udf_value_idField
            End Get
            Set
                Me.udf_value_idField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class GetUserDefinedFieldValue
        
        ''' <summary>
        ''' GetUserDefinedFieldValue has six members, all Integers except name, and each matches its
        ''' counterpart in UpdateUserDefinedValue by name and type.
        ''' </summary>
        Private idField As Integer
        
        Private udf_idField As Integer
        
        Private nameField As String
        
        Private uniqueResourceField As Integer
        
        Private activeField As Integer
        
        ''' <summary>
        ''' restaurant_id, udf_id and id are all Integers, so they copy straight across to
        ''' UpdateUserDefinedValue.
        ''' </summary>
        Private restaurant_idField As Integer
        
        '''<remarks/>
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property udf_id() As Integer
            Get
                Return Me.udf_idField
            End Get
            Set
                Me.udf_idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property uniqueResource() As Integer
            Get
                Return Me.uniqueResourceField
            End Get
            Set
                Me.uniqueResourceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property active() As Integer
            Get
                Return Me.activeField
            End Get
            Set
                ' A plain Integer with no range check, so any value read from the message is kept
                ' as it is.
                Me.activeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property restaurant_id() As Integer
            Get
                Return Me.restaurant_idField
            End Get
            Set
                Me.restaurant_idField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class GetUserDefinedField
        
        ''' <summary>
        ''' GetUserDefinedField has seven members, all Integers except name.
        ''' </summary>
        Private idField As Integer
        
        Private nameField As String
        
        ''' <summary>
        ''' filterable is an Integer in all three records that carry it, so values move between them
        ''' unchanged.
        ''' </summary>
        Private filterableField As Integer
        
        Private function_groupField As Integer
        
        ''' <summary>
        ''' Read through the [type] property; the field name differs only by its Field suffix, like
        ''' every other backing field.
        ''' </summary>
        Private typeField As Integer
        
        ''' <summary>
        ''' Among the user-defined field records, only this one has customer_id.
        ''' </summary>
        Private customer_idField As Integer
        
        ''' <summary>
        ''' isDeleted is an Integer, not a Boolean, and appears only in this record; no Update
        ''' record here has a member to set it.
        ''' </summary>
        Private isDeletedField As Integer
        
        '''<remarks/>
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property filterable() As Integer
            Get
                Return Me.filterableField
            End Get
            Set
                Me.filterableField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property function_group() As Integer
            Get
                Return Me.function_groupField
            End Get
            Set
                Me.function_groupField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property [type]() As Integer
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property customer_id() As Integer
            Get
                Return Me.customer_idField
            End Get
            Set
                Me.customer_idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property isDeleted() As Integer
            Get
                Return Me.isDeletedField
            End Get
            Set
                Me.isDeletedField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class UpdateCrmOrder
        
        ''' <summary>
        ''' UpdateCrmOrder has nineteen members; customerId and customerNo, like decisionId and
        ''' decisionNo, are a numeric member and a text member set independently, and nothing here
        ''' keeps each pair in agreement.
        ''' </summary>
        Private customerIdField As Integer
        
        Private customerNoField As String
        
        Private decisionIdField As Integer
        
        ''' <summary>
        ''' decisionNo and customerNo are Strings, so leading zeros such as 007 are kept, which an
        ''' Integer would drop.
        ''' </summary>
        Private decisionNoField As String
        
        ''' <summary>
        ''' decisionTypeExtCode is free text passed through as given; the class applies no list of
        ''' allowed codes.
        ''' </summary>
        Private decisionTypeExtCodeField As String
        
        ''' <summary>
        ''' begDate, endDate, decisionDate and reportFrom are Strings, not Dates, so the serializer
        ''' sends the text unchanged; the caller fixes the date format, and the class does no
        ''' parsing or range check, so an endDate before begDate is accepted.
        ''' </summary>
        Private begDateField As String
        
        Private endDateField As String
        
        ''' <summary>
        ''' expires, periodType, periodInterval and increasedFee are Integers with no range checks;
        ''' a negative value is stored and sent as is.
        ''' </summary>
        Private expiresField As Integer
        
        Private periodTypeField As Integer
        
        ''' <summary>
        ''' The three hour values are Decimals, which hold base-ten fractions exactly: setting 7.5
        ''' sends 7.5, where a Double could carry a binary approximation of values such as 0.1.
        ''' </summary>
        Private hoursType1Field As Decimal
        
        Private hoursType2Field As Decimal
        
        Private hoursType3Field As Decimal
        
        Private decisionDateField As String
        
        Private reportFromField As String
        
        Private periodIntervalField As Integer
        
        Private increasedFeeField As Integer
        
        ''' <summary>
        ''' hourlyFee is a Decimal while increasedFee above is an Integer, so the two fee members
        ''' cannot share one variable without conversion.
        ''' </summary>
        Private hourlyFeeField As Decimal
        
        ''' <summary>
        ''' info defaults to Nothing and has no length limit in this class.
        ''' </summary>
        Private infoField As String
        
        Private validationErrorsField() As String
        
        '''<remarks/>
        Public Property customerId() As Integer
            Get
                Return Me.customerIdField
            End Get
            Set
                Me.customerIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property customerNo() As String
            Get
                Return Me.customerNoField
            End Get
            Set
                Me.customerNoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property decisionId() As Integer
            Get
                Return Me.decisionIdField
            End Get
            Set
                Me.decisionIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property decisionNo() As String
            Get
                Return Me.decisionNoField
            End Get
            Set
                Me.decisionNoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property decisionTypeExtCode() As String
            Get
                Return Me.decisionTypeExtCodeField
            End Get
            Set
                Me.decisionTypeExtCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property begDate() As String
            Get
                Return Me.begDateField
            End Get
            Set
                Me.begDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property endDate() As String
            Get
                Return Me.endDateField
            End Get
            Set
                Me.endDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property expires() As Integer
            Get
                Return Me.expiresField
            End Get
            Set
                Me.expiresField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property periodType() As Integer
            Get
                Return Me.periodTypeField
            End Get
            Set
                Me.periodTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hoursType1() As Decimal
            Get
                Return Me.hoursType1Field
            End Get
            Set
                Me.hoursType1Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hoursType2() As Decimal
            Get
                Return Me.hoursType2Field
            End Get
            Set
                Me.hoursType2Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hoursType3() As Decimal
            Get
                Return Me.hoursType3Field
            End Get
            Set
                Me.hoursType3Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property decisionDate() As String
            Get
                Return Me.decisionDateField
            End Get
            Set
                Me.decisionDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property reportFrom() As String
            Get
                Return Me.reportFromField
            End Get
            Set
                Me.reportFromField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property periodInterval() As Integer
            Get
                Return Me.periodIntervalField
            End Get
            Set
                Me.periodIntervalField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property increasedFee() As Integer
            Get
                Return Me.increasedFeeField
            End Get
            Set
                Me.increasedFeeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hourlyFee() As Decimal
            Get
                Return Me.hourlyFeeField
            End Get
            Set
                Me.hourlyFeeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property info() As String
            Get
                Return Me.infoField
            End Get
            Set
                ' Stored exactly as given; the serializer escapes characters such as & and < when
                ' writing it.
                Me.infoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property validationErrors() As String()
            Get
                Return Me.validationErrorsField
            End Get
            Set
                Me.validationErrorsField = value
            End Set
        End Property
    End Class
    
End Namespace
