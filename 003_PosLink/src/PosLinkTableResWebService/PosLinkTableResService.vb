' Client for one SOAP table-reservation service, together with the XML types that its replies are
' read into and its enum arguments are written from. Each of the five methods passes the operation
' name and its arguments, in declared order, to the inherited Invoke. Invoke builds a wrapped
' document/literal request from the method's SoapDocumentMethod attribute, posts it to Url and
' deserializes the reply, and element 0 of the returned array is cast to the result class declared
' further down. The result classes and enums carry the service's XML namespace so the
' XmlSerializer matches reply elements in that namespace. No state is shared between calls besides
' inherited settings such as Url.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PosLinkTableResWebService

    ''' <summary>
    ''' SOAP client of the table-reservation web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkTableResServiceSoap", [Namespace]:="http://poslinktablereswebservice.example/")>  _
    Partial Public Class PosLinkTableResService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url; assign it before calling any operation.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' This file imports no SoapApis namespace, so cServiceTestResult here is the class
        ''' declared below, whose public fields the serializer fills from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinktablereswebservice.example/ServiceTest", RequestNamespace:="http://poslinktablereswebservice.example/", ResponseNamespace:="http://poslinktablereswebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szKey As String) As cServiceTestResult
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szKey})
            Return CType(results(0), cServiceTestResult)
        End Function

        ''' <summary>
        ''' Ten values go out by position, so the array must follow the parameter order.
        ''' szBookingRef is a string, while lTableNo and lCashedOffTablesID are xs:long. eStatus is
        ''' written as its member name, and eCheckInStatus declares only eNone. A value such as
        ''' CType(1, eCheckInStatus) therefore has no name, and the XmlSerializer throws while
        ''' building the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinktablereswebservice.example/SetCheckInStatus", RequestNamespace:="http://poslinktablereswebservice.example/", ResponseNamespace:="http://poslinktablereswebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetCheckInStatus(ByVal szKey As String, ByVal szBookingRef As String, ByVal lTableNo As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal eStatus As eCheckInStatus, ByVal lCashedOffTablesID As Long) As cSetCheckInStatusResult
            Dim results() As Object = Me.Invoke("SetCheckInStatus", New Object() {szKey, szBookingRef, lTableNo, iBusDay, iBusMonth, iBusYear, iHour, iMin, eStatus, lCashedOffTablesID})
            Return CType(results(0), cSetCheckInStatusResult)
        End Function

        ''' <summary>
        ''' eType follows the same rule as eStatus in SetCheckInStatus: only eNone can be
        ''' serialized. The day, month and year are sent without checks.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinktablereswebservice.example/GetCashedOffTables", RequestNamespace:="http://poslinktablereswebservice.example/", ResponseNamespace:="http://poslinktablereswebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCashedOffTables(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal eType As eNumCashedOffTablesType) As cGetCashedOffTablesResult
            Dim results() As Object = Me.Invoke("GetCashedOffTables", New Object() {szKey, iDay, iMonth, iYear, eType})
            Return CType(results(0), cGetCashedOffTablesResult)
        End Function

        ''' <summary>
        ''' Booking references are strings in this service, unlike the Long references used by the
        ''' room and play-area clients.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinktablereswebservice.example/GetBookingInfo", RequestNamespace:="http://poslinktablereswebservice.example/", ResponseNamespace:="http://poslinktablereswebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBookingInfo(ByVal szKey As String, ByVal szBookingRef As String) As cGetBookingInfoResult
            Dim results() As Object = Me.Invoke("GetBookingInfo", New Object() {szKey, szBookingRef})
            Return CType(results(0), cGetBookingInfoResult)
        End Function

        ''' <summary>
        ''' The operation name on the wire is GetLiveResBookings, while the reply type is
        ''' cGetBookingsResult; iBusDay, iBusMonth and iBusYear together form the business date.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinktablereswebservice.example/GetLiveResBookings", RequestNamespace:="http://poslinktablereswebservice.example/", ResponseNamespace:="http://poslinktablereswebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLiveResBookings(ByVal szKey As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer) As cGetBookingsResult
            Dim results() As Object = Me.Invoke("GetLiveResBookings", New Object() {szKey, iBusDay, iBusMonth, iBusYear})
            Return CType(results(0), cGetBookingsResult)
        End Function

    End Class


    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinktablereswebservice.example/")>  _
    Partial Public Class cGetBookingInfoResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinktablereswebservice.example/")>  _
    Partial Public Class cGetBookingsResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinktablereswebservice.example/")>  _
    Partial Public Class cGetCashedOffTablesResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinktablereswebservice.example/")>  _
    Partial Public Class cServiceTestResult

        ''' <summary>
        ''' The XmlSerializer maps each public field to a reply element of the same name in this
        ''' type's namespace. An element missing from the reply leaves its field at the default,
        ''' False or Nothing, and extra elements are ignored.
        ''' </summary>
        Public m_bCompanyError As Boolean
        Public m_szCompanyError As String
        Public m_szVersion As String
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinktablereswebservice.example/")>  _
    Partial Public Class cSetCheckInStatusResult
    End Class

    ''' <summary>
    ''' The attributes put the enum in the service namespace. The serializer writes members by name,
    ''' so renaming eNone changes what goes on the wire.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinktablereswebservice.example/")>  _
    Public Enum eCheckInStatus
        ''' <summary>
        ''' As the first member with no initializer, eNone has the value 0, which is the default of
        ''' any unset eCheckInStatus variable.
        ''' </summary>
        eNone
    End Enum

    ''' <summary>
    ''' Has the same shape and serialization rule as eCheckInStatus; here it types the eType
    ''' argument of GetCashedOffTables.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinktablereswebservice.example/")>  _
    Public Enum eNumCashedOffTablesType
        ''' <summary>
        ''' eNone is 0, so an eNumCashedOffTablesType argument that was never assigned serializes as
        ''' "eNone".
        ''' </summary>
        eNone
    End Enum

End Namespace
