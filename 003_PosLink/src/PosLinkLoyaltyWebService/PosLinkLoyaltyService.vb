' Exposes the loyalty server's operations as ordinary blocking functions. Each public function
' puts its arguments, in declared order, into an object array and passes it with its own name to
' the inherited Invoke. Invoke builds the request from the method's attributes and parameter
' names, sends it, waits for the reply and returns the decoded values, with the function result at
' index 0. The functions share no state beyond what the base class holds, such as Url, Timeout and
' credentials, so once Url is set they can be called in any order. Every call except GivexProc and
' GetAddressFromPostCode sends szKey as its first argument, and server faults and transport errors
' surface as exceptions thrown out of Invoke, not as result objects.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.PosLinkLoyaltyWebService

Namespace PosLinkLoyaltyWebService

    ''' <summary>
    ''' SOAP client of the loyalty web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkLoyaltyServiceSoap", [Namespace]:="http://poslinkloyaltywebservice.example/")>  _
    Partial Public Class PosLinkLoyaltyService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Nothing here sets Url, so whatever creates the client must assign Url before the first
        ''' call. Timeout, Credentials and Proxy keep the base class defaults, so a call blocks for
        ''' up to the default 100 seconds unless Timeout is changed.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The SOAP action URI and the request and response namespaces must match what the server
        ''' publishes. With the Wrapped style, the request element is named after the method and
        ''' each child element after a parameter, so renaming a method or a parameter changes the
        ''' XML that is sent and the server will no longer recognise it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/CheckCompanyCode", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckCompanyCode(ByVal szKey As String) As Global.SoapApis.Loyalty.ServiceCallResult
            ' Invoke uses this string to find the method's metadata on the client type, so it must
            ' stay equal to the function's own name. A mismatch fails before anything is sent.
            Dim results() As Object = Me.Invoke("CheckCompanyCode", New Object() {szKey})
            ' Index 0 of the returned array holds the function result that the XmlSerializer built
            ' from the reply element. CType only narrows that object to the declared result type.
            Return CType(results(0), Global.SoapApis.Loyalty.ServiceCallResult)
        End Function

        ''' <summary>
        ''' Sends a customer record with the business day, month and year as three separate
        ''' integers, and the client does no date checking, so the numbers reach the server
        ''' unchanged. eCustomerType and eNumUpdateMode are enums, which XmlSerializer writes by
        ''' member name unless the enum carries XmlEnum attributes, so renaming an enum member
        ''' changes the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkUpdateCustomerDetails", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkUpdateCustomerDetails(ByVal szKey As String, ByVal objCustomer As Global.SoapApis.Loyalty.CustomerSearchRec, ByVal eCustomerType As eCustomerSearchType, ByVal lClerkID As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bCheckEmailAddress As Boolean, ByVal eNumUpdateMode As eUpdateMode) As Global.SoapApis.Loyalty.AddCustomerResult
            ' Invoke matches values to parameters by position, so the array order must follow the
            ' parameter list exactly: index 0 is szKey, 1 is objCustomer and 8 is eNumUpdateMode.
            ' Swapping two values of the same type, such as iBusDay and iBusMonth, would compile
            ' and run but send each one under the other's element name.
            Dim results() As Object = Me.Invoke("PosLinkUpdateCustomerDetails", New Object() {szKey, objCustomer, eCustomerType, lClerkID, iBusDay, iBusMonth, iBusYear, bCheckEmailAddress, eNumUpdateMode})
            Return CType(results(0), Global.SoapApis.Loyalty.AddCustomerResult)
        End Function

        ''' <summary>
        ''' Returns the same result type as GetAdjustmentCode. This call sends a code and a
        ''' description, where the other sends only a description.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetBopzyAdjustmentCode", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBopzyAdjustmentCode(ByVal szKey As String, ByVal szCode As String, ByVal szDesc As String) As Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult
            Dim results() As Object = Me.Invoke("GetBopzyAdjustmentCode", New Object() {szKey, szCode, szDesc})
            Return CType(results(0), Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult)
        End Function

        ''' <summary>
        ''' Takes no szKey. Instead it passes a company code, a location, a terminal number, login
        ''' fields and two host and port pairs straight through as request elements, and the client
        ''' opens no connection of its own to those hosts. iTimeOut is only a value in the request:
        ''' the HTTP call itself is still bounded by this client's Timeout property.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GivexProc", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GivexProc(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szSendData As String, ByVal bNoReply As Boolean, ByVal szUserID As String, ByVal szPassword As String, ByVal szURL1 As String, ByVal szURL2 As String, ByVal iPort1 As Integer, ByVal iPort2 As Integer, ByVal iTimeOut As Integer) As cGivexProcResult
            ' bNoReply only travels to the server as a boolean. Invoke still waits for an HTTP
            ' reply and still reads index 0 from it.
            Dim results() As Object = Me.Invoke("GivexProc", New Object() {szCompanyCode, szLocation, iTerminalNo, szSendData, bNoReply, szUserID, szPassword, szURL1, szURL2, iPort1, iPort2, iTimeOut})
            ' cGivexProcResult is written without the Global prefix, so it resolves by name lookup
            ' from this namespace and its imports rather than by a full path like the Loyalty
            ' result types.
            Return CType(results(0), cGivexProcResult)
        End Function

        ''' <summary>
        ''' Shares cGetBopzyAdjustmentCodeResult with GetBopzyAdjustmentCode, so code that reads one
        ''' result can read the other.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetAdjustmentCode", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAdjustmentCode(ByVal szKey As String, ByVal szDescription As String) As Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult
            Dim results() As Object = Me.Invoke("GetAdjustmentCode", New Object() {szKey, szDescription})
            Return CType(results(0), Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult)
        End Function

        ''' <summary>
        ''' lCustomerNo is a VB Long, a 64-bit integer, and is written as an xs:long. szLocation
        ''' goes as a plain string with no filtering on the client side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetCustomerTransactions", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCustomerTransactions(ByVal szKey As String, ByVal lCustomerNo As Long, ByVal szLocation As String) As Global.SoapApis.Loyalty.GetCustomerTransactionsResult
            ' Three values in order: key, customer number and location.
            Dim results() As Object = Me.Invoke("GetCustomerTransactions", New Object() {szKey, lCustomerNo, szLocation})
            Return CType(results(0), Global.SoapApis.Loyalty.GetCustomerTransactionsResult)
        End Function

        ''' <summary>
        ''' Two day, month and year triples bound the request. eLineTypeFilter is a value type, so
        ''' it always goes into the request, even when bFilterByLineType is False.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetCustomerTransactionItems", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCustomerTransactionItems(ByVal szKey As String, ByVal lCustomerNo As Long, ByVal szLocation As String, ByVal lOffsetFilter As Long, ByVal eLineTypeFilter As eNumTransLineTypes, ByVal bFilterByLineType As Boolean, ByVal iDayFrom As Integer, ByVal iMonthFrom As Integer, ByVal iYearFrom As Integer, ByVal iDayTo As Integer, ByVal iMonthTo As Integer, ByVal iYearTo As Integer) As Global.SoapApis.Loyalty.GetCustomerTransactionItemsResult
            ' Twelve values in declared order. The from triple occupies indexes 6 to 8 and the to
            ' triple occupies 9 to 11, so a from part and a to part can be swapped without any
            ' compile error.
            Dim results() As Object = Me.Invoke("GetCustomerTransactionItems", New Object() {szKey, lCustomerNo, szLocation, lOffsetFilter, eLineTypeFilter, bFilterByLineType, iDayFrom, iMonthFrom, iYearFrom, iDayTo, iMonthTo, iYearTo})
            Return CType(results(0), Global.SoapApis.Loyalty.GetCustomerTransactionItemsResult)
        End Function

        ''' <summary>
        ''' Takes a single lHeadID rather than a customer number, sent as a 64-bit Long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetCustomerTransactionsDetail", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCustomerTransactionsDetail(ByVal szKey As String, ByVal lHeadID As Long) As Global.SoapApis.Loyalty.GetCustomerTransactionsDetailResult
            Dim results() As Object = Me.Invoke("GetCustomerTransactionsDetail", New Object() {szKey, lHeadID})
            Return CType(results(0), Global.SoapApis.Loyalty.GetCustomerTransactionsDetailResult)
        End Function

        ''' <summary>
        ''' eType is an eNumMandatoryType, and like every enum parameter here it enters the request
        ''' by its serialized name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetMandatoryFields", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMandatoryFields(ByVal szKey As String, ByVal eType As eNumMandatoryType) As Global.SoapApis.Loyalty.GetMandatoryFieldsResult
            Dim results() As Object = Me.Invoke("GetMandatoryFields", New Object() {szKey, eType})
            Return CType(results(0), Global.SoapApis.Loyalty.GetMandatoryFieldsResult)
        End Function

        ''' <summary>
        ''' Sends only the key and the card number string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetGivexPromoCodes", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetGivexPromoCodes(ByVal szKey As String, ByVal szCardNo As String) As Global.SoapApis.Loyalty.GetGivexPromoCodesResult
            Dim results() As Object = Me.Invoke("GetGivexPromoCodes", New Object() {szKey, szCardNo})
            Return CType(results(0), Global.SoapApis.Loyalty.GetGivexPromoCodesResult)
        End Function

        ''' <summary>
        ''' Returns the same CardRec type as PosLinkGetCardDetails but sends only the key and card
        ''' number, without business date, clerk or the add-if-missing flag.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkGetCardDetailsSimple", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkGetCardDetailsSimple(ByVal szKey As String, ByVal sCardNo As String) As Global.SoapApis.Loyalty.CardRec
            Dim results() As Object = Me.Invoke("PosLinkGetCardDetailsSimple", New Object() {szKey, sCardNo})
            Return CType(results(0), Global.SoapApis.Loyalty.CardRec)
        End Function

        ''' <summary>
        ''' XmlSerializer writes arrFields as a wrapper element with one child per
        ''' EmployeeSearchField entry. iMaxRecords is sent as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/EmployeeSearch", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EmployeeSearch(ByVal szKey As String, ByVal arrFields As Global.SoapApis.Loyalty.EmployeeSearchField(), ByVal lClerkID As Long, ByVal iMaxRecords As Integer) As Global.SoapApis.Loyalty.EmployeeSearchResult
            Dim results() As Object = Me.Invoke("EmployeeSearch", New Object() {szKey, arrFields, lClerkID, iMaxRecords})
            Return CType(results(0), Global.SoapApis.Loyalty.EmployeeSearchResult)
        End Function

        ''' <summary>
        ''' With eighteen parameters this is the widest call here. The transaction time is split
        ''' into six integers and the value goes as a Double beside eValueType, and the client never
        ''' combines them or checks their ranges.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/AddEmployeeTransaction", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddEmployeeTransaction(ByVal szKey As String, ByVal szTransGUID As String, ByVal szEmployeeID As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal lClerkID As Long, ByVal iSchemeNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal eTransType As eNumTransType, ByVal dTransValue As Double, ByVal eValueType As eNumValueType, ByVal iQty As Integer, ByVal szRuleGUID As String) As Global.SoapApis.Loyalty.AddEmployeeTransactionResult
            ' iDay through iSec fill indexes 7 to 12, and dTransValue sits at index 14 between the
            ' two enums at 13 and 15. Any reordering must move the array and the parameter list
            ' together.
            Dim results() As Object = Me.Invoke("AddEmployeeTransaction", New Object() {szKey, szTransGUID, szEmployeeID, szLocation, iTillNo, lClerkID, iSchemeNo, iDay, iMonth, iYear, iHour, iMin, iSec, eTransType, dTransValue, eValueType, iQty, szRuleGUID})
            Return CType(results(0), Global.SoapApis.Loyalty.AddEmployeeTransactionResult)
        End Function

        ''' <summary>
        ''' szCodeGroup is a plain string, and the client holds no list of allowed groups.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetCodes", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCodes(ByVal szKey As String, ByVal szCodeGroup As String) As Global.SoapApis.Loyalty.GetCodesResult
            Dim results() As Object = Me.Invoke("GetCodes", New Object() {szKey, szCodeGroup})
            Return CType(results(0), Global.SoapApis.Loyalty.GetCodesResult)
        End Function

        ''' <summary>
        ''' bWasOffLine, bFromFile and lReverseID are plain request values. The client sends them as
        ''' given and keeps no record of earlier calls, so any link to a previous transaction rests
        ''' entirely on the values the caller passes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkUsePointsReward", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkUsePointsReward(ByVal szKey As String, ByVal szCardNo As String, ByVal lCustomerNo As Long, ByVal lPointsUse As Long, ByVal lRewardNo As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bWasOffLine As Boolean, ByVal bFromFile As Boolean, ByVal lReverseID As Long) As Global.SoapApis.Loyalty.RedeemStruct
            Dim results() As Object = Me.Invoke("PosLinkUsePointsReward", New Object() {szKey, szCardNo, lCustomerNo, lPointsUse, lRewardNo, iBusDay, iBusMonth, iBusYear, bWasOffLine, bFromFile, lReverseID})
            Return CType(results(0), Global.SoapApis.Loyalty.RedeemStruct)
        End Function

        ''' <summary>
        ''' Identifies what the stamps are used against by lDatabaseID. lStampsUsed is a 64-bit
        ''' Long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/UseStamp", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UseStamp(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lDatabaseID As Long, ByVal lStampsUsed As Long) As Global.SoapApis.Loyalty.UseStampResult
            Dim results() As Object = Me.Invoke("UseStamp", New Object() {szKey, iDay, iMonth, iYear, lDatabaseID, lStampsUsed})
            Return CType(results(0), Global.SoapApis.Loyalty.UseStampResult)
        End Function

        ''' <summary>
        ''' arrSearchCriteria has the same SearchOptions array type that GetSearchFields returns for
        ''' an eCustomerSearchType, so fields obtained there can be filled in and passed here.
        ''' lFromCustomerNo and iMaxRecs are sent as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/CustomerSearch", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CustomerSearch(ByVal szKey As String, ByVal arrSearchCriteria As Global.SoapApis.Loyalty.SearchOptions(), ByVal eSearchType As eCustomerSearchType, ByVal lFromCustomerNo As Long, ByVal iMaxRecs As Integer, ByVal bFilterByLocation As Boolean, ByVal bExactMatch As Boolean) As Global.SoapApis.Loyalty.CustomerSearchResult
            ' bFilterByLocation and bExactMatch sit at indexes 5 and 6. Both are Boolean, so
            ' swapping them would still compile.
            Dim results() As Object = Me.Invoke("CustomerSearch", New Object() {szKey, arrSearchCriteria, eSearchType, lFromCustomerNo, iMaxRecs, bFilterByLocation, bExactMatch})
            Return CType(results(0), Global.SoapApis.Loyalty.CustomerSearchResult)
        End Function

        ''' <summary>
        ''' Carries two date triples plus bEnabled and lSchemeNo. The client performs none of the
        ''' reversal itself and only forwards these values.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/ReverseRenewLoyaltyCard", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ReverseRenewLoyaltyCard(ByVal szKey As String, ByVal lClerkID As Long, ByVal dPLUValue As Double, ByVal szCardNo As String, ByVal iDateIssued_Day As Integer, ByVal iDateIssued_Month As Integer, ByVal iDateIssued_Year As Integer, ByVal bEnabled As Boolean, ByVal iDateExpired_Day As Integer, ByVal iDateExpired_Month As Integer, ByVal iDateExpired_Year As Integer, ByVal lSchemeNo As Long) As Global.SoapApis.Loyalty.ReverseRenewLoyaltyCardResult
            ' The issued triple fills indexes 4 to 6, bEnabled sits at 7, and the expired triple
            ' fills 8 to 10.
            Dim results() As Object = Me.Invoke("ReverseRenewLoyaltyCard", New Object() {szKey, lClerkID, dPLUValue, szCardNo, iDateIssued_Day, iDateIssued_Month, iDateIssued_Year, bEnabled, iDateExpired_Day, iDateExpired_Month, iDateExpired_Year, lSchemeNo})
            Return CType(results(0), Global.SoapApis.Loyalty.ReverseRenewLoyaltyCardResult)
        End Function

        ''' <summary>
        ''' bCheckOnly, bAllowNonExpiredCard and bAddRemainingDays are three independent booleans
        ''' sent as separate elements. The client does not check whether their combination is
        ''' consistent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/RenewLoyaltyCard", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RenewLoyaltyCard(ByVal szKey As String, ByVal lClerkID As Long, ByVal dPLUValue As Double, ByVal szCardNo As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal bCheckOnly As Boolean, ByVal bAllowNonExpiredCard As Boolean, ByVal bAddRemainingDays As Boolean) As Global.SoapApis.Loyalty.RenewLoyaltyCardResult
            Dim results() As Object = Me.Invoke("RenewLoyaltyCard", New Object() {szKey, lClerkID, dPLUValue, szCardNo, iDay, iMonth, iYear, bCheckOnly, bAllowNonExpiredCard, bAddRemainingDays})
            Return CType(results(0), Global.SoapApis.Loyalty.RenewLoyaltyCardResult)
        End Function

        ''' <summary>
        ''' XmlSerializer writes arrBuff as base64 text, so the request grows to about four thirds
        ''' of the buffer size: a 30,000-byte buffer becomes 40,000 characters. lDataLength is sent
        ''' separately and is not compared with arrBuff.Length here, so nothing on the client ties
        ''' the two together.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkAddTransactionDetailsV2", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkAddTransactionDetailsV2(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, ByVal arrBuff As Byte(), ByVal lDataLength As Long, ByVal bDeleteFirst As Boolean, ByVal lSessionNo As Long, ByVal iCompresseType As Integer) As Global.SoapApis.Loyalty.ServiceCallResult
            Dim results() As Object = Me.Invoke("PosLinkAddTransactionDetailsV2", New Object() {szKey, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength, bDeleteFirst, lSessionNo, iCompresseType})
            Return CType(results(0), Global.SoapApis.Loyalty.ServiceCallResult)
        End Function

        ''' <summary>
        ''' Same upload shape as PosLinkAddTransactionDetailsV2 without bDeleteFirst and lSessionNo.
        ''' It sends eight values, with the buffer at index 5 and its length at index 6.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkAddWorldPointsDetails", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkAddWorldPointsDetails(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, ByVal arrBuff As Byte(), ByVal lDataLength As Long, ByVal iCompresseType As Integer) As Global.SoapApis.Loyalty.ServiceCallResult
            Dim results() As Object = Me.Invoke("PosLinkAddWorldPointsDetails", New Object() {szKey, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength, iCompresseType})
            Return CType(results(0), Global.SoapApis.Loyalty.ServiceCallResult)
        End Function

        ''' <summary>
        ''' bAllowAddCardIfNotFound is only a flag in the request. Whatever the server does, the
        ''' reply comes back as a CardRec through the same index-0 path.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkGetCardDetails", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkGetCardDetails(ByVal szKey As String, ByVal sCardNo As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bAllowAddCardIfNotFound As Boolean, ByVal lClerkID As Long) As Global.SoapApis.Loyalty.CardRec
            Dim results() As Object = Me.Invoke("PosLinkGetCardDetails", New Object() {szKey, sCardNo, iBusDay, iBusMonth, iBusYear, bAllowAddCardIfNotFound, lClerkID})
            Return CType(results(0), Global.SoapApis.Loyalty.CardRec)
        End Function

        ''' <summary>
        ''' The only call here that returns cPosLinkGetCustomerCardsResult. It sends a customer
        ''' number with bActiveOnly, a business day triple and eSchemeType.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkGetCustomerCards", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkGetCustomerCards(ByVal szKey As String, ByVal lCustomer As Long, ByVal bActiveOnly As Boolean, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal eSchemeType As eNumSchemeType) As cPosLinkGetCustomerCardsResult
            ' The element is named lCustomer here, while other calls use lCustomerNo. Because
            ' parameter names become XML element names, each spelling must match what the server
            ' expects for that operation, not what the other calls use.
            Dim results() As Object = Me.Invoke("PosLinkGetCustomerCards", New Object() {szKey, lCustomer, bActiveOnly, iBusDay, iBusMonth, iBusYear, eSchemeType})
            Return CType(results(0), cPosLinkGetCustomerCardsResult)
        End Function

        ''' <summary>
        ''' Sends sEmailAddress plus name and phone strings and the iDOB day, month and year
        ''' integers. As elsewhere, the date parts are separate integers with no client-side
        ''' validation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkGetCardDetailsByEmail", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkGetCardDetailsByEmail(ByVal szKey As String, ByVal sEmailAddress As String, ByVal szFirstName As String, ByVal szLastName As String, ByVal szPhone As String, ByVal iDOBDay As Integer, ByVal iDOBMonth As Integer, ByVal iDOBYear As Integer, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bAllowAddCardIfNotFound As Boolean, ByVal lClerkID As Long) As Global.SoapApis.Loyalty.CardRec
            ' Thirteen values: the iDOB triple fills indexes 5 to 7 and the business triple fills
            ' 8 to 10.
            Dim results() As Object = Me.Invoke("PosLinkGetCardDetailsByEmail", New Object() {szKey, sEmailAddress, szFirstName, szLastName, szPhone, iDOBDay, iDOBMonth, iDOBYear, iBusDay, iBusMonth, iBusYear, bAllowAddCardIfNotFound, lClerkID})
            Return CType(results(0), Global.SoapApis.Loyalty.CardRec)
        End Function

        ''' <summary>
        ''' The three TopUp calls differ in what they send. TopUpPointsByCard sends an Integer point
        ''' count for a card. TopUpCashByCard sends a Double cash value for a card. TopUpCash sends
        ''' a Double for a customer number and returns ServiceCallResult instead of RedeemStruct.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/TopUpPointsByCard", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TopUpPointsByCard(ByVal szKey As String, ByVal szCardNo As String, ByVal iPointsToAdd As Integer) As Global.SoapApis.Loyalty.RedeemStruct
            Dim results() As Object = Me.Invoke("TopUpPointsByCard", New Object() {szKey, szCardNo, iPointsToAdd})
            Return CType(results(0), Global.SoapApis.Loyalty.RedeemStruct)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/TopUpCashByCard", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TopUpCashByCard(ByVal szKey As String, ByVal szCardNo As String, ByVal dCashVal As Double) As Global.SoapApis.Loyalty.RedeemStruct
            Dim results() As Object = Me.Invoke("TopUpCashByCard", New Object() {szKey, szCardNo, dCashVal})
            Return CType(results(0), Global.SoapApis.Loyalty.RedeemStruct)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/TopUpCash", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TopUpCash(ByVal szKey As String, ByVal lCustomer As Long, ByVal dCashVal As Double) As Global.SoapApis.Loyalty.ServiceCallResult
            Dim results() As Object = Me.Invoke("TopUpCash", New Object() {szKey, lCustomer, dCashVal})
            Return CType(results(0), Global.SoapApis.Loyalty.ServiceCallResult)
        End Function

        ''' <summary>
        ''' Sends the clerk, customer, card number, PLU value, scheme number, sign-up code and a
        ''' day, month and year. The reply is a CardRec, the same type the lookup calls return.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/AddNewCard", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddNewCard(ByVal szKey As String, ByVal lClerkID As Long, ByVal lCustomer As Long, ByVal szCardNo As String, ByVal dPLUValue As Double, ByVal lUsedSchemeNo As Long, ByVal szSignUpCode As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As Global.SoapApis.Loyalty.CardRec
            Dim results() As Object = Me.Invoke("AddNewCard", New Object() {szKey, lClerkID, lCustomer, szCardNo, dPLUValue, lUsedSchemeNo, szSignUpCode, iDay, iMonth, iYear})
            Return CType(results(0), Global.SoapApis.Loyalty.CardRec)
        End Function

        ''' <summary>
        ''' Returns an array directly rather than a result object, so index 0 of Invoke's array is
        ''' itself the SearchOptions array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetSearchFields", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSearchFields(ByVal szKey As String, ByVal eSearchType As eCustomerSearchType) As Global.SoapApis.Loyalty.SearchOptions()
            Dim results() As Object = Me.Invoke("GetSearchFields", New Object() {szKey, eSearchType})
            Return CType(results(0), Global.SoapApis.Loyalty.SearchOptions())
        End Function

        ''' <summary>
        ''' One of the two calls without szKey. bLngLatOnly is a boolean sent alongside the post
        ''' code string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetAddressFromPostCode", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAddressFromPostCode(ByVal szPostCode As String, ByVal bLngLatOnly As Boolean) As Global.SoapApis.Loyalty.AddressResult
            Dim results() As Object = Me.Invoke("GetAddressFromPostCode", New Object() {szPostCode, bLngLatOnly})
            Return CType(results(0), Global.SoapApis.Loyalty.AddressResult)
        End Function

        ''' <summary>
        ''' Sends only szKey, as CheckCompanyCode also does. These are the smallest requests here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/ServiceTest", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szKey As String) As Global.SoapApis.Loyalty.ServiceTestResult
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szKey})
            Return CType(results(0), Global.SoapApis.Loyalty.ServiceTestResult)
        End Function

        ''' <summary>
        ''' szType is a free string rather than an enum, so the client cannot reject an unknown
        ''' value. lStampOffset, lStampCount and lTransNo are 64-bit Longs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/AddStamps", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddStamps(ByVal szKey As String, ByVal szType As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szCardNo As String, ByVal lCustomerNo As Long, ByVal lStampOffset As Long, ByVal lStampCount As Long, ByVal lTransNo As Long) As Global.SoapApis.Loyalty.AddStampsResult
            Dim results() As Object = Me.Invoke("AddStamps", New Object() {szKey, szType, iDay, iMonth, iYear, szCardNo, lCustomerNo, lStampOffset, lStampCount, lTransNo})
            Return CType(results(0), Global.SoapApis.Loyalty.AddStampsResult)
        End Function

        ''' <summary>
        ''' arrBonusItems is the only array parameter on the points calls. dCashTotalSpent and
        ''' lBonusPoints are sent as given, and the client computes no points of its own.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkGainPointsV2", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkGainPointsV2(ByVal szKey As String, ByVal szCardNo As String, ByVal dCashTotalSpent As Double, ByVal lBonusPoints As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal lSchemeNo As Long, ByVal bOffLineLoyaltyScheme As Boolean, ByVal lCustomerNo As Long, ByVal bFromFile As Boolean, ByVal lLineKey As Long, ByVal arrBonusItems As Global.SoapApis.Loyalty.LoyaltyBonusRewardRec()) As Global.SoapApis.Loyalty.RedeemStruct
            ' arrBonusItems is the last of thirteen values, at index 12.
            Dim results() As Object = Me.Invoke("PosLinkGainPointsV2", New Object() {szKey, szCardNo, dCashTotalSpent, lBonusPoints, iBusDay, iBusMonth, iBusYear, lSchemeNo, bOffLineLoyaltyScheme, lCustomerNo, bFromFile, lLineKey, arrBonusItems})
            Return CType(results(0), Global.SoapApis.Loyalty.RedeemStruct)
        End Function

        ''' <summary>
        ''' The only points call that also sends an hour and a minute next to the business day
        ''' triple. bIgnoreDailyCreditValue is one more boolean element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/PosLinkUsePoints", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkUsePoints(ByVal szKey As String, ByVal szCardNo As String, ByVal lCustomerNo As Long, ByVal lSchemeNo As Long, ByVal dCashTotalRedeemed As Double, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bWasOffLine As Boolean, ByVal bFromFile As Boolean, ByVal lLineKey As Long, ByVal iHour As Integer, ByVal iMin As Integer, ByVal bIgnoreDailyCreditValue As Boolean) As Global.SoapApis.Loyalty.RedeemStruct
            ' Fourteen values: lLineKey sits at index 10, the hour and minute at 11 and 12, and
            ' bIgnoreDailyCreditValue at 13.
            Dim results() As Object = Me.Invoke("PosLinkUsePoints", New Object() {szKey, szCardNo, lCustomerNo, lSchemeNo, dCashTotalRedeemed, iBusDay, iBusMonth, iBusYear, bWasOffLine, bFromFile, lLineKey, iHour, iMin, bIgnoreDailyCreditValue})
            Return CType(results(0), Global.SoapApis.Loyalty.RedeemStruct)
        End Function

        ''' <summary>
        ''' Sends szEmployeeID together with lClerkID and a day, month and year.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkloyaltywebservice.example/GetEmployeeDetails", RequestNamespace:="http://poslinkloyaltywebservice.example/", ResponseNamespace:="http://poslinkloyaltywebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEmployeeDetails(ByVal szKey As String, ByVal szEmployeeID As String, ByVal lClerkID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As Global.SoapApis.Loyalty.GetEmployeeDetailsResult
            ' A SOAP fault never reaches this cast, because Invoke throws a SoapException first.
            Dim results() As Object = Me.Invoke("GetEmployeeDetails", New Object() {szKey, szEmployeeID, lClerkID, iDay, iMonth, iYear})
            Return CType(results(0), Global.SoapApis.Loyalty.GetEmployeeDetailsResult)
        End Function

    End Class

End Namespace
