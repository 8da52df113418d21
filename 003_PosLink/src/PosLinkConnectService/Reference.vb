' Defines the handler signature for a completed asynchronous web service call.
Namespace PosLinkConnectService

    ''' <summary>
    ''' Handlers find failure or cancellation in e.Error and e.Cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub TestAddOnlineAppMessageCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

End Namespace
