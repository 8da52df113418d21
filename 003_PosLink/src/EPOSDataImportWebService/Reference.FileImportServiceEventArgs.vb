' Defines the handler signatures and the typed completion arguments for web-service operations
' that run asynchronously and report back through Completed events. Each delegate in the first
' namespace fixes the handler shape for one operation. Operations with nothing to return pass the
' plain AsyncCompletedEventArgs, and the rest pass a typed argument class. Each class in the
' second namespace keeps the object array holding a finished call's return value, while its base
' class keeps the error, cancel flag and caller state. Reading Result first rethrows any recorded
' failure or cancellation and only then converts the first array element to the operation's return
' type, so handlers should check Error or Cancelled before reading Result.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EPOSDataImportWebService
    
    ''' <summary>
    ''' The handler gets only the base completion arguments, so there is no return value to read.
    ''' The sender is whatever object raised the event, and e carries Error, Cancelled and the
    ''' UserState given when the call was started.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CheckForNotClockedOffCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Takes a typed argument class rather than the plain base arguments, so a handler can read the
    ''' operation's return value through that class's Result property once it has checked e.Error.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CheckStockNetDataFolderCompletedEventHandler(ByVal sender As Object, ByVal e As CheckStockNetDataFolderCompletedEventArgs)
    
    ''' <summary>
    ''' Same two-parameter shape as every other delegate here; only the type of e differs, which
    ''' lets a handler reach the typed Result without casting e itself.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CleanupStockNetFolderCompletedEventHandler(ByVal sender As Object, ByVal e As CleanupStockNetFolderCompletedEventArgs)
    
    ''' <summary>
    ''' A handler of this type is called once per finished call. A handler that reads e.Result on a
    ''' failed or cancelled call gets an exception instead of a value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ClearAllTempFilesCompletedEventHandler(ByVal sender As Object, ByVal e As ClearAllTempFilesCompletedEventArgs)
    
    ''' <summary>
    ''' Uses the base arguments with no Result member, so success can only be judged by Error being
    ''' Nothing and Cancelled being False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ClearMappingCacheCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Another operation with no return value. Any information the handler needs about which
    ''' request finished must come from e.UserState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ClearProcessesCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handlers of this shape cannot receive data back from the call. Only failure, cancellation
    ''' and the caller's state object reach them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CopyFiguresFromDatabaseCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Base arguments only. A handler that needs to tell several of these calls apart has to pass a
    ''' distinct user state object when starting each one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub EODCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Pairs with a typed argument class, so the handler signature changes if that class is renamed
    ''' or replaced. Every subscriber must be updated together.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ExportGRNCompletedEventHandler(ByVal sender As Object, ByVal e As ExportGRNCompletedEventArgs)
    
    ''' <summary>
    ''' No return value comes back. Success is inferred only from the absence of an error and of
    ''' cancellation on e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FixDoubleFilesCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' The typed argument gives access to the call's return value through Result, with the usual
    ''' rethrow of any stored error when Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetLastErrorCompletedEventHandler(ByVal sender As Object, ByVal e As GetLastErrorCompletedEventArgs)
    
End Namespace

