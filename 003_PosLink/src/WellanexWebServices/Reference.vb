' Carries the outcome of two asynchronous web service calls to their completion handlers. Each
' class keeps the call's raw results array, and its Result property rethrows any stored error or
' cancellation before casting the first element to the expected type.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WellanexWebServices
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ChargeRoomCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values of the finished call, of which only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ChargeRoomResult
            Get
                ' Throws when the call failed or was cancelled, so a failed call's results are
                ' never cast.
                Me.RaiseExceptionIfNecessary
                ' Element 0 holds the call's return value, and CType throws if it is not a
                ' ChargeRoomResult.
                Return CType(Me.results(0),ChargeRoomResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegisterPaymentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Gives the same failure and cancellation check as
                ' ChargeRoomCompletedEventArgs.Result.
                Me.RaiseExceptionIfNecessary
                ' CType converts element 0 to a String for the caller.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
