' Wraps the outcome of each asynchronous web-service call in a typed event-argument object, one
' class per operation, all built the same way. Each constructor hands the error, cancellation flag
' and caller state to AsyncCompletedEventArgs and keeps the raw return values in a private Object
' array. Reading Result first lets the base class rethrow a stored failure or report a
' cancellation, and only then casts the first array slot to the operation's return type. Handlers
' should therefore check Error or Cancelled before touching Result, or be ready for the exceptions
' it raises.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EPOSDataImportWebService
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, and DesignerCategory "code"
    ''' keeps the designer from opening the class as a visual component.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetSessionSalesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the call's raw return values, and only slot 0 is ever read. An array that is
        ''' Nothing or empty would make Result fail with NullReferenceException or
        ''' IndexOutOfRangeException once the error checks pass.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend restricts construction to this assembly. Passing exception, cancelled and
        ''' userState to the base makes Error, Cancelled and UserState reflect this call's outcome.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Only the array reference is stored, so later writes to the caller's array show
            ' through Result.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cSessionSalesRec()
            Get
                ' The base checks Error first and throws a TargetInvocationException wrapping it.
                ' Otherwise, if Cancelled is set, it throws InvalidOperationException, so a failed
                ' call never reaches the cast below.
                Me.RaiseExceptionIfNecessary
                ' The slot is cast to an array of records: a Nothing slot yields Nothing rather
                ' than an empty array, and a slot of any other type throws InvalidCastException.
                Return CType(Me.results(0),cSessionSalesRec())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckCompanyCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Unlike the session-sales result, this returns a single result object, so callers get one
        ''' record rather than a collection.
        ''' </summary>
        Public ReadOnly Property Result() As cCheckCompanyResult
            Get
                Me.RaiseExceptionIfNecessary
                ' A reference-type CType leaves Nothing as Nothing, so a missing return value
                ' reaches the caller as a null result, not an exception.
                Return CType(Me.results(0),cCheckCompanyResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TriggerOptimaImportCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' This is the only Result here that returns a value type, so it can never be Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType to Long goes through Visual Basic's runtime
                ' conversion, so a boxed Integer 7 becomes 7L and a Nothing slot becomes 0. A
                ' result of 0 cannot be told apart from a missing value.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ReCreateBAAFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Same construction pattern as the other classes; the base-class fields are set before
        ''' results, but nothing reads either until Result is called.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cReCreateBAAFileResult
            Get
                ' A handler that reads Result without first testing Error will see the original
                ' failure only as InnerException of the TargetInvocationException thrown here.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cReCreateBAAFileResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateTransPostSettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Cancelled is passed through unchanged; when it is True with no exception, Result throws
        ''' InvalidOperationException instead of returning.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cUpdateTransPostSettingsResult
            Get
                ' Each read repeats the error and cancellation checks, so reading Result twice on
                ' a failed call throws twice.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cUpdateTransPostSettingsResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ImportFourthLocationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The returned object is the same instance held in the array, so changes made to it by one
        ''' handler are seen by every other handler sharing these arguments.
        ''' </summary>
        Public ReadOnly Property Result() As cFourthImportResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cFourthImportResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ExportFourthTACompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cExportFourthTAResult
            Get
                ' The checks sit inside the getter, not the constructor, so creating these
                ' arguments for a failed call never throws; only reading Result does.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cExportFourthTAResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ReProcessFourthTeamHoursCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns the team-hours export result object; as with the other reference-typed results,
        ''' Nothing passes straight through.
        ''' </summary>
        Public ReadOnly Property Result() As cFourthTeamHoursExportResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cFourthTeamHoursExportResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ExportFourthLocationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cFourthExportResult
            Get
                ' Mismatched types surface here as InvalidCastException, not at construction,
                ' because the array is stored untyped.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cFourthExportResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BaaSalesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Follows the same check-then-cast order as the other classes; only the target type
        ''' differs.
        ''' </summary>
        Public ReadOnly Property Result() As cBAASalesExportResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cBAASalesExportResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetCurrencyRatesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A cancelled call throws here even when results holds data, since the cancellation check
        ''' runs before the array is read.
        ''' </summary>
        Public ReadOnly Property Result() As cGetCurrencyRatesResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetCurrencyRatesResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ImportRezDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' As the last of these classes, it follows the same contract: inspect Error and Cancelled
        ''' first, and read Result only once both show success.
        ''' </summary>
        Public ReadOnly Property Result() As cRezDataImportResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cRezDataImportResult)
            End Get
        End Property
    End Class
    
End Namespace