Namespace EPOSFileImportService
    
    ''' <summary>
    ''' Carries the outcome of an asynchronous call whose return value is a cTestEmailResult.
    ''' DebuggerStepThrough makes the debugger step over its members, and DesignerCategory("code")
    ''' makes the designer treat it as plain code rather than a component.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestEmailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw return values of the finished call. Only the first element is ever read,
        ''' and it stays typed as Object until Result converts it.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend scope means only code in the same assembly can build these arguments. The
        ''' exception, cancelled flag and userState go to the base class, which exposes them as
        ''' Error, Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Base construction runs first, so the error and cancel state are in place before
            ' anything can read Result.
            MyBase.New(exception, cancelled, userState)
            ' Stores the array reference itself, not a copy, so a later change to the caller's
            ' array is what Result will see.
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns Nothing when the first element is Nothing, since converting Nothing to a class
        ''' type yields Nothing. An element of an unrelated type throws InvalidCastException.
        ''' </summary>
        Public ReadOnly Property Result() As cTestEmailResult
            Get
                ' Throws before the array is touched: InvalidOperationException when the call was
                ' cancelled, or TargetInvocationException wrapping Error when it failed. Without
                ' this check, a Nothing or empty array would surface as NullReferenceException or
                ' IndexOutOfRangeException and hide the recorded cause.
                Me.RaiseExceptionIfNecessary
                ' Reads index 0 only. An array holding one cTestEmailResult gives that object back
                ' unchanged, and any further elements are ignored.
                Return CType(Me.results(0),cTestEmailResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The return value here is an array of cSentUpdateRequest, so Result hands back the whole
    ''' array in one read instead of one item.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ListRequestsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' An empty array gives a Length of 0, while a Nothing element converts straight through as
        ''' Nothing. A handler that loops over Result must guard against Nothing as well as an empty
        ''' array.
        ''' </summary>
        Public ReadOnly Property Result() As cSentUpdateRequest()
            Get
                Me.RaiseExceptionIfNecessary
                ' The cast is a reference conversion of the array object. No elements are copied
                ' or converted one by one.
                Return CType(Me.results(0),cSentUpdateRequest())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a call whose return value is a Long rather than an object, which changes how a missing
    ''' value shows up in Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CurrentRequestsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The userState passed here lets a handler match this completion to the call that started
        ''' it when several calls are in flight at once.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Because Long is a value type, a Nothing first element comes back as 0 rather than
        ''' Nothing. A 0 here therefore cannot by itself distinguish a real zero from a missing
        ''' value.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' CType from Object goes through the Visual Basic runtime conversion, so a boxed
                ' Integer such as 42 becomes the Long 42 instead of failing as a strict unboxing
                ' would.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Return value is an array of cCheckDefragResult objects, passed back by Result exactly as
    ''' stored.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckDefragCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cCheckDefragResult()
            Get
                Me.RaiseExceptionIfNecessary
                ' Array casts check the element type. An array whose elements are neither
                ' cCheckDefragResult nor derived from it throws InvalidCastException here.
                Return CType(Me.results(0),cCheckDefragResult())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Shares its result type, HeartBearResult_Result2, with HeartBeatv2CompletedEventArgs further
    ''' down, so one routine taking that type can process the outcome of either call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HeartBeatv3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Arguments arrive in the order the base constructor expects: error first, then cancel
        ''' flag, then the caller's state object.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As HeartBearResult_Result2
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),HeartBearResult_Result2)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a single cPollReceiptVouchersResult object rather than an array.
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
                ' Reading Result on a cancelled call throws even if a value was stored, because
                ' this check always runs before the cast.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cPollReceiptVouchersResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps the return value of the suspended-status call as a cCheckSuspendedStatusResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckSuspendedStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Each read repeats the error check and the cast, and nothing is cached. Repeated reads of
        ''' a failed call throw every time, and repeated reads of a good call return the same stored
        ''' element.
        ''' </summary>
        Public ReadOnly Property Result() As cCheckSuspendedStatusResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cCheckSuspendedStatusResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns a cHeartBeatv4Result, unlike the v2 and v3 arguments, so handlers for the different
    ''' heartbeat calls cannot be swapped without changing the type they read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HeartBeatv4CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cHeartBeatv4Result
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cHeartBeatv4Result)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Its Result type matches the v3 arguments above, and the two classes differ only in name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HeartBeatv2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A handler written against HeartBeatv3CompletedEventArgs can read this Result with no
        ''' change to the variable type.
        ''' </summary>
        Public ReadOnly Property Result() As HeartBearResult_Result2
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),HeartBearResult_Result2)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Uses HeartBearResult_Result, a different type from the v2 and v3 result. Code that assigns
    ''' this Result to a HeartBearResult_Result2 variable fails to convert.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HeartBeatCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As HeartBearResult_Result
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),HeartBearResult_Result)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a cCheckForImagesUpdatesResult, converted from the stored element on every read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckForImageUpdatesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cCheckForImagesUpdatesResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cCheckForImagesUpdatesResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' One of five argument classes here whose Result is a cGetUpdateFileResult. The others are
    ''' GetImageFile, GetBioTemplateFile, GetUpdateFile and GetUpdateFileV2, so a single routine
    ''' taking that type can handle all of their outcomes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPosLinkImageFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cGetUpdateFileResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetUpdateFileResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a call that returns only a Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetPosLinkImageFileUpdatedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A Nothing first element converts to False, so False may mean either a returned False or
        ''' no value at all.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' The runtime conversion accepts more than a boxed Boolean. A nonzero number gives
                ' True, strings such as "True" and "False" are parsed, and a string that cannot be
                ' parsed throws InvalidCastException.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns the same cGetUpdateFileResult type as GetPosLinkImageFileCompletedEventArgs above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetImageFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cGetUpdateFileResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetUpdateFileResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns cGetImageFileResult rather than the cGetUpdateFileResult used by GetImageFile.
    ''' Moving a handler between the two calls changes the type it receives.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetImageFileV2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cGetImageFileResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetImageFileResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a single RequestBioTemplatesResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RequestBioTemplatesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' As with every object-typed Result here, a Nothing element is returned as Nothing and the
        ''' caller must test for it.
        ''' </summary>
        Public ReadOnly Property Result() As RequestBioTemplatesResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),RequestBioTemplatesResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns GetBioTemplateFilesV2Result, a separate type from the cGetUpdateFileResult returned
    ''' for GetBioTemplateFile below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBioTemplateFilesV2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As GetBioTemplateFilesV2Result
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),GetBioTemplateFilesV2Result)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Shares cGetUpdateFileResult with the other file-fetching completions in this namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBioTemplateFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cGetUpdateFileResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetUpdateFileResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result type is identical to GetUpdateFileV2CompletedEventArgs, so both calls can share one
    ''' result-handling routine.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetUpdateFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Nothing here checks the array's length. That check is deferred to the first read of
        ''' Result, which indexes element 0.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cGetUpdateFileResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetUpdateFileResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same Result type as GetUpdateFileCompletedEventArgs above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetUpdateFileV2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cGetUpdateFileResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetUpdateFileResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is one cPosLinkReleaseResult. The GetPosLinkReleases, GetReleases and GetKVReleases
    ''' arguments further down return arrays of that same type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LocationUpdateToVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPosLinkReleaseResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cPosLinkReleaseResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Identical in shape and Result type to LocationUpdateToVersionCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LocationUpdateToVersionV2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPosLinkReleaseResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cPosLinkReleaseResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a call whose return value is a cUnflagRepatch object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UnflagRepatchCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' An element of another class type throws InvalidCastException on each read rather than
        ''' returning Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As cUnflagRepatch
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cUnflagRepatch)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is the enum eNumPosLinkVersionValid rather than the Boolean used by
    ''' PosLinkVersionValidCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PosLinkVersionValidv2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A Nothing element converts to the enum value 0. A boxed number converts to the enum
        ''' through its underlying type even when no named member has that value.
        ''' </summary>
        Public ReadOnly Property Result() As eNumPosLinkVersionValid
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),eNumPosLinkVersionValid)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same enum result as the v2 arguments, so code that switches on one can switch on the other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PosLinkVersionValidv3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As eNumPosLinkVersionValid
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),eNumPosLinkVersionValid)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Unlike the v2 and v3 arguments, this returns a plain Boolean, so it carries two outcomes
    ''' rather than the enum's range.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PosLinkVersionValidCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Another Boolean-returning completion. A missing value still reads as False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateStockNetVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a cStockNetLicenceResult, the same type StockNetUpDateRecCompletedEventArgs
    ''' returns.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class StockNetLicenceRequestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The cast never creates a new object. It returns the stored reference, so changes made
        ''' through Result show in later reads.
        ''' </summary>
        Public ReadOnly Property Result() As cStockNetLicenceResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cStockNetLicenceResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The only class here whose Result is typed Object, so no conversion is applied.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateAPIAccessCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                ' The caller gets the element exactly as stored, Nothing included, and must cast
                ' it. A wrong guess then fails in the caller rather than here.
                Return Me.results(0)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a single cSetStockNetURLDiscoveryResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetStockNetURLDiscoveryCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cSetStockNetURLDiscoveryResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cSetStockNetURLDiscoveryResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a call returning a cStockNetLicenseInfoResult, a separate type from the
    ''' cStockNetLicenceResult used by the licence request arguments.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetStockNetLicenseInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cStockNetLicenseInfoResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cStockNetLicenseInfoResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a cSetUpdateDateResult, read from element 0 after the error check.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetLastUpdateDateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cSetUpdateDateResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cSetUpdateDateResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns cStockNetLicenceResult, shared with StockNetLicenceRequestCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class StockNetUpDateRecCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cStockNetLicenceResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cStockNetLicenceResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' One of three argument classes returning an array of cPosLinkReleaseResult, alongside
    ''' GetReleases and GetKVReleases.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPosLinkReleasesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPosLinkReleaseResult()
            Get
                Me.RaiseExceptionIfNecessary
                ' An empty array and Nothing both pass through unchanged, so a caller counting
                ' releases must handle Nothing before reading Length.
                Return CType(Me.results(0),cPosLinkReleaseResult())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same array result as GetPosLinkReleasesCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetReleasesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPosLinkReleaseResult()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cPosLinkReleaseResult())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Boolean result, with Nothing reading as False as for the other Boolean completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AddTemplateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is a single cGetTemplatesResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetTemplatesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cGetTemplatesResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cGetTemplatesResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Returns the same array of cPosLinkReleaseResult as the other release-listing arguments.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetKVReleasesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cPosLinkReleaseResult()
            Get
                Me.RaiseExceptionIfNecessary
                ' A cancelled call throws before this cast, so any value read here comes only from
                ' a call that finished without error.
                Return CType(Me.results(0),cPosLinkReleaseResult())
            End Get
        End Property
    End Class
    
End Namespace
