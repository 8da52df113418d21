' Talks to a hotel property system over SOAP: it opens a session, reads folio, booking and
' configuration lists, and posts sales, payments and charges to rooms or to end-of-day totals.
' LogIn is the only call that hands back a SessionID, and every other call, LogOut included, takes
' a SessionID as its first argument. Every method returns a cResponse whose ExceptionCode and
' ExceptionDescription carry the service's own status, separate from any SOAP fault Invoke throws.
' A call with a ByRef argument sends that argument's current value, then replaces it with the
' second element of Invoke's result array.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Rezlynx

    ''' <summary>
    ''' SOAP client of the Rezlynx hotel system web service. Each call posts one document/literal request to Url; ByRef arguments come back filled from the reply.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="RezLynxWebServiceRouterSoap", [Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class RezLynxWebServiceRouter
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url; callers assign it, and one instance can carry a LogIn, the calls that use
        ''' its SessionID and the LogOut.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Wrapped literal style puts the arguments inside one element named after the method, with
        ''' each child named after its parameter. Renaming a parameter here therefore changes the
        ''' request the service receives, and the same holds for every method below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmsped_SalesZPostingV2", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmsped_SalesZPostingV2(ByVal SessionID As String, ByVal AnalCode As String, ByVal Amount As Decimal, ByVal Description As String, ByVal UserTag1 As String, ByVal UserTag2 As String) As cResponse
            ' Amount is written exactly as the Decimal holds it, with no rounding here; 12.5D goes
            ' out as 12.5, so the caller sets the scale.
            Dim results() As Object = Me.Invoke("pmsped_SalesZPostingV2", New Object() {SessionID, AnalCode, Amount, Description, UserTag1, UserTag2})
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Posts a whole Z read in one request. Each ZReadPayment and ZReadSale carries the same
        ''' five values that pmsped_PaymentZPostingV2 and pmsped_SalesZPostingV2 send one line at a
        ''' time.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmsped_PostZRead", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmsped_PostZRead(ByVal SessionID As String, ByVal PaymentsList As ZReadPayments, ByVal SalesList As ZReadSales) As cResponse
            Dim results() As Object = Me.Invoke("pmsped_PostZRead", New Object() {SessionID, PaymentsList, SalesList})
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Single-line counterpart of a ZReadPayments entry, with PayTypeCode, Amount, Description
        ''' and the two user tags as separate arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmsped_PaymentZPostingV2", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmsped_PaymentZPostingV2(ByVal SessionID As String, ByVal PayTypeCode As String, ByVal Amount As Decimal, ByVal Description As String, ByVal UserTag1 As String, ByVal UserTag2 As String) As cResponse
            Dim results() As Object = Me.Invoke("pmsped_PaymentZPostingV2", New Object() {SessionID, PayTypeCode, Amount, Description, UserTag1, UserTag2})
            Return CType(results(0), cResponse)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmsbkg_RoomFolioItemsAndBalance", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmsbkg_RoomFolioItemsAndBalance(ByVal SessionID As String, ByVal RoomID As String, ByVal FolioID As Integer, ByVal ItemFormat As Integer, ByRef RoomFolioItemsAndBalance As cpmsbkg_RoomFolioItemsAndBalance, ByVal BookRefRoomPick As String) As cResponse
            ' The ByRef RoomFolioItemsAndBalance is sent with the request too, whatever the caller
            ' passed in, and the reply's copy then replaces it.
            Dim results() As Object = Me.Invoke("pmsbkg_RoomFolioItemsAndBalance", New Object() {SessionID, RoomID, FolioID, ItemFormat, RoomFolioItemsAndBalance, BookRefRoomPick})
            ' results holds the cResponse at index 0 and the out values from index 1 in parameter
            ' order. With one ByRef argument that value is results(1), and if it is Nothing the
            ' caller's variable becomes Nothing.
            RoomFolioItemsAndBalance = CType(results(1), cpmsbkg_RoomFolioItemsAndBalance)
            ' The ByRef variable is updated before this return, so it changes even when the
            ' cResponse reports an ExceptionCode.
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' RetrievalMethod can only be RoomNumber, the one member its enum declares, and goes out
        ''' as that text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmsbkg_GetRoomFolioInfoV2", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmsbkg_GetRoomFolioInfoV2(ByVal SessionID As String, ByVal RetrievalMethod As epmsbkg_RoomFolioInfoReq_RetrievalMethod, ByVal RetrievalParameter As String, ByRef RoomFolioInfoItem As cpmsbkg_RoomFolioInfoV2Item) As cResponse
            Dim results() As Object = Me.Invoke("pmsbkg_GetRoomFolioInfoV2", New Object() {SessionID, RetrievalMethod, RetrievalParameter, RoomFolioInfoItem})
            ' Same out-value rule as pmsbkg_RoomFolioItemsAndBalance: the caller's
            ' RoomFolioInfoItem now refers to the object read from the reply.
            RoomFolioInfoItem = CType(results(1), cpmsbkg_RoomFolioInfoV2Item)
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Filters go out as a nested element; SearchResults is both sent and replaced, like the
        ''' other ByRef arguments here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmsbkg_BookingSearch", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmsbkg_BookingSearch(ByVal SessionID As String, ByVal Filters As ReservationBookingSearchFilters, ByRef SearchResults As ReservationBookingSearchResults) As cResponse
            Dim results() As Object = Me.Invoke("pmsbkg_BookingSearch", New Object() {SessionID, Filters, SearchResults})
            SearchResults = CType(results(1), ReservationBookingSearchResults)
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Takes the booking by BookRef rather than through a PostingMethod. Value is sent as a
        ''' Decimal with no rounding, as pmsped_SalesZPostingV2 does for Amount.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmschg_PostPaymentToRoom", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmschg_PostPaymentToRoom(ByVal SessionID As String, ByVal BookRef As String, ByVal PaymentCode As String, ByVal Value As Decimal, ByVal Description As String, ByVal FolioID As Integer, ByVal BillSplitID As Integer) As cResponse
            Dim results() As Object = Me.Invoke("pmschg_PostPaymentToRoom", New Object() {SessionID, BookRef, PaymentCode, Value, Description, FolioID, BillSplitID})
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Fills the ByRef argument with the analysis code list; pmsped_SalesZPostingV2 and
        ''' pmschg_RoomFreePosting each take an AnalCode as text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmscfg_AnalList", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmscfg_AnalList(ByVal SessionID As String, ByRef AnalysisCodeList As cpmscfg_AnalList) As cResponse
            Dim results() As Object = Me.Invoke("pmscfg_AnalList", New Object() {SessionID, AnalysisCodeList})
            AnalysisCodeList = CType(results(1), cpmscfg_AnalList)
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Same pattern for the pay type list; pmsped_PaymentZPostingV2 takes a PayTypeCode as
        ''' text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmscfg_PayTypeList", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmscfg_PayTypeList(ByVal SessionID As String, ByRef PayTypeList As cpmscfg_PayTypeList) As cResponse
            Dim results() As Object = Me.Invoke("pmscfg_PayTypeList", New Object() {SessionID, PayTypeList})
            PayTypeList = CType(results(1), cpmscfg_PayTypeList)
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' The only call whose SessionID is ByRef: whatever the variable holds is sent, then
        ''' replaced by the session the reply hands back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/LogIn", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LogIn(ByVal SiteID As String, ByVal InterfaceID As Integer, ByVal OperatorCode As String, ByVal Password As String, ByRef SessionID As String) As cResponse
            Dim results() As Object = Me.Invoke("LogIn", New Object() {SiteID, InterfaceID, OperatorCode, Password, SessionID})
            ' For a reply read as {response, "S1"}, SessionID becomes "S1"; a Nothing there leaves
            ' the caller with no session to pass on.
            SessionID = CType(results(1), String)
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Takes only the SessionID; its cResponse is the sole result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/LogOut", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LogOut(ByVal SessionID As String) As cResponse
            Dim results() As Object = Me.Invoke("LogOut", New Object() {SessionID})
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' PostingMethod is written as its member name, for example PostingMethod_RoomID rather
        ''' than 0. Quantity and GrossTotal are sent unchanged, so GrossTotal is not derived from a
        ''' unit price here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmschg_RoomFreePosting", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmschg_RoomFreePosting(ByVal SessionID As String, ByVal PostingMethod As epmsbkg_RoomFreePostingMethod, ByVal PostingParameter As String, ByVal FolioID As Integer, ByVal AnalCode As String, ByVal Description As String, ByVal Quantity As Integer, ByVal GrossTotal As Decimal, ByVal ShiftNo As Integer) As cResponse
            Dim results() As Object = Me.Invoke("pmschg_RoomFreePosting", New Object() {SessionID, PostingMethod, PostingParameter, FolioID, AnalCode, Description, Quantity, GrossTotal, ShiftNo})
            Return CType(results(0), cResponse)
        End Function

        ''' <summary>
        ''' Uses the same PostingMethod and PostingParameter pair as pmschg_RoomFreePosting, but a
        ''' Header and an array of FinancialTransaction replace the single analysis line. The array
        ''' is serialized as one child element per entry.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://rezlynx.example/pmschg_PostToRoom", RequestNamespace:="http://rezlynx.example/", ResponseNamespace:="http://rezlynx.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pmschg_PostToRoom(ByVal SessionID As String, ByVal PostingMethod As epmsbkg_RoomFreePostingMethod, ByVal PostingParameter As String, ByVal FolioID As Integer, ByVal Header As FinancialTransactionHeader, ByVal Transactions As FinancialTransaction()) As cResponse
            Dim results() As Object = Me.Invoke("pmschg_PostToRoom", New Object() {SessionID, PostingMethod, PostingParameter, FolioID, Header, Transactions})
            Return CType(results(0), cResponse)
        End Function

    End Class


    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class cResponse

        ''' <summary>
        ''' Reply status set by the service itself; a missing element leaves it at 0, since Integer
        ''' is a value type.
        ''' </summary>
        Public ExceptionCode As Integer

        ''' <summary>
        ''' Text that goes with ExceptionCode; Nothing when the reply carries no such element.
        ''' </summary>
        Public ExceptionDescription As String
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class ZReadPayments

        ''' <summary>
        ''' Each entry becomes one ZReadPayment child inside Payments in the pmsped_PostZRead
        ''' request.
        ''' </summary>
        Public Payments() As ZReadPayment
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class ZReadPayment

        Public PayTypeCode As String

        ''' <summary>
        ''' Decimal like the single-line Amount, so both posting paths carry the same precision.
        ''' </summary>
        Public Amount As Decimal

        Public Description As String

        Public UserTag1 As String

        Public UserTag2 As String
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class ZReadSales

        ''' <summary>
        ''' Sales lines for pmsped_PostZRead, serialized the same way as Payments.
        ''' </summary>
        Public Sales() As ZReadSale
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class ZReadSale

        ''' <summary>
        ''' pmsped_SalesZPostingV2 sends this value under the name AnalCode, so the two requests use
        ''' different element names for it.
        ''' </summary>
        Public AnalysisCode As String

        Public Amount As Decimal

        Public Description As String

        Public UserTag1 As String

        Public UserTag2 As String
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class cpmsbkg_RoomFolioItemsAndBalance
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class cpmsbkg_RoomFolioInfoV2Item
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class ReservationBookingSearchFilters
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class ReservationBookingSearchResults
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class cpmscfg_AnalList
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class cpmscfg_PayTypeList
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class FinancialTransactionHeader
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Partial Public Class FinancialTransaction
    End Class

    ''' <summary>
    ''' Serialized by member name, so a value reaches the service as text rather than as its number.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Public Enum epmsbkg_RoomFolioInfoReq_RetrievalMethod
        RoomNumber
    End Enum

    ''' <summary>
    ''' Shared by pmschg_RoomFreePosting and pmschg_PostToRoom, each of which sends it beside
    ''' PostingParameter.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rezlynx.example/")>  _
    Public Enum epmsbkg_RoomFreePostingMethod
        ''' <summary>
        ''' The members carry no explicit numbers, so they count 0 to 4 in order. Reordering them
        ''' changes those numbers but not the text sent, while renaming one changes the text.
        ''' </summary>
        PostingMethod_RoomID
        PostingMethod_Booking_RoomRef
        PostingMethod_TelExtNo
        rfpmCurrentVariableDate
        EMPOSTM_WITH_AUTHORISATION
    End Enum

End Namespace
