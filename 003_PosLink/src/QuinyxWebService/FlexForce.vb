' Sends time punches for a badge or card number to a SOAP service, and fetches the punches logged
' for a badge between two dates. Both methods send apiKey first. Each packs its arguments, in
' declared order, into an array for the inherited Invoke, which builds an rpc/encoded request and
' returns the decoded reply as element 0 of an object array. The data classes carry SoapType
' attributes because encoded serialization reads those and not XmlType, so switching a method to
' literal style would mean changing them too.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace QuinyxWebService

    ''' <summary>
    ''' SOAP client of the Quinyx FlexForce web service (rpc/encoded, as its data types are). Each call posts one request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FlexForceSoap", [Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class FlexForce
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url, so callers assign Url before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        <System.Web.Services.Protocols.SoapRpcMethodAttribute("https://rc.quinyx.com/soap/FlexForce/wsdlPunch", RequestNamespace:="https://rc.quinyx.com/soap/FlexForce", ResponseNamespace:="https://rc.quinyx.com/soap/FlexForce")>  _
        Public Function wsdlPunch(ByVal apiKey As String, ByVal badgeNumber As String, ByVal cardNumber As String, ByVal action As Integer, ByVal externalCostCentre As String, ByVal timestamp As String) As PunchValidation
            ' Invoke maps values to parameters by position, so this array must keep the
            ' signature's order. action goes out as an int, and timestamp as whatever text the
            ' caller formatted.
            Dim results() As Object = Me.Invoke("wsdlPunch", New Object() {apiKey, badgeNumber, cardNumber, action, externalCostCentre, timestamp})
            Return CType(results(0), PunchValidation)
        End Function

        <System.Web.Services.Protocols.SoapRpcMethodAttribute("https://rc.quinyx.com/soap/FlexForce/wsdlGetTimePunches", RequestNamespace:="https://rc.quinyx.com/soap/FlexForce", ResponseNamespace:="https://rc.quinyx.com/soap/FlexForce")>  _
        Public Function wsdlGetTimePunches(ByVal apiKey As String, ByVal getTimePunchesRequest As getTimePunchesRequest) As GetTimePunchesResponse
            Dim results() As Object = Me.Invoke("wsdlGetTimePunches", New Object() {apiKey, getTimePunchesRequest})
            ' A SOAP fault surfaces as a SoapException from Invoke, so this cast runs only on a
            ' normal reply.
            Return CType(results(0), GetTimePunchesResponse)
        End Function

    End Class


    <System.SerializableAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class PunchValidation
        ''' <summary>Why the punch was refused, as TimeRecord reports it; none when it was taken.</summary>
        Public validationErrors() As String
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class getTimePunchesRequest
        Public badgeNumber As String
        ''' <summary>
        ''' Date is a value type, so fromDate and toDate are always sent; an unset one goes out as
        ''' Date.MinValue.
        ''' </summary>
        Public fromDate As Date
        Public toDate As Date
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class GetTimePunchesResponse
        Public timePunches() As TimeRecord
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="https://rc.quinyx.com/soap/FlexForce")>  _
    Partial Public Class Schedule
    End Class

End Namespace
