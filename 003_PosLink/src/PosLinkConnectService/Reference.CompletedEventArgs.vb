' Three delegate and event-args pairs carry the outcome of asynchronous ReleaseTransaction,
' UpdateOrderAndLock and ConnectedPOSClients calls to their completed-event handlers. Each args
' class keeps the call's raw reply array and passes the exception, cancel flag and user state to
' the AsyncCompletedEventArgs base. Reading Result first rethrows any stored error or
' cancellation, then casts element 0 to the typed result. ReleaseTransaction and
' UpdateOrderAndLock both yield cUpdateOrderResult. The constructors are Friend, so only code in
' this assembly creates these args.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PosLinkConnectService
    
    ''' <summary>
    ''' Handlers receive the sender and the completed args, and read Result only after checking
    ''' Error or Cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ReleaseTransactionCompletedEventHandler(ByVal sender As Object, ByVal e As ReleaseTransactionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ReleaseTransactionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Untyped reply values from the call; only element 0 is ever read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base keeps exception, cancelled and userState, which RaiseExceptionIfNecessary
            ' checks later.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As cUpdateOrderResult
            Get
                ' If Error is set, this throws a TargetInvocationException wrapping it; if the
                ' call was cancelled, it throws InvalidOperationException, so Result never hands
                ' back data from a failed call.
                Me.RaiseExceptionIfNecessary
                ' An empty array fails here with IndexOutOfRangeException, and a value of another
                ' type fails with InvalidCastException.
                Return CType(Me.results(0),cUpdateOrderResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub UpdateOrderAndLockCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateOrderAndLockCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateOrderAndLockCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as the ReleaseTransaction args: reply values, of which element 0 holds the
        ''' result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As cUpdateOrderResult
            Get
                ' Rethrows a stored error or cancellation before the cast below.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cUpdateOrderResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConnectedPOSClientsCompletedEventHandler(ByVal sender As Object, ByVal e As ConnectedPOSClientsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConnectedPOSClientsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array whose element 0 holds a cConnectedPOSClientsResult.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As cConnectedPOSClientsResult
            Get
                ' Guards against reading a result from a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cConnectedPOSClientsResult)
            End Get
        End Property
    End Class
End Namespace
