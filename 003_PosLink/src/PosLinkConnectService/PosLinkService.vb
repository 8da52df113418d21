' Provides a typed SOAP proxy for the PosLink connect service, covering status checks, session
' set-up and a long-poll exchange. It also declares two serializable result types. Each method
' puts its arguments, in signature order, into an array for the inherited Invoke. Invoke wraps
' them in an element named after the method, posts them, and returns the deserialized result at
' index 0. Status and Status2 share cStatusResult, and LongPollRequest and LongPollResponse share
' cLongPollRequestResult.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.PosLinkConnectReference

Namespace PosLinkConnectService

    ''' <summary>
    ''' SOAP client of the PosLink connect web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkServiceSoap", [Namespace]:="http://poslinkconnectservice.example/")>  _
    Partial Public Class PosLinkService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Adds nothing to the base constructor, so Url and Timeout must be set by the owner of the
        ''' instance.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Identifies the caller only by company code and session key. Status2 sends the same two
        ''' values plus the location code, terminal number and POS location.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkconnectservice.example/Status", RequestNamespace:="http://poslinkconnectservice.example/", ResponseNamespace:="http://poslinkconnectservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Status(ByVal szCompanyCode As String, ByVal szSessionKey As String) As cStatusResult
            Dim results() As Object = Me.Invoke("Status", New Object() {szCompanyCode, szSessionKey})
            Return CType(results(0), cStatusResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkconnectservice.example/Status2", RequestNamespace:="http://poslinkconnectservice.example/", ResponseNamespace:="http://poslinkconnectservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Status2(ByVal szCompanyCode As String, ByVal szSessionKey As String, ByVal szLocationCode As String, ByVal iTerminalNo As Integer, ByVal iPosLocation As Integer) As cStatusResult
            ' Status2 is a separate operation name, so the service tells the two forms apart by
            ' the wrapper element and SOAPAction, not by the number of arguments.
            Dim results() As Object = Me.Invoke("Status2", New Object() {szCompanyCode, szSessionKey, szLocationCode, iTerminalNo, iPosLocation})
            Return CType(results(0), cStatusResult)
        End Function

        ''' <summary>
        ''' Init is the only call here that takes an existing session value, sent as a plain string
        ''' element next to the company, location and terminal.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkconnectservice.example/Init", RequestNamespace:="http://poslinkconnectservice.example/", ResponseNamespace:="http://poslinkconnectservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Init(ByVal szCompanyCode As String, ByVal szExistingSession As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As cInitResult
            Dim results() As Object = Me.Invoke("Init", New Object() {szCompanyCode, szExistingSession, szLocation, iTerminalNo})
            Return CType(results(0), cInitResult)
        End Function

        ''' <summary>
        ''' Invoke blocks until the reply arrives. The proxy's Timeout property, not
        ''' iTimeOutSeconds, limits how long this client waits, so a Timeout shorter than
        ''' iTimeOutSeconds can end the call early with a WebException.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkconnectservice.example/LongPollRequest", RequestNamespace:="http://poslinkconnectservice.example/", ResponseNamespace:="http://poslinkconnectservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LongPollRequest(ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal iTerminalNo As Integer, ByVal iPosLocation As Integer, ByVal iTimeOutSeconds As Integer, ByVal szUserName As String, ByVal szPassword As String) As cLongPollRequestResult
            Dim results() As Object = Me.Invoke("LongPollRequest", New Object() {szCompanyCode, szLocationCode, iTerminalNo, iPosLocation, iTimeOutSeconds, szUserName, szPassword})
            Return CType(results(0), cLongPollRequestResult)
        End Function

        ''' <summary>
        ''' Sends a whole cPollInfo object as one nested element instead of separate fields. It gets
        ''' back the same reply type as LongPollRequest.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkconnectservice.example/LongPollResponse", RequestNamespace:="http://poslinkconnectservice.example/", ResponseNamespace:="http://poslinkconnectservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LongPollResponse(ByVal objPollInfo As cPollInfo) As cLongPollRequestResult
            Dim results() As Object = Me.Invoke("LongPollResponse", New Object() {objPollInfo})
            Return CType(results(0), cLongPollRequestResult)
        End Function

    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinkconnectservice.example/")>  _
    Partial Public Class cUpdateOrderResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinkconnectservice.example/")>  _
    Partial Public Class cConnectedPOSClientsResult
    End Class

End Namespace
