' Holds the record returned by a postcode call and the arguments passed when that call completes
' asynchronously. cPostCodeResult is a plain XML-serializable holder: each public property reads
' and writes one private backing field. XmlSerializer maps those public properties to and from the
' message under the namespace given in XmlTypeAttribute.
' PopulateWeatherForPostCodeCompletedEventArgs receives the raw results array together with any
' exception and the cancellation flag. It exposes the first result, typed as cPostCodeResult, once
' the base class has confirmed that the call neither failed nor was cancelled.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EposFileImportService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.jalnodex.co.uk/FileImportService")>  _
    Partial Public Class cPostCodeResult
        
        ''' <summary>
        ''' XmlSerializer names elements after the public properties, not these fields, so renaming
        ''' a property such as m_szPostCode changes the element name in the message, while renaming
        ''' a field does not.
        ''' </summary>
        Private m_szPostCodeField As String
        
        ''' <summary>
        ''' Date is a value type, so when no date arrives this stays at Date.MinValue rather than
        ''' Nothing.
        ''' </summary>
        Private m_dtLastDateField As Date
        
        Private m_szLastErrorField As String
        
        ''' <summary>
        ''' The Integer and Boolean fields default to 0 and False, so an element missing from the
        ''' message cannot be told apart from a real zero or False.
        ''' </summary>
        Private m_iRecordsUpdatedField As Integer
        
        Private m_iModifiedField As Integer
        
        Private m_bInvalidPostCodeField As Boolean
        
        Private m_szInwardPostCodeField As String
        
        Private m_szCountryCodeField As String
        
        Private m_szPlaceField As String
        
        Private m_szCompanyCodeField As String
        
        Private m_szLocationField As String
        
        '''<remarks/>
        Public Property m_szPostCode() As String
            Get
                Return Me.m_szPostCodeField
            End Get
            Set
                Me.m_szPostCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_dtLastDate() As Date
            Get
                Return Me.m_dtLastDateField
            End Get
            Set
                Me.m_dtLastDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szLastError() As String
            Get
                Return Me.m_szLastErrorField
            End Get
            Set
                Me.m_szLastErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iRecordsUpdated() As Integer
            Get
                Return Me.m_iRecordsUpdatedField
            End Get
            Set
                Me.m_iRecordsUpdatedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iModified() As Integer
            Get
                Return Me.m_iModifiedField
            End Get
            Set
                Me.m_iModifiedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_bInvalidPostCode() As Boolean
            Get
                Return Me.m_bInvalidPostCodeField
            End Get
            Set
                Me.m_bInvalidPostCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szInwardPostCode() As String
            Get
                Return Me.m_szInwardPostCodeField
            End Get
            Set
                Me.m_szInwardPostCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szCountryCode() As String
            Get
                Return Me.m_szCountryCodeField
            End Get
            Set
                Me.m_szCountryCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szPlace() As String
            Get
                Return Me.m_szPlaceField
            End Get
            Set
                Me.m_szPlaceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szCompanyCode() As String
            Get
                Return Me.m_szCompanyCodeField
            End Get
            Set
                Me.m_szCompanyCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szLocation() As String
            Get
                Return Me.m_szLocationField
            End Get
            Set
                Me.m_szLocationField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class PopulateWeatherForPostCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the values returned by the call; only element 0 is ever read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly builds these arguments; the exception and
        ''' cancelled flag go to AsyncCompletedEventArgs, which later decides whether Result may be
        ''' read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As cPostCodeResult
            Get
                ' Throws when the base class holds an error, wrapping it, or when the operation
                ' was cancelled, so the cast below runs only after a completed call.
                Me.RaiseExceptionIfNecessary
                ' CType passes Nothing through unchanged and throws InvalidCastException if
                ' element 0 is of another type.
                Return CType(Me.results(0),cPostCodeResult)
            End Get
        End Property
    End Class
End Namespace
