' Wraps the outcome of each asynchronous web-service call so that a completion handler can read
' the returned value together with the error and cancellation state. Every class here follows one
' pattern. A Friend constructor receives the raw results array plus the exception, cancelled flag
' and caller token, passes the last three to AsyncCompletedEventArgs, and keeps the array. Each
' typed Result property first lets the base class throw if the call failed or was cancelled, then
' converts the first array element to that operation's return type. Handlers should therefore
' check Error and Cancelled before touching Result, or be ready to catch what it throws.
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
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them, and
    ''' DesignerCategory("code") keeps the IDE from opening the class in a designer view.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestEmailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw values returned by the service call; only element 0 is ever read, and only
        ''' when Result is requested.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in the same assembly can construct it; a null exception together
        ''' with cancelled False marks a successful call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class stores these three values and exposes them as Error, Cancelled and
            ' UserState, which RaiseExceptionIfNecessary consults.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Valid only after a successful call; on a failed or cancelled call, reading it throws
        ''' instead of returning a default.
        ''' </summary>
        Public ReadOnly Property Result() As cTestEmailResult
            Get
                ' Throws a TargetInvocationException wrapping Error when one is set, or
                ' InvalidOperationException when the call was cancelled; the check runs on every
                ' read, so repeated reads of a failed result keep throwing.
                Me.RaiseExceptionIfNecessary
                ' Requires results to hold at least one element, since an empty array raises
                ' IndexOutOfRangeException here; a Nothing element yields Nothing rather than an
                ' error, and an element of an unrelated type fails with InvalidCastException.
                Return CType(Me.results(0),cTestEmailResult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ListPosLinkTransactionsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same raw array as in the other classes, but here element 0 is expected to be an array
        ''' itself.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns the array object held in element 0 as it is; no new array is built, so changes
        ''' made by one handler are seen by any other reader of this Result.
        ''' </summary>
        Public ReadOnly Property Result() As cListPosLinkTransactionsResult()
            Get
                Me.RaiseExceptionIfNecessary
                ' The cast applies to the array as a whole; a stored array with an incompatible
                ' element type fails with InvalidCastException rather than having its elements
                ' converted one by one.
                Return CType(Me.results(0),cListPosLinkTransactionsResult())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CleanupStockNetFolderCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A value type, so unlike the reference-typed results elsewhere it never reaches the
        ''' caller as Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off this converts the Object at run time, so a boxed Integer
                ' also works; a Nothing element becomes 0, which cannot be told apart from a real
                ' zero.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ClearAllTempFilesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As CLEARTEMPFILES_RESULT
            Get
                ' Both this check and the cast below run on every read, so caching Result in a
                ' local is cheaper when it is used repeatedly.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),CLEARTEMPFILES_RESULT)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckStockNetDataFolderCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cCheckStockNetDataFolderResult
            Get
                ' The check comes before the index so that a failed or cancelled call reports its
                ' own cause rather than an indexing or cast error from whatever array it carried.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cCheckStockNetDataFolderResult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PurgeProdMoveCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPurgeProdMoveResult
            Get
                ' Nothing here inspects the content of the returned object; any success or failure
                ' flags inside it are for the caller to examine after this getter returns.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cPurgeProdMoveResult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ExportGRNCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cExportGRNResult
            Get
                ' Only the first element is used; any further elements in results are kept but
                ' never exposed by this class.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cExportGRNResult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RecreateOptimaExportFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPopulateJournalTransactionTableResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cPopulateJournalTransactionTableResult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLocationTotalsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The returned object is the instance stored in results, so every read gives the same
        ''' reference rather than a fresh copy.
        ''' </summary>
        Public ReadOnly Property Result() As cLocationTotalsRec
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cLocationTotalsRec)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RecreateTableStructureCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same read path as the other Result properties: base-class failure check first, then a
        ''' cast of element 0.
        ''' </summary>
        Public ReadOnly Property Result() As cRecreateTableResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cRecreateTableResult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ReSeedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' An empty array here surfaces as IndexOutOfRangeException only after the error check
        ''' passes, that is, only on a call that otherwise reported success.
        ''' </summary>
        Public ReadOnly Property Result() As cReseedResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cReseedResult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLastErrorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The same failure rules apply here, so a failed call throws on read instead of handing
        ''' back a text value.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing element returns Nothing, not an empty string; with Option Strict Off a
                ' non-string element is converted to its string form instead of failing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

End Namespace
