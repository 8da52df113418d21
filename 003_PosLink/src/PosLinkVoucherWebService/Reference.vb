' Defines one XML-serialized reply type and a set of completion-event argument classes for an
' asynchronous call pattern. Each event-args class stores the object array produced when an
' asynchronous call finishes. It passes the error, cancellation flag and caller state to
' AsyncCompletedEventArgs. It then exposes the first array element as a typed Result. Reading
' Result first rethrows any stored error or cancellation, so a handler should test Error and
' Cancelled before touching it. Option Strict Off lets the CType casts below narrow from Object
' without compile-time checks.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PosLinkVoucherWebService
    
    ''' <summary>
    ''' The XML serializer matches elements by public property name inside this namespace, so
    ''' renaming a property or changing the namespace stops replies from binding and leaves those
    ''' properties at their defaults. The serializer also needs the implicit public parameterless
    ''' constructor and read/write properties kept as they are.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinkvoucherservice.example/")>  _
    Public Class cServiceTestResult
        
        ''' <summary>
        ''' Backing fields are private, so serialization goes entirely through the public properties
        ''' below.
        ''' </summary>
        Private m_szVersionField As String
        
        ''' <summary>
        ''' Company status comes as an enum code here, paired with free text in the next field; the
        ''' location fields repeat the same pairing.
        ''' </summary>
        Private m_eCompanyErrorField As eNumErrorStatus
        
        Private m_szCompanyErrorField As String
        
        Private m_eLocationErrorField As eNumErrorStatus
        
        Private m_szLocationErrorField As String
        
        ''' <summary>
        ''' If the element is absent from a reply, this stays at the Boolean default False, which
        ''' reads the same as an explicit negative.
        ''' </summary>
        Private m_bWebServiceCredentialsValidField As Boolean
        
        ''' <summary>
        ''' Property names double as XML element names, so keep each one spelled exactly as the
        ''' service sends it.
        ''' </summary>
        Public Property m_szVersion() As String
            Get
                Return Me.m_szVersionField
            End Get
            Set
                Me.m_szVersionField = value
            End Set
        End Property
        
        Public Property m_eCompanyError() As eNumErrorStatus
            Get
                Return Me.m_eCompanyErrorField
            End Get
            Set
                Me.m_eCompanyErrorField = value
            End Set
        End Property
        
        Public Property m_szCompanyError() As String
            Get
                Return Me.m_szCompanyErrorField
            End Get
            Set
                Me.m_szCompanyErrorField = value
            End Set
        End Property
        
        Public Property m_eLocationError() As eNumErrorStatus
            Get
                Return Me.m_eLocationErrorField
            End Get
            Set
                Me.m_eLocationErrorField = value
            End Set
        End Property
        
        Public Property m_szLocationError() As String
            Get
                Return Me.m_szLocationErrorField
            End Get
            Set
                Me.m_szLocationErrorField = value
            End Set
        End Property
        
        Public Property m_bWebServiceCredentialsValid() As Boolean
            Get
                Return Me.m_bWebServiceCredentialsValidField
            End Get
            Set
                Me.m_bWebServiceCredentialsValidField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of a finished asynchronous call whose return value is a
    ''' cSetUpdateDateResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetLastUpdateDateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of the finished call, in order; only element 0, the method's return value,
        ''' is read by Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend scope means only code in the same assembly can build these arguments. The base
        ''' class keeps the exception, cancelled flag and userState for the handler.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cSetUpdateDateResult
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, so no cast is attempted on a
                ' failed call.
                Me.RaiseExceptionIfNecessary
                ' An empty array would throw IndexOutOfRangeException here. A Nothing element
                ' returns Nothing, so callers must still null-check the result object.
                Return CType(Me.results(0),cSetUpdateDateResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as the class above, but the return value is a plain Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class KeepAliveCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Unlike the reference-typed results, a Nothing element converts to False here rather than
        ''' staying Nothing. A missing value therefore cannot be told apart from a real False.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps the finished call whose return value is the cServiceTestResult defined at the top of
    ''' this file.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ServiceTestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cServiceTestResult
            Get
                ' A handler that skips checking Error gets the original failure rethrown from this
                ' getter, wrapped rather than raised directly.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cServiceTestResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a finished call whose return value is a cListVouchersResult; the pattern matches the
    ''' classes above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ListVouchersCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cListVouchersResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cListVouchersResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The typed result is cOnUseVoucherResult, the same type used by
    ''' OnUseVoucherCompletedEventArgs. Code that reads one can also read the other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class OnReverseVoucherCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cOnUseVoucherResult
            Get
                Me.RaiseExceptionIfNecessary
                ' Casts to the shared cOnUseVoucherResult type; a different runtime type in
                ' element 0 throws InvalidCastException after the error check has passed.
                Return CType(Me.results(0),cOnUseVoucherResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Shares its result type with the reverse-voucher arguments above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class OnUseVoucherCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cOnUseVoucherResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cOnUseVoucherResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Carries a cOnIssueMultiVoucherResult, distinct from the single-issue result type further
    ''' down.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class OnIssueMultiVoucherCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cOnIssueMultiVoucherResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cOnIssueMultiVoucherResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a finished call returning cPollReceiptVouchersResult; construction and Result follow
    ''' the same pattern.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PollReceiptVouchersCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPollReceiptVouchersResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cPollReceiptVouchersResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Single-issue counterpart of the multi-issue arguments, carrying a cOnIssueVoucherResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class OnIssueVoucherCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cOnIssueVoucherResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cOnIssueVoucherResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Return value is a plain String rather than a result object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class KeyGenCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing element stays Nothing after the cast to String, so callers should not
                ' assume a non-empty value.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a finished call returning cGetSurveysResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetSurveysCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' As in every class here, reading this after a failed or cancelled call throws instead of
        ''' returning Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As cGetSurveysResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetSurveysResult)
            End Get
        End Property
    End Class
End Namespace
