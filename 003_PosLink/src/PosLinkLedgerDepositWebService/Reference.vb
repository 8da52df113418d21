' Carries the outcome of asynchronous web service calls back to completion handlers. Each class
' keeps the raw results array passed to its constructor and exposes the first element, cast to a
' typed result, through Result. Reading Result first rethrows a stored error or reports
' cancellation, so handlers should check Error and Cancelled before reading it.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PosLinkLedgerDepositWebService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AddNewLedgerDepositCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Only code in this assembly can build these. The array reference is stored as given, not
        ''' copied.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cLedgerDepositResult
            Get
                ' Throws when the call failed or was cancelled, so the cast below runs only after
                ' a completed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cLedgerDepositResult)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PosLinkAddTransactionDetailsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cServiceCallResult
            Get
                ' Same guard as above: an error or cancellation surfaces here before element zero
                ' is cast.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cServiceCallResult)
            End Get
        End Property
    End Class
    
End Namespace
