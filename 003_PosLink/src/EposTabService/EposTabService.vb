' Calls the customer-tab SOAP service. Each public function packs its arguments into an object
' array in declaration order, hands the array to the inherited Invoke with the function's own
' name, and casts element 0 of the returned array to the declared reply type. Invoke reads the
' SoapDocumentMethod attribute on the calling function for the SOAPAction header and the wrapper
' namespaces, so the attribute, the name string and the parameter list must change together. The
' class keeps no state of its own beyond the inherited Url, Timeout and credentials. Each call
' blocks until the reply or an exception arrives.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EposTabService

    ''' <summary>
    ''' SOAP client of the customer-tab web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="EposTabServiceSoap", [Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class EposTabService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url, so a caller assigns Url before the first call; Invoke posts to whatever Url
        ''' holds at call time.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The first argument becomes the SOAPAction header, and both namespaces qualify the
        ''' wrapper elements. Wrapped style puts each parameter in an element named after it, inside
        ''' one element named after the method, so renaming a VB parameter changes the request the
        ''' service receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://jalnodex.co.uk/EposTabService/ServiceTest", RequestNamespace:="http://jalnodex.co.uk/EposTabService/", ResponseNamespace:="http://jalnodex.co.uk/EposTabService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As cServiceTestResult
            ' Invoke looks up this function's metadata by the string name, matches the array to
            ' the parameter list by position, and throws SoapException when the service answers
            ' with an error.
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szToken, szLocation, iTerminalNo})
            ' Element 0 of the result array holds the return value; for a class type, CType passes
            ' Nothing through unchanged.
            Return CType(results(0), cServiceTestResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://jalnodex.co.uk/EposTabService/TabStored", RequestNamespace:="http://jalnodex.co.uk/EposTabService/", ResponseNamespace:="http://jalnodex.co.uk/EposTabService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TabStored(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lTabID As Long, ByVal iTransType As Integer, ByVal lTransOffset As Long, ByVal szTransGUID As String, ByVal dValue As Double, ByVal bFinalized As Boolean, ByVal lFinalMedia As Long, ByVal bUserPressedMedia As Boolean, ByVal lClerkID As Long, ByVal szClerkName As String, ByVal iTransSaleType As Integer) As cLinkTabResult
            ' Fourteen values go out by position. Swapping two of the same type, such as lTabID
            ' and lTransOffset, would still compile but send each value under the other's element
            ' name.
            Dim results() As Object = Me.Invoke("TabStored", New Object() {szToken, szLocation, iTerminalNo, lTabID, iTransType, lTransOffset, szTransGUID, dValue, bFinalized, lFinalMedia, bUserPressedMedia, lClerkID, szClerkName, iTransSaleType})
            ' The reply type is cLinkTabResult, the same type LinkTab returns.
            Return CType(results(0), cLinkTabResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://jalnodex.co.uk/EposTabService/GetNewTabs", RequestNamespace:="http://jalnodex.co.uk/EposTabService/", ResponseNamespace:="http://jalnodex.co.uk/EposTabService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNewTabs(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal bAll As Boolean, ByVal szTabRef As String) As cGetNewTabsResult
            Dim results() As Object = Me.Invoke("GetNewTabs", New Object() {szToken, szLocation, iTerminalNo, bAll, szTabRef})
            Return CType(results(0), cGetNewTabsResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://jalnodex.co.uk/EposTabService/CheckRequests", RequestNamespace:="http://jalnodex.co.uk/EposTabService/", ResponseNamespace:="http://jalnodex.co.uk/EposTabService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckRequests(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iWaitSeconds As Integer, ByVal szLastPosError As String, ByVal szPOSGuid As String) As cCheckRequestsResult
            ' Invoke is synchronous, so the calling thread waits for the whole reply; iWaitSeconds
            ' is only sent to the service and does not change the inherited Timeout.
            Dim results() As Object = Me.Invoke("CheckRequests", New Object() {szToken, szLocation, iTerminalNo, iWaitSeconds, szLastPosError, szPOSGuid})
            Return CType(results(0), cCheckRequestsResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://jalnodex.co.uk/EposTabService/PostRequestResponse", RequestNamespace:="http://jalnodex.co.uk/EposTabService/", ResponseNamespace:="http://jalnodex.co.uk/EposTabService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PostRequestResponse(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal objTransaction As cRequestTransactionResult, ByVal szRequestGUID As String) As cPostRequestResponseResult
            ' objTransaction travels as a nested element that XmlSerializer builds from the public
            ' members of cRequestTransactionResult.
            Dim results() As Object = Me.Invoke("PostRequestResponse", New Object() {szToken, szLocation, iTerminalNo, objTransaction, szRequestGUID})
            Return CType(results(0), cPostRequestResponseResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://jalnodex.co.uk/EposTabService/LinkTab", RequestNamespace:="http://jalnodex.co.uk/EposTabService/", ResponseNamespace:="http://jalnodex.co.uk/EposTabService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LinkTab(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lTabID As Long, ByVal iTransType As Integer, ByVal lTransOffset As Long, ByVal szTransGUID As String) As cLinkTabResult
            ' Sends the first seven arguments of TabStored, in the same order, without the value,
            ' media and clerk fields.
            Dim results() As Object = Me.Invoke("LinkTab", New Object() {szToken, szLocation, iTerminalNo, lTabID, iTransType, lTransOffset, szTransGUID})
            Return CType(results(0), cLinkTabResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://jalnodex.co.uk/EposTabService/UnLinkTab", RequestNamespace:="http://jalnodex.co.uk/EposTabService/", ResponseNamespace:="http://jalnodex.co.uk/EposTabService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UnLinkTab(ByVal szToken As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal lTabID As Long) As cAddTabResult
            ' The third value goes out under the element name iTillNo rather than iTerminalNo as
            ' in the other calls, because wrapped parameters take their element names from the VB
            ' parameter names.
            Dim results() As Object = Me.Invoke("UnLinkTab", New Object() {szToken, szLocation, iTillNo, lTabID})
            Return CType(results(0), cAddTabResult)
        End Function

    End Class


    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class cServiceTestResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class cLinkTabResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class cGetNewTabsResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class cCheckRequestsResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class cRequestTransactionResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class cPostRequestResponseResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://jalnodex.co.uk/EposTabService/")>  _
    Partial Public Class cAddTabResult
    End Class

End Namespace
