' Calls four operations of a room-posting SOAP service: looking up a room's accounts or info,
' posting a described charge to a room, and settling a room with a media number. The class rides
' on SoapHttpClientProtocol, and each method hands its arguments to Invoke, which sends them to
' Url and reads back the reply. Every call is independent and synchronous, with no state kept
' between calls. The room number and site id are always the first two arguments.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.TelvoLio

Namespace telvolioRoomsPostingService

    ''' <summary>
    ''' SOAP client of the room-posting web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PMS_WSSoap", [Namespace]:="http://telvolioroomspostingservice.example/")>  _
    Partial Public Class PMS_WS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' This constructor sets neither Url nor a timeout, so the base class defaults apply until
        ''' a caller assigns them.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://telvolioroomspostingservice.example/GetRoomAccounts", RequestNamespace:="http://telvolioroomspostingservice.example/", ResponseNamespace:="http://telvolioroomspostingservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRoomAccounts(ByVal roomNumber As Integer, ByVal siteId As Integer) As RoomAccount
            ' The name given to Invoke must match this method's name, whose attribute supplies the
            ' SOAPAction and namespaces. The array order gives the order of the child elements in
            ' the wrapped request.
            Dim results() As Object = Me.Invoke("GetRoomAccounts", New Object() {roomNumber, siteId})
            ' Invoke returns the reply's out values, with the return value first. If the service
            ' answers with a fault, Invoke raises SoapException, so this cast is never reached.
            Return CType(results(0), RoomAccount)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://telvolioroomspostingservice.example/RoomSettlement", RequestNamespace:="http://telvolioroomspostingservice.example/", ResponseNamespace:="http://telvolioroomspostingservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RoomSettlement(ByVal roomNumber As Integer, ByVal siteId As Integer, ByVal value As Decimal, ByVal mediaNumber As Long) As RoomInfo
            ' XmlSerializer writes value as xs:decimal and mediaNumber as xs:long, so no precision
            ' is lost before sending.
            Dim results() As Object = Me.Invoke("RoomSettlement", New Object() {roomNumber, siteId, value, mediaNumber})
            Return CType(results(0), RoomInfo)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://telvolioroomspostingservice.example/GetRoomInfo", RequestNamespace:="http://telvolioroomspostingservice.example/", ResponseNamespace:="http://telvolioroomspostingservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRoomInfo(ByVal roomNumber As Integer, ByVal siteId As Integer) As RoomInfo
            Dim results() As Object = Me.Invoke("GetRoomInfo", New Object() {roomNumber, siteId})
            Return CType(results(0), RoomInfo)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://telvolioroomspostingservice.example/PostToRoom", RequestNamespace:="http://telvolioroomspostingservice.example/", ResponseNamespace:="http://telvolioroomspostingservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PostToRoom(ByVal roomNumber As Integer, ByVal siteId As Integer, ByVal description As String, ByVal value As Decimal) As RoomInfo
            ' The description goes to the service as a string element between siteId and value.
            Dim results() As Object = Me.Invoke("PostToRoom", New Object() {roomNumber, siteId, description, value})
            Return CType(results(0), RoomInfo)
        End Function

    End Class

End Namespace
