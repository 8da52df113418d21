' Wraps seven operations of one SOAP play-area booking service, each as a method that packs its
' arguments in declared order into an object array, hands it with the operation name to the
' inherited Invoke, and casts element 0 of the returned array to that operation's result type.
' Invoke builds the wrapped document/literal envelope from the SoapDocumentMethod attribute of the
' method whose name matches the string, posts it to Url with that attribute's SOAPAction, and
' deserializes the reply. A SOAP fault surfaces as SoapException and a transport failure as
' WebException. No state is kept between calls beyond inherited settings such as Url and Timeout,
' so the methods can be called in any order.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.PlayLinkReference

Namespace PosLinkPlayLinkWebService

    ''' <summary>
    ''' SOAP client of the play-area booking web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkPlayLinkServiceSoap", [Namespace]:="http://poslinkplaylinkwebservice.example/")>  _
    Partial Public Class PosLinkPlayLinkService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url, so the caller has to assign the service address before the first call or
        ''' Invoke has nowhere to post.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The string passed to Invoke must equal this method's name, because Invoke finds the SOAP
        ''' attribute through it; renaming the method without the string breaks the call. Only szKey
        ''' is sent, as the single child of the ServiceTest wrapper element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkplaylinkwebservice.example/ServiceTest", RequestNamespace:="http://poslinkplaylinkwebservice.example/", ResponseNamespace:="http://poslinkplaylinkwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szKey As String) As cServiceTestResult
            ' Invoke puts the return value at index 0; if the reply lacks that element the slot
            ' holds Nothing and CType passes Nothing on, while an object of another type throws
            ' InvalidCastException.
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szKey})
            Return CType(results(0), cServiceTestResult)
        End Function

        ''' <summary>
        ''' The array must follow the parameter list, since Invoke serializes values by position
        ''' against this signature; swapping iDay and iMonth in the array would send day 7, month 3
        ''' as day 3, month 7. Date parts go out as three separate xs:int values with no range check
        ''' here, so iDay 31 with iMonth 2 reaches the service unchanged. eStatus is written as its
        ''' member name, not its number.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkplaylinkwebservice.example/GetPlayLinkBookings", RequestNamespace:="http://poslinkplaylinkwebservice.example/", ResponseNamespace:="http://poslinkplaylinkwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPlayLinkBookings(ByVal szKey As String, ByVal iBookingArea As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal eStatus As eBookingStatus) As cGetPlayLinkBookingsResult
            Dim results() As Object = Me.Invoke("GetPlayLinkBookings", New Object() {szKey, iBookingArea, iDay, iMonth, iYear, eStatus})
            Return CType(results(0), cGetPlayLinkBookingsResult)
        End Function

        ''' <summary>
        ''' Takes the same day, month and year triple as GetPlayLinkBookings but with no area or
        ''' status filter; the values pass through unchecked.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkplaylinkwebservice.example/GetCheckInData", RequestNamespace:="http://poslinkplaylinkwebservice.example/", ResponseNamespace:="http://poslinkplaylinkwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCheckInData(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As cGetCheckInDataResult
            Dim results() As Object = Me.Invoke("GetCheckInData", New Object() {szKey, iDay, iMonth, iYear})
            Return CType(results(0), cGetCheckInDataResult)
        End Function

        ''' <summary>
        ''' lBookingRef is a VB Long, so it travels as xs:long and keeps its full 64-bit range.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkplaylinkwebservice.example/GetPlayLinkBooking", RequestNamespace:="http://poslinkplaylinkwebservice.example/", ResponseNamespace:="http://poslinkplaylinkwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPlayLinkBooking(ByVal szKey As String, ByVal lBookingRef As Long) As cGetPlayLinkBookingResult
            Dim results() As Object = Me.Invoke("GetPlayLinkBooking", New Object() {szKey, lBookingRef})
            Return CType(results(0), cGetPlayLinkBookingResult)
        End Function

        ''' <summary>
        ''' lHeadID goes out as xs:long, and the reply is read into
        ''' cGetPlayLinkBookingsDetailResult, a type separate from the single-booking reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkplaylinkwebservice.example/GetPlayLinkBookingsDetail", RequestNamespace:="http://poslinkplaylinkwebservice.example/", ResponseNamespace:="http://poslinkplaylinkwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPlayLinkBookingsDetail(ByVal szKey As String, ByVal lHeadID As Long) As cGetPlayLinkBookingsDetailResult
            Dim results() As Object = Me.Invoke("GetPlayLinkBookingsDetail", New Object() {szKey, lHeadID})
            Return CType(results(0), cGetPlayLinkBookingsDetailResult)
        End Function

        ''' <summary>
        ''' arrBuff is written as base64 text inside the request, so the message grows by about a
        ''' third of the buffer's size. lDataLength travels as its own element, and this method does
        ''' not compare it with arrBuff.Length. eCheckMode reuses the eBookingStatus type that
        ''' filters GetPlayLinkBookings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkplaylinkwebservice.example/HandlePlayLinkCheckInCheckOut", RequestNamespace:="http://poslinkplaylinkwebservice.example/", ResponseNamespace:="http://poslinkplaylinkwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandlePlayLinkCheckInCheckOut(ByVal szKey As String, ByVal sFileName As String, ByVal arrBuff As Byte(), ByVal lDataLength As Long, ByVal eCheckMode As eBookingStatus) As cHandlePlayLinkCheckInCheckOutResult
            Dim results() As Object = Me.Invoke("HandlePlayLinkCheckInCheckOut", New Object() {szKey, sFileName, arrBuff, lDataLength, eCheckMode})
            Return CType(results(0), cHandlePlayLinkCheckInCheckOutResult)
        End Function

        ''' <summary>
        ''' Has the same upload shape as HandlePlayLinkCheckInCheckOut, without the mode argument;
        ''' sFileName, arrBuff and lDataLength are sent as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkplaylinkwebservice.example/UpdatePlayLinkBooking", RequestNamespace:="http://poslinkplaylinkwebservice.example/", ResponseNamespace:="http://poslinkplaylinkwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdatePlayLinkBooking(ByVal szKey As String, ByVal sFileName As String, ByVal arrBuff As Byte(), ByVal lDataLength As Long) As cUpdatePlayLinkBookingResult
            Dim results() As Object = Me.Invoke("UpdatePlayLinkBooking", New Object() {szKey, sFileName, arrBuff, lDataLength})
            Return CType(results(0), cUpdatePlayLinkBookingResult)
        End Function

    End Class

End Namespace
