Imports System.Web.Services.Protocols

''' <summary>Exchange rates between the till's base currency and another, as the sales posting service gives them.</summary>
Public Class cCurrencyConverter

    ' Rates dated by the source's clock are given in local time.
    Public Property AdjustToLocalTime As Boolean

    ''' <summary>
    ''' Today's rate of szTargetCode in szBaseCode for the company, from the sales posting service's
    ''' GetCurrencyRates (bForceUpdate: a fresh rate, not the one it last kept); GotData is False when
    ''' no rate came (no service set, or no answer).
    ''' </summary>
    Public Function GetCurrencyData(ByVal szAppPath As String, ByVal szBaseCode As String, ByVal szTargetCode As String, ByVal szCompanyCode As String,
                                    ByVal bForceUpdate As Boolean) As cCurrencyData
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim objRet As New cCurrencyData With {.BaseCode = szBaseCode, .TargetCode = szTargetCode}
        If objOptions.SalesPostingServiceURL.Length = 0 Then Return objRet
        Dim objEcr As cECRRec = Nothing
        Call New cTerminalConfig().LoadEcrRec(szAppPath, objEcr)
        Try
            Using objService As New cRatesService With {.Url = objOptions.SalesPostingServiceURL & "/EposDataImport.asmx"}
                Dim objData As cCurrencyData = objService.GetCurrencyRates(szCompanyCode, objOptions.LocationCode, If(objEcr Is Nothing, 0, objEcr.EcrNo),
                                                                          objOptions.WebServiceUserName, objOptions.WebServicePassword, szBaseCode, szTargetCode,
                                                                          Date.Today.Day, Date.Today.Month, Date.Today.Year, bForceUpdate)
                If objData IsNot Nothing Then
                    objRet = objData
                    objRet.GotData = True
                    If AdjustToLocalTime Then objRet.TradeDate = objRet.TradeDate.ToLocalTime
                End If
            End Using
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.Communications, "GetCurrencyData " & szBaseCode & " " & szTargetCode & ": " & ex.Message)
        End Try
        Return objRet
    End Function

    ' The sales posting (EposDataImport) service's currency rates call; its answer is the rate's record.
    <System.Web.Services.WebServiceBinding(Name:="EposDataImportSoap", [Namespace]:=cRatesService.NS)>
    Private Class cRatesService
        Inherits SoapHttpClientProtocol

        Public Const NS As String = "http://eposdataimport.example/"

        <SoapDocumentMethod(NS & "GetCurrencyRates", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetCurrencyRates(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szUserName As String, ByVal szPassword As String,
                                         ByVal szSourceCurrency As String, ByVal szCurrCode As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer,
                                         ByVal bForceUpdate As Boolean) As cCurrencyData
            Return CType(Invoke("GetCurrencyRates", New Object() {szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, szSourceCurrency, szCurrCode, iDay, iMonth, iYear, bForceUpdate})(0), cCurrencyData)
        End Function

    End Class

End Class
