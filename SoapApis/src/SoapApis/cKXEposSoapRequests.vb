Imports System.Web.Services.Protocols
Imports SoapApis.KxRoomsReference

Namespace SoapApis

    ''' <summary>
    ''' Client of the accommodation (Kx) room-charging web service: who occupies a room, and a
    ''' charge to an occupant's account.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="KXEposSoap", [Namespace]:=cKXEposSoapRequests.NS)>
    Public Class cKXEposSoapRequests
        Inherits cSoapApiClient

        Public Const NS As String = "http://kxepos.example/"

        <SoapDocumentMethod(NS & "CheckRoomOccupant", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function CheckRoomOccupant(ByVal szRoomNumber As String, ByVal iSiteID As Integer, ByVal iAreaID As Integer) As BedroomOccupants
            Return CType(Me.Invoke("CheckRoomOccupant", New Object() {szRoomNumber, iSiteID, iAreaID})(0), BedroomOccupants)
        End Function

        <SoapDocumentMethod(NS & "AddRoomCharge", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function AddRoomCharge(ByVal PersonID As Integer, ByVal EventModuleID As Integer, ByVal ChargeID As String, ByVal Description As String, ByVal dAmount As Double, ByVal ChargeDate As Date) As KxResult
            Return CType(Me.Invoke("AddRoomCharge", New Object() {PersonID, EventModuleID, ChargeID, Description, dAmount, ChargeDate})(0), KxResult)
        End Function

    End Class

End Namespace
