' Client for one SOAP room-account service. Each of its eight methods hands the operation name and
' an object array of its arguments, in declared order, to the inherited Invoke, then casts element
' 0 of the reply array to the operation's result type. Invoke uses the SoapDocumentMethod
' attribute of the same-named method to build a wrapped document/literal request, posts it to Url
' and deserializes the reply. It throws SoapException on a SOAP fault and WebException on a
' transport failure. Nothing is shared between calls beyond inherited settings such as Url, so
' call order does not matter. The charge, settlement and checkout calls take booking and clerk
' identifiers plus a split date and time, all passed through without checks.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.RoomsReference

Namespace PosLinkRoomWebService

    ''' <summary>
    ''' SOAP client of the room-charge web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkRoomServiceSoap", [Namespace]:="http://poslinkroomservice.example/")>  _
    Partial Public Class PosLinkRoomService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url; callers assign the room service address before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Thirteen values go out in the order listed, and Invoke matches them to this signature by
        ''' position, so the array and the parameter list must change together. dTotalVal is a
        ''' Decimal sent as xs:decimal, so an amount such as 12.50 keeps its exact cents with no
        ''' floating-point rounding. The timestamp is split into day, month, year, hour and minute,
        ''' and iHour 25 or iMin 60 is not rejected here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/AddRoomSettleMent", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddRoomSettleMent(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal lBookingRef As Long, ByVal dTotalVal As Decimal, ByVal iClerkID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lMediaNo As Long, ByVal szMediaDesc As String) As cAddRoomSettleMentResult
            Dim results() As Object = Me.Invoke("AddRoomSettleMent", New Object() {szKey, iSiteID, lRoomNo, lBookingRef, dTotalVal, iClerkID, iDay, iMonth, iYear, iHour, iMin, lMediaNo, szMediaDesc})
            Return CType(results(0), cAddRoomSettleMentResult)
        End Function

        ''' <summary>
        ''' Unlike AddRoomSettleMent, no room number or amount is sent; the booking is named by
        ''' iSiteID and lBookingRef alone, together with the clerk and the checkout time.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/CheckOutRoom", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckOutRoom(ByVal szKey As String, ByVal iSiteID As Long, ByVal lBookingRef As Long, ByVal iClerkID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer) As cCheckOutRoomResult
            Dim results() As Object = Me.Invoke("CheckOutRoom", New Object() {szKey, iSiteID, lBookingRef, iClerkID, iDay, iMonth, iYear, iHour, iMin})
            Return CType(results(0), cCheckOutRoomResult)
        End Function

        ''' <summary>
        ''' iSiteID is declared Long despite its prefix, so here and in every other method of this
        ''' class that takes it, it goes out as xs:long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/GetRoomInfo", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRoomInfo(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long) As cGetRoomInfoResult
            Dim results() As Object = Me.Invoke("GetRoomInfo", New Object() {szKey, iSiteID, lRoomNo})
            Return CType(results(0), cGetRoomInfoResult)
        End Function

        ''' <summary>
        ''' The widest call, with seventeen positional values; adding a parameter means updating
        ''' both the signature and the array at the same index. iItemType, lOffset, iModifier and
        ''' iPriceLevel are sent as bare numbers. iQty and dTotalVal travel separately, and nothing
        ''' here derives the total from the quantity.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/AddRoomCharge", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddRoomCharge(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal lBookingRef As Long, ByVal iItemType As Integer, ByVal lOffset As Long, ByVal iQty As Integer, ByVal szDescription As String, ByVal dTotalVal As Decimal, ByVal iClerkID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iModifier As Integer, ByVal iPriceLevel As Integer) As cAddRoomChargeResult
            Dim results() As Object = Me.Invoke("AddRoomCharge", New Object() {szKey, iSiteID, lRoomNo, lBookingRef, iItemType, lOffset, iQty, szDescription, dTotalVal, iClerkID, iDay, iMonth, iYear, iHour, iMin, iModifier, iPriceLevel})
            Return CType(results(0), cAddRoomChargeResult)
        End Function

        ''' <summary>
        ''' arrItems is serialized as a sequence of cRoomChargeItem elements within one request, so
        ''' many lines cost one round trip instead of one AddRoomCharge call each. The clerk goes
        ''' out here as lClerkID, a Long, and no hour or minute is sent, unlike the single-item
        ''' call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/AddRoomChargeBulk", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddRoomChargeBulk(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal lBookingRef As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lClerkID As Long, ByVal arrItems As cRoomChargeItem()) As cAddRoomChargeBulkResult
            Dim results() As Object = Me.Invoke("AddRoomChargeBulk", New Object() {szKey, iSiteID, lRoomNo, lBookingRef, iDay, iMonth, iYear, lClerkID, arrItems})
            Return CType(results(0), cAddRoomChargeBulkResult)
        End Function

        ''' <summary>
        ''' The return type is written out in full, but it is the same SoapApis.RoomsReference type
        ''' that the Imports makes visible for the other results.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/GetCheckedInRooms", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCheckedInRooms(ByVal szKey As String, ByVal iSiteID As Long) As Global.SoapApis.RoomsReference.cGetCheckedInRoomsResult
            Dim results() As Object = Me.Invoke("GetCheckedInRooms", New Object() {szKey, iSiteID})
            Return CType(results(0), Global.SoapApis.RoomsReference.cGetCheckedInRoomsResult)
        End Function

        ''' <summary>
        ''' bItemLevel goes out as xs:boolean, and lBookingRef is sent alongside lRoomNo, both as
        ''' xs:long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/GetRoomAccounts", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRoomAccounts(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal bItemLevel As Boolean, ByVal lBookingRef As Long) As cGetRoomAccountsResult
            Dim results() As Object = Me.Invoke("GetRoomAccounts", New Object() {szKey, iSiteID, lRoomNo, bItemLevel, lBookingRef})
            Return CType(results(0), cGetRoomAccountsResult)
        End Function

        ''' <summary>
        ''' The ServiceTest result here is resolved through the SoapApis.RoomsReference import, so
        ''' it is a different type from the cServiceTestResult declared with the table-reservation
        ''' client.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkroomservice.example/ServiceTest", RequestNamespace:="http://poslinkroomservice.example/", ResponseNamespace:="http://poslinkroomservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szKey As String) As cServiceTestResult
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szKey})
            Return CType(results(0), cServiceTestResult)
        End Function

    End Class

End Namespace
