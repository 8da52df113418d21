' Wraps each operation of the EposDataImport SOAP service as a synchronous VB function. Each
' function packs its arguments into an object array, passes it to the inherited Invoke together
' with the operation's name, and casts element 0 of the returned array to its own result type. The
' SoapDocumentMethod attribute on each function gives its SOAPAction and its request and response
' namespaces. ListPreSales and GetPreSalesBooking also copy element 1 of the reply back into a
' ByRef argument. Most calls identify the till by company code, location and terminal number,
' while some stock-taker calls use a token string instead.
Imports System.Web.Services.Protocols
Imports SoapApis.EposDataImport

Namespace SoapApis

    ''' <summary>
    ''' Client of the sales-posting (EposDataImport) web service: sales, journal, report and command
    ''' files, time and attendance, pre-sales bookings, stock taking and receipts. Url is set by the
    ''' caller; the service itself is an outside server.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="EposDataImportSoap", [Namespace]:=cEposDataImportSoapRequests.NS)>
    Public Class cEposDataImportSoapRequests
        Inherits cSoapApiClient

        ''' <summary>
        ''' This value is the SOAPAction prefix, the request and response XML namespace of every
        ''' method below, and the binding namespace on the class. Each SOAPAction is built by plain
        ''' concatenation, such as NS &amp; "ServiceTest", so NS must match the service's namespace
        ''' exactly, trailing slash included.
        ''' </summary>
        Public Const NS As String = "http://eposdataimport.example/"

        ''' <summary>
        ''' The SOAPAction here is NS followed by StockTaker_SendProductUpdates. The string passed
        ''' to Invoke below must equal this VB method's own name, because Invoke finds the parameter
        ''' list and result type to serialize by that name.
        ''' </summary>
        <SoapDocumentMethod(NS & "StockTaker_SendProductUpdates", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_SendProductUpdates(ByVal szTokenID As String, ByVal arrUpdates() As cProductUpdateRec) As cStockTaker_SendProductUpdatesResult
            ' The token replaces company code, location and credentials for this call. arrUpdates
            ' is serialized as a list of cProductUpdateRec elements, and only the return value at
            ' index 0 of the reply is read.
            Return CType(Me.Invoke("StockTaker_SendProductUpdates", New Object() {szTokenID, arrUpdates})(0), cStockTaker_SendProductUpdatesResult)
        End Function

        ''' <summary>
        ''' This getter and the other "2" getters below share one result type,
        ''' cStockTaker_GetStockDataResult. The method that was called is therefore the only thing
        ''' telling the caller which kind of stock data the result holds.
        ''' </summary>
        <SoapDocumentMethod(NS & "StockTaker_GetProducts2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetProducts2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal szUserName As String, ByVal szPassword As String) As cStockTaker_GetStockDataResult
            ' The timestamp goes as six separate integers in day, month, year, hour, minute,
            ' second order. The object array must keep the exact order of the VB parameters,
            ' because values are matched to parameters by position.
            Return CType(Me.Invoke("StockTaker_GetProducts2", New Object() {szCompanyCode, szLocation, lDeviceID, iDay, iMonth, iYear, iHour, iMin, iSec, szUserName, szPassword})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetSuppliers2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetSuppliers2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal szUserName As String, ByVal szPassword As String) As cStockTaker_GetStockDataResult
            ' The arguments and result type are identical to StockTaker_GetProducts2, and only the
            ' operation name differs. A wrong name string would still compile and would fetch
            ' another kind of data into the same result type.
            Return CType(Me.Invoke("StockTaker_GetSuppliers2", New Object() {szCompanyCode, szLocation, lDeviceID, iDay, iMonth, iYear, iHour, iMin, iSec, szUserName, szPassword})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetRecipies2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetRecipies2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal szUserName As String, ByVal szPassword As String) As cStockTaker_GetStockDataResult
            ' The operation name is sent exactly as spelled here, in both the SOAPAction and the
            ' request element. It must stay identical to the name the server exposes.
            Return CType(Me.Invoke("StockTaker_GetRecipies2", New Object() {szCompanyCode, szLocation, lDeviceID, iDay, iMonth, iYear, iHour, iMin, iSec, szUserName, szPassword})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetLocations2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetLocations2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal szIP As String, ByVal szTillDesc As String) As cStockTaker_GetStockDataResult
            ' Unlike the other "2" getters, this one takes no timestamp. Instead it adds szIP and
            ' szTillDesc, the same pair StockTaker_Logon sends.
            Return CType(Me.Invoke("StockTaker_GetLocations2", New Object() {szCompanyCode, szLocation, lDeviceID, szUserName, szPassword, szIP, szTillDesc})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetUnits2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetUnits2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal szUserName As String, ByVal szPassword As String) As cStockTaker_GetStockDataResult
            ' VB Integer parameters such as lDeviceID are serialized as 32-bit XML integers, and
            ' Long parameters as 64-bit ones. Changing a parameter's VB type changes the schema
            ' type the server receives.
            Return CType(Me.Invoke("StockTaker_GetUnits2", New Object() {szCompanyCode, szLocation, lDeviceID, szUserName, szPassword})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetOrders", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetOrders(ByVal szTokenID As String, ByVal szOrderType As String, ByVal szLocation As String, ByVal szSupplier As String, ByVal lLastID As Long, ByVal lRecords As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer) As cStockTaker_GetOrdersResult
            ' Orders are filtered by order type, location and supplier plus a timestamp. lLastID
            ' and lRecords go to the server as 64-bit values exactly as given, with no range check
            ' here.
            Return CType(Me.Invoke("StockTaker_GetOrders", New Object() {szTokenID, szOrderType, szLocation, szSupplier, lLastID, lRecords, iDay, iMonth, iYear, iHour, iMin, iSec})(0), cStockTaker_GetOrdersResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetOrder", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetOrder(ByVal szTokenID As String, ByVal szOrderType As String, ByVal szLocation As String, ByVal szSupplier As String, ByVal szNoteNumber As String) As cStockTaker_GetOrderResult
            ' Fetches one order by szNoteNumber, within the same order type, location and supplier
            ' filter that StockTaker_GetOrders takes.
            Return CType(Me.Invoke("StockTaker_GetOrder", New Object() {szTokenID, szOrderType, szLocation, szSupplier, szNoteNumber})(0), cStockTaker_GetOrderResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetNextNo", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetNextNo(ByVal szTokenID As String, ByVal szLocation As String, ByVal eOrderType As eStockTakerFileType) As cStockTakerNextNoResult
            ' eOrderType is an enum, which the XML serializer writes by member name rather than by
            ' number by default. Renaming a member of eStockTakerFileType therefore changes what
            ' the server receives.
            Return CType(Me.Invoke("StockTaker_GetNextNo", New Object() {szTokenID, szLocation, eOrderType})(0), cStockTakerNextNoResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetCategories2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetCategories2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal szUserName As String, ByVal szPassword As String) As cStockTaker_GetStockDataResult
            Return CType(Me.Invoke("StockTaker_GetCategories2", New Object() {szCompanyCode, szLocation, lDeviceID, szUserName, szPassword})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetTaxRates2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetTaxRates2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal szUserName As String, ByVal szPassword As String) As cStockTaker_GetStockDataResult
            Return CType(Me.Invoke("StockTaker_GetTaxRates2", New Object() {szCompanyCode, szLocation, lDeviceID, szUserName, szPassword})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetSubCategories2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetSubCategories2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lDeviceID As Integer, ByVal szUserName As String, ByVal szPassword As String) As cStockTaker_GetStockDataResult
            Return CType(Me.Invoke("StockTaker_GetSubCategories2", New Object() {szCompanyCode, szLocation, lDeviceID, szUserName, szPassword})(0), cStockTaker_GetStockDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_Logoff", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_Logoff(ByVal szTokenID As String) As Boolean
            ' CType to Boolean turns a Nothing reply element into False. A missing value therefore
            ' reads the same as a logoff the server refused.
            Return CType(Me.Invoke("StockTaker_Logoff", New Object() {szTokenID})(0), Boolean)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_Logon", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_Logon(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal eAppType As eApplicationType, ByVal szVersion As String, ByVal szIP As String, ByVal szTillDesc As String) As cStockTakerLogonResult
            ' The returned cStockTakerLogonResult is passed back as-is; this method adds no check
            ' of its own, so the caller must inspect it. eAppType is sent by enum member name,
            ' like eOrderType above.
            Return CType(Me.Invoke("StockTaker_Logon", New Object() {szCompanyCode, szLocation, iTerminalNo, eAppType, szVersion, szIP, szTillDesc})(0), cStockTakerLogonResult)
        End Function

        <SoapDocumentMethod(NS & "ResendSalesV2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ResendSalesV2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal szComputerID As String, ByVal iCompressType As Integer, ByVal eType As eResendDataType, ByVal iBlockNo As Integer, ByVal lBytesSent As Long, ByVal lTotalFileSize As Long) As eNumReturnStatus
            ' Sends one block of data together with iBlockNo, lBytesSent and lTotalFileSize.
            ' Nothing here derives lDataLen from arrBuff.Length or relates the block number to the
            ' byte counts, so the caller must keep all of them consistent.
            Return CType(Me.Invoke("ResendSalesV2", New Object() {szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, arrBuff, lDataLen, szComputerID, iCompressType, eType, iBlockNo, lBytesSent, lTotalFileSize})(0), eNumReturnStatus)
        End Function

        ''' <summary>
        ''' Parameter names become the element names in the request. iCompresseType, like
        ''' iThisTerminlaNo and m_szKey further down, must stay spelled as it is for the server to
        ''' bind it.
        ''' </summary>
        <SoapDocumentMethod(NS & "ReceivePosLinkJournalv3", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ReceivePosLinkJournalv3(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal bDeleteFirst As Boolean, ByVal szComputerID As String, ByVal iThisTerminalNo As Integer, ByVal iCompresseType As Integer) As eNumReturnStatus
            ' The journal bytes, bDeleteFirst and the compression type are forwarded untouched.
            ' The reply is cast straight to eNumReturnStatus, so any status handling belongs to
            ' the caller.
            Return CType(Me.Invoke("ReceivePosLinkJournalv3", New Object() {szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, bDeleteFirst, szComputerID, iThisTerminalNo, iCompresseType})(0), eNumReturnStatus)
        End Function

        <SoapDocumentMethod(NS & "ReceivePosLinkTransaction", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ReceivePosLinkTransaction(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szInstanceID As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal szComputerID As String, ByVal iThisTerminalNo As Integer, ByVal iCompressType As Integer) As eNumReturnStatus
            ' szInstanceID sits between the terminal number and the date. The object array mirrors
            ' that position, and it has to keep doing so if the parameter list changes.
            Return CType(Me.Invoke("ReceivePosLinkTransaction", New Object() {szCompanyCode, szLocation, iTerminalNo, szInstanceID, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, szComputerID, iThisTerminalNo, iCompressType})(0), eNumReturnStatus)
        End Function

        <SoapDocumentMethod(NS & "GetTAListV2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetTAListV2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal bOnlyReturnNotClockedOff As Boolean) As cGetTARecordsResult
            ' The date is day-first, and bOnlyReturnNotClockedOff is sent as an XML boolean that
            ' narrows the list on the server.
            Return CType(Me.Invoke("GetTAListV2", New Object() {szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, bOnlyReturnNotClockedOff})(0), cGetTARecordsResult)
        End Function

        <SoapDocumentMethod(NS & "ServiceTest", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ServiceTest(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szWebUser As String, ByVal szWebPass As String, ByVal szComputerID As String) As cServiceTestResult
            ' The credentials here are named szWebUser and szWebPass rather than szUserName and
            ' szPassword. Because names become element names, that difference is what the server
            ' sees.
            Return CType(Me.Invoke("ServiceTest", New Object() {szCompanyCode, szLocation, iTerminalNo, szWebUser, szWebPass, szComputerID})(0), cServiceTestResult)
        End Function

        <SoapDocumentMethod(NS & "AuthTill", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function AuthTill(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szComputerID As String, ByVal szUserName As String, ByVal szPassword As String) As cAuthTillResult
            ' The reply is a structured cAuthTillResult rather than a status enum, so callers read
            ' the outcome from its fields.
            Return CType(Me.Invoke("AuthTill", New Object() {szCompanyCode, szLocation, iTerminalNo, szComputerID, szUserName, szPassword})(0), cAuthTillResult)
        End Function

        ''' <summary>
        ''' objResult is ByRef. Its current value is sent in the request and is then overwritten
        ''' with the server's value.
        ''' </summary>
        <SoapDocumentMethod(NS & "ListPreSales", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ListPreSales(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal dtDate As Date, ByRef objResult As cPreSalesBookingResult, ByVal bOpenOnly As Boolean, ByVal szFilterRef As String, ByVal szUserName As String, ByVal szPassword As String) As cPreSalesHeader()
            ' Invoke returns the return value at index 0 and the ByRef parameters after it, in
            ' parameter order. objResult is the only ByRef parameter, so it comes back at index 1.
            Dim results() As Object = Me.Invoke("ListPreSales", New Object() {szCompanyCode, szLocation, iEcrNo, dtDate, objResult, bOpenOnly, szFilterRef, szUserName, szPassword})
            ' objResult is assigned before returning, so the caller receives the server's booking
            ' result even when the header array is Nothing. The caller's original objResult object
            ' is discarded.
            objResult = CType(results(1), cPreSalesBookingResult)
            ' CType passes a Nothing element through unchanged, so callers should test the
            ' returned array for Nothing before indexing it.
            Return CType(results(0), cPreSalesHeader())
        End Function

        <SoapDocumentMethod(NS & "GetNutrition", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetNutrition(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal lPluNo As Long) As cGetNutritionResult
            ' lPluNo is sent as a 64-bit value, and the reply is returned without inspection.
            Return CType(Me.Invoke("GetNutrition", New Object() {szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, lPluNo})(0), cGetNutritionResult)
        End Function

        <SoapDocumentMethod(NS & "AddMediaVoucher", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function AddMediaVoucher(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lMediaNo As Long, ByVal szVoucherCode As String, ByVal dValue As Double, ByVal bOnceOnly As Boolean) As cAddMediaVoucherResult
            ' The voucher date is day-first and the amount dValue is a Double. bOnceOnly travels
            ' as an XML boolean next to the voucher code.
            Return CType(Me.Invoke("AddMediaVoucher", New Object() {szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, iDay, iMonth, iYear, lMediaNo, szVoucherCode, dValue, bOnceOnly})(0), cAddMediaVoucherResult)
        End Function

        <SoapDocumentMethod(NS & "RollBackMediaVoucher", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function RollBackMediaVoucher(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal lID As Long) As cAddMediaVoucherResult
            ' Reverses a voucher identified by lID. It returns cAddMediaVoucherResult, the same
            ' type AddMediaVoucher returns, so one handler can read both replies.
            Return CType(Me.Invoke("RollBackMediaVoucher", New Object() {szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, lID})(0), cAddMediaVoucherResult)
        End Function

        <SoapDocumentMethod(NS & "RemovePaidInPaidOut", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function RemovePaidInPaidOut(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal lID As Long, ByVal szUserName As String, ByVal szPassword As String, ByVal eType As eNumPosLinkCommands) As cRemovePaidInPaidOutResult
            ' eType is typed as eNumPosLinkCommands and is sent by member name. That value,
            ' together with lID, is what the server gets to identify the record to remove.
            Return CType(Me.Invoke("RemovePaidInPaidOut", New Object() {szCompanyCode, szLocation, iEcrNo, lID, szUserName, szPassword, eType})(0), cRemovePaidInPaidOutResult)
        End Function

        <SoapDocumentMethod(NS & "GetCurrencyRates", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetCurrencyRates(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal szSourceCurrency As String, ByVal szCurrCode As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal bForceUpdate As Boolean) As cGetCurrencyRatesResult
            ' The currency pair is szSourceCurrency and szCurrCode. The date is day-first, and
            ' bForceUpdate is forwarded as given.
            Return CType(Me.Invoke("GetCurrencyRates", New Object() {szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, szSourceCurrency, szCurrCode, iDay, iMonth, iYear, bForceUpdate})(0), cGetCurrencyRatesResult)
        End Function

        <SoapDocumentMethod(NS & "GetReceiptsList", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetReceiptsList(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szDateFrom As String, ByVal szDateTo As String, ByVal szTimeFrom As String, ByVal szTimeTo As String, ByVal lTerminalNo As Long, ByVal lClerkNo As Long, ByVal lTrackType As Long, ByVal lTrackOffset As Long, ByVal lMediaNo As Long, ByVal bAdjustedOnly As Boolean, ByVal lStartID As Long, ByVal lMaxRecords As Long, ByVal szCulture As String, ByVal szUserName As String, ByVal szPassword As String) As cGetReceiptsListResult
            ' Dates and times go as strings rather than integers, so their format is whatever the
            ' server parses, with szCulture sent alongside. The calling till (iTerminalNo) and the
            ' terminal filter (lTerminalNo) are separate parameters.
            Return CType(Me.Invoke("GetReceiptsList", New Object() {szCompanyCode, szLocation, iTerminalNo, szDateFrom, szDateTo, szTimeFrom, szTimeTo, lTerminalNo, lClerkNo, lTrackType, lTrackOffset, lMediaNo, bAdjustedOnly, lStartID, lMaxRecords, szCulture, szUserName, szPassword})(0), cGetReceiptsListResult)
        End Function

        <SoapDocumentMethod(NS & "GetTransactionList", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetTransactionList(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal eQueryType As eTransactionQuery, ByVal szQueryVal As String, ByVal lStartID As Long, ByVal lMaxRecords As Long, ByVal bThisLocationOnly As Boolean, ByVal szUserName As String, ByVal szPassword As String) As cGetReceiptsListResult
            ' Returns the same cGetReceiptsListResult as GetReceiptsList. The filter is an
            ' eTransactionQuery kind plus a single szQueryVal string instead of separate fields,
            ' so numeric values must be formatted by the caller.
            Return CType(Me.Invoke("GetTransactionList", New Object() {szCompanyCode, szLocation, iTerminalNo, eQueryType, szQueryVal, lStartID, lMaxRecords, bThisLocationOnly, szUserName, szPassword})(0), cGetReceiptsListResult)
        End Function

        <SoapDocumentMethod(NS & "GetReceipt", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetReceipt(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lTransID As Long, ByVal szUserName As String, ByVal szPassword As String) As cGetReceiptResult
            ' Fetches one receipt by its 64-bit lTransID, using the same credential pair as the
            ' list calls.
            Return CType(Me.Invoke("GetReceipt", New Object() {szCompanyCode, szLocation, iTerminalNo, lTransID, szUserName, szPassword})(0), cGetReceiptResult)
        End Function

        <SoapDocumentMethod(NS & "GetInstalledFonts", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetInstalledFonts(ByVal szKey As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As cGetInstalledFontsResult
            ' Here and in AddFont, szKey comes first, ahead of the company code, unlike most
            ' methods in this class.
            Return CType(Me.Invoke("GetInstalledFonts", New Object() {szKey, szCompanyCode, szLocation, iTerminalNo})(0), cGetInstalledFontsResult)
        End Function

        <SoapDocumentMethod(NS & "ExportFourthLocation", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ExportFourthLocation(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal iYear As Integer, ByVal iMonth As Integer, ByVal iDay As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal bExportWastage As Boolean) As cFourthExportResult
            ' The date is taken year first, then month, then day, the reverse of most methods
            ' here. Passing day-first values by position would put the day into iYear.
            Return CType(Me.Invoke("ExportFourthLocation", New Object() {szCompanyCode, szLocation, iEcrNo, iYear, iMonth, iDay, szUserName, szPassword, bExportWastage})(0), cFourthExportResult)
        End Function

        <SoapDocumentMethod(NS & "GetPreSalesHeader", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetPreSalesHeader(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szBookingRef As String, ByVal szUserName As String, ByVal szPassword As String) As cGetPreSalesHeaderResult
            ' Looks up a single booking header by szBookingRef. The reply is a result wrapper, not
            ' the bare cPreSalesHeader that ListPreSales returns.
            Return CType(Me.Invoke("GetPreSalesHeader", New Object() {szCompanyCode, szLocation, iEcrNo, szBookingRef, szUserName, szPassword})(0), cGetPreSalesHeaderResult)
        End Function

        <SoapDocumentMethod(NS & "GetPreSalesBooking", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetPreSalesBooking(ByVal szCompanyCode As String, ByVal szBookingRef As String, ByVal bFinalize As Boolean, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lClerkID As Long, ByRef objResult As cPreSalesBookingResult, ByVal szUserName As String, ByVal szPassword As String) As cPreSalesDetail()
            ' objResult is ByRef, as in ListPreSales. It is sent with bFinalize and lClerkID, and
            ' it is read back from the reply below.
            Dim results() As Object = Me.Invoke("GetPreSalesBooking", New Object() {szCompanyCode, szBookingRef, bFinalize, szLocation, iTerminalNo, lClerkID, objResult, szUserName, szPassword})
            ' The server's booking result at index 1 replaces objResult before the detail lines at
            ' index 0 are returned. As before, the returned array may be Nothing.
            objResult = CType(results(1), cPreSalesBookingResult)
            Return CType(results(0), cPreSalesDetail())
        End Function

        <SoapDocumentMethod(NS & "UpdatePreSalesBooking", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function UpdatePreSalesBooking(ByVal szCompanyCode As String, ByVal objPreSalesHeader As cPreSalesHeader, ByVal arrPreSalesDetails() As cPreSalesDetail, ByVal dTotalUseValue As Double, ByVal szUserName As String, ByVal szPassword As String) As cPreSalesBookingResult
            ' Sends the header, its detail lines and dTotalUseValue in one request. Nothing here
            ' checks that the details belong to that header, so the caller keeps them matched to
            ' one booking.
            Return CType(Me.Invoke("UpdatePreSalesBooking", New Object() {szCompanyCode, objPreSalesHeader, arrPreSalesDetails, dTotalUseValue, szUserName, szPassword})(0), cPreSalesBookingResult)
        End Function

        <SoapDocumentMethod(NS & "GetPluStockLevels", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetPluStockLevels(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szWebUserName As String, ByVal szWebPassword As String, ByVal lPluNo As Long) As cGetPluStockLevelsResult
            ' The credentials are named szWebUserName and szWebPassword here, and those names are
            ' the element names the server receives.
            Return CType(Me.Invoke("GetPluStockLevels", New Object() {szCompanyCode, szLocation, iTerminalNo, szWebUserName, szWebPassword, lPluNo})(0), cGetPluStockLevelsResult)
        End Function

        <SoapDocumentMethod(NS & "CheckCompany", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function CheckCompany(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal szComputerID As String) As cCheckCompanyResult
            ' The terminal number is named iTillNo in this method and travels under that element
            ' name.
            Return CType(Me.Invoke("CheckCompany", New Object() {szCompanyCode, szLocation, iTillNo, szComputerID})(0), cCheckCompanyResult)
        End Function

        <SoapDocumentMethod(NS & "ReceivePosLinkFilev2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ReceivePosLinkFilev2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal bDeleteFirst As Boolean, ByVal lSessionNo As Long, ByVal szComputerID As String, ByVal iThisTerminlaNo As Integer, ByVal iCompressType As Integer) As eNumReturnStatus
            ' lSessionNo is a 64-bit Long here, whereas ReceivePosLinkCommandFile takes an Integer
            ' iSessionNo. Each call must be given a value that fits its own type.
            Return CType(Me.Invoke("ReceivePosLinkFilev2", New Object() {szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, bDeleteFirst, lSessionNo, szComputerID, iThisTerminlaNo, iCompressType})(0), eNumReturnStatus)
        End Function

        <SoapDocumentMethod(NS & "SendBillTransaction", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function SendBillTransaction(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal iCompressType As Integer) As cSendBillTransactionResult
            ' Sends bill bytes with lDataLen and iCompressType passed through untouched. It
            ' returns a structured result rather than an eNumReturnStatus.
            Return CType(Me.Invoke("SendBillTransaction", New Object() {szCompanyCode, szLocation, iTerminalNo, arrBuff, lDataLen, iCompressType})(0), cSendBillTransactionResult)
        End Function

        <SoapDocumentMethod(NS & "GetCustomerFeedBackID", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetCustomerFeedBackID(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As cGetCustomerFeedBackIDResult
            ' Only the till and a day-first date are sent. The identifier comes back inside
            ' cGetCustomerFeedBackIDResult.
            Return CType(Me.Invoke("GetCustomerFeedBackID", New Object() {szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear})(0), cGetCustomerFeedBackIDResult)
        End Function

        <SoapDocumentMethod(NS & "ReceivePosLinkReport", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ReceivePosLinkReport(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal szComputerID As String, ByVal iThisTerminlaNo As Integer, ByVal iCompressType As Integer) As eNumReturnStatus
            ' Same shape as the journal upload but without bDeleteFirst. The result is again a
            ' bare eNumReturnStatus.
            Return CType(Me.Invoke("ReceivePosLinkReport", New Object() {szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, szComputerID, iThisTerminlaNo, iCompressType})(0), eNumReturnStatus)
        End Function

        <SoapDocumentMethod(NS & "ReceiveClerkFingerPrint", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ReceiveClerkFingerPrint(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal bDeleteFirst As Boolean, ByVal szComputerID As String, ByVal iThisTerminalNo As Integer) As eNumReturnStatus
            ' Unlike the other file uploads, this one carries no date fields, only the file name,
            ' bytes, length and bDeleteFirst.
            Return CType(Me.Invoke("ReceiveClerkFingerPrint", New Object() {szCompanyCode, szLocation, iTerminalNo, szFileName, arrBuff, lDataLen, bDeleteFirst, szComputerID, iThisTerminalNo})(0), eNumReturnStatus)
        End Function

        <SoapDocumentMethod(NS & "ReceivePosLinkCommandFile", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ReceivePosLinkCommandFile(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte, ByVal lDataLen As Long, ByVal szComputerID As String, ByVal iThisTerminlaNo As Integer, ByVal iSessionNo As Integer) As eNumReturnStatus
            ' This is the only file upload with an Integer session number and no compression type,
            ' so the command file bytes are forwarded as given.
            Return CType(Me.Invoke("ReceivePosLinkCommandFile", New Object() {szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, szComputerID, iThisTerminlaNo, iSessionNo})(0), eNumReturnStatus)
        End Function

        <SoapDocumentMethod(NS & "AddFont", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function AddFont(ByVal szKey As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szFontName As String, ByVal arrBytes() As Byte, ByVal bCompressed As Boolean) As cGetInstalledFontsResult
            ' Returns cGetInstalledFontsResult, the same type GetInstalledFonts returns.
            ' bCompressed tells the server how arrBytes is encoded; nothing here compresses or
            ' checks the bytes.
            Return CType(Me.Invoke("AddFont", New Object() {szKey, szCompanyCode, szLocation, iTerminalNo, szFontName, arrBytes, bCompressed})(0), cGetInstalledFontsResult)
        End Function

        <SoapDocumentMethod(NS & "SavePosLinkWastage", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function SavePosLinkWastage(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lWastageNo As Long, ByVal arrRecs() As cPosLinkWastageRow, ByVal iYear As Integer, ByVal iMonth As Integer, ByVal iDay As Integer, ByVal szComments As String, ByVal lClerkID As Long, ByVal szRequestGuid As String) As cPosLinkWastageResult
            ' The date is again year, month, day. szRequestGuid is a caller-supplied string
            ' forwarded untouched with the wastage rows and comments.
            Return CType(Me.Invoke("SavePosLinkWastage", New Object() {szCompanyCode, szLocation, iTerminalNo, lWastageNo, arrRecs, iYear, iMonth, iDay, szComments, lClerkID, szRequestGuid})(0), cPosLinkWastageResult)
        End Function

        <SoapDocumentMethod(NS & "TaLogOnLogOffV2", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function TaLogOnLogOffV2(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal lClerkID As Long, ByVal eMode As eTAMode, ByVal lJobCode As Long, ByVal szEmployeeID As String, ByVal dRate As Double, ByVal iYear As Integer, ByVal iMonth As Integer, ByVal iDay As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal bCheckRota As Boolean, ByVal iDay2 As Integer, ByVal iMonth2 As Integer, ByVal iYear2 As Integer) As cTimeAttendanceRec
            ' Carries two dates in opposite orders. The clock time goes as year, month, day, hour,
            ' minute, second, while the second date goes as iDay2, iMonth2, iYear2.
            Return CType(Me.Invoke("TaLogOnLogOffV2", New Object() {szCompanyCode, szLocation, lClerkID, eMode, lJobCode, szEmployeeID, dRate, iYear, iMonth, iDay, iHour, iMin, iSec, bCheckRota, iDay2, iMonth2, iYear2})(0), cTimeAttendanceRec)
        End Function

        <SoapDocumentMethod(NS & "TaBreakInOut", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function TaBreakInOut(ByVal m_szKey As String, ByVal lClerkID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal bStatusOnly As Boolean) As cTaBreakInOutResult
            ' m_szKey is a parameter despite its field-style prefix, and its name is what appears
            ' in the request. bStatusOnly travels with the day-first timestamp.
            Return CType(Me.Invoke("TaBreakInOut", New Object() {m_szKey, lClerkID, iDay, iMonth, iYear, iHour, iMin, iSec, bStatusOnly})(0), cTaBreakInOutResult)
        End Function

        <SoapDocumentMethod(NS & "TaBreakInOutOnOff", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function TaBreakInOutOnOff(ByVal m_szKey As String, ByVal lClerkID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal iDay2 As Integer, ByVal iMonth2 As Integer, ByVal iYear2 As Integer, ByVal iHour2 As Integer, ByVal iMin2 As Integer, ByVal iSec2 As Integer) As cTaBreakInOutResult
            ' Sends two full day-first timestamps as twelve integers after the key and clerk id.
            ' The second set uses the "2" suffixed parameters.
            Return CType(Me.Invoke("TaBreakInOutOnOff", New Object() {m_szKey, lClerkID, iDay, iMonth, iYear, iHour, iMin, iSec, iDay2, iMonth2, iYear2, iHour2, iMin2, iSec2})(0), cTaBreakInOutResult)
        End Function

        <SoapDocumentMethod(NS & "GetClerkDetails", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetClerkDetails(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal eClerkDatType As enumClerkDataType, ByVal szVal As String) As cGetClerkDetailsResult
            ' szVal is always a single string, whatever eClerkDatType selects, so the caller must
            ' format numeric values before calling.
            Return CType(Me.Invoke("GetClerkDetails", New Object() {szCompanyCode, szLocation, iTerminalNo, szUserName, szPassword, eClerkDatType, szVal})(0), cGetClerkDetailsResult)
        End Function

        <SoapDocumentMethod(NS & "ClockOffByID", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ClockOffByID(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lDatabaseID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer) As cClockOffByIDResult
            ' The timestamp stops at the minute: a day-first date plus hour and minute, with no
            ' seconds sent.
            Return CType(Me.Invoke("ClockOffByID", New Object() {szCompanyCode, szLocation, iTerminalNo, lDatabaseID, iDay, iMonth, iYear, iHour, iMin})(0), cClockOffByIDResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_GetData", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_GetData(ByVal szTokenID As String, ByVal lBlockNo As Long, ByVal bGetAll As Boolean) As cGetStockTakerDataResult
            ' lBlockNo is a Long here. The result type, cGetStockTakerDataResult, differs from the
            ' cStockTaker_GetStockDataResult that the "2" getters return.
            Return CType(Me.Invoke("StockTaker_GetData", New Object() {szTokenID, lBlockNo, bGetAll})(0), cGetStockTakerDataResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_SendStockCount", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_SendStockCount(ByVal szTokenID As String, ByVal objStockRec As cStockCountRec, ByVal iBlockNo As Integer) As cStockTaker_SendStockCountResult
            ' iBlockNo is an Integer here, while StockTaker_GetData takes a Long block number, so
            ' the two block counters are not the same type.
            Return CType(Me.Invoke("StockTaker_SendStockCount", New Object() {szTokenID, objStockRec, iBlockNo})(0), cStockTaker_SendStockCountResult)
        End Function

        <SoapDocumentMethod(NS & "StockTaker_SendOrder", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function StockTaker_SendOrder(ByVal szTokenID As String, ByVal objHeader As cOrderHeaderRec, ByVal arrDetails() As cOrderDetRec) As cStockTaker_SendOrderResult
            ' The order header and all its detail lines travel in one request, keyed by the token.
            Return CType(Me.Invoke("StockTaker_SendOrder", New Object() {szTokenID, objHeader, arrDetails})(0), cStockTaker_SendOrderResult)
        End Function

    End Class

End Namespace
