Imports Newtonsoft.Json.Linq

''' <summary>
''' The kiosks' order server (cGenericKiosk) on its interface's port: an order's price comes back as
''' JSON, its terminal id leaving this till's number alone; vouchers need the order they name. The
''' Acrelec kiosk's menu export reports each export's own result.
''' </summary>
<Collection("Till")>
Public Class KioskTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
    End Sub

    <Fact>
    Public Sub KioskOrderComesBackInJsonAndVouchersNeedTheOrderTheyName()
        Day.Seed(m_objTill)
        Dim iPort As Integer = StartKiosk()
        Try
            Dim iEcrNo As Integer = gblOptions.cThisECR.EcrNo
            Dim objCalc As JObject = Post(iPort, "ORDER/CALC", "{""deviceid"":""K1"",""isOpen"":true,""saleprops"":{""terminalid"":" & (iEcrNo + 6) &
                                          "},""transactionitems"":[{""linekey"":""L1"",""offset"":101,""quantity"":2,""useposprice"":true}]}")
            Assert.Equal(0, CInt(objCalc("Totals")("status")))
            ' 2 x Coffee at its price, 2.50 each.
            Assert.Equal(2.5, CDbl(objCalc("Order")("Items")(0)("Price")))
            Assert.Equal(5.0, CDbl(objCalc("Order")("Items")(0)("Value")))
            Assert.Equal(5.0, CDbl(objCalc("Order")("SaleTotal")))
            Assert.Equal(iEcrNo, gblOptions.cThisECR.EcrNo)

            Dim objVouchers As JObject = Post(iPort, "VOUCHERS", "{""id"":""9281"",""deviceid"":""K1"",""vouchers"":[{""linekey"":""V1"",""vouchertype"":1,""vouchercode"":""A1""}]}")
            Assert.Equal("Order Not Found", CStr(objVouchers("Result")("message")))
        Finally
            m_objTill.Engine.CloseGenericKiosk()
        End Try
    End Sub

    <Fact>
    Public Sub GetAnswersTheStoredOrder()
        Dim iPort As Integer = StartKiosk()
        Try
            Dim objSent As JToken = Post(iPort, "ORDER", "{""deviceid"":""K2"",""isOpen"":true,""transactionitems"":[{""linekey"":""L1"",""offset"":9281,""quantity"":1,""useposprice"":true}]}")("Order")
            Dim szQuery As String = "?orderid=" & CStr(objSent("OrderID")) & "&deviceid=K2"
            For Each objGot As JToken In {Fetch(iPort, "ORDER" & szQuery)("Order"), Fetch(iPort, "VOUCHERS" & szQuery)("Vouchers")}
                Assert.Equal(CStr(objSent("TransactionGUID")), CStr(objGot("TransactionGUID")))
                Assert.Equal(9281, CInt(objGot("Items")(0)("PluNo")))
            Next
            Assert.Equal("Order Not Found", CStr(Fetch(iPort, "ORDER?orderid=9282&deviceid=K2")("Result")("message")))
        Finally
            m_objTill.Engine.CloseGenericKiosk()
        End Try
    End Sub

    ''' <summary>
    ''' A menu export into a folder that can't be made fails; the next, into one that can, writes the menu and reports no error; one
    ''' there while the products table can't be opened fails and leaves that menu as it was.
    ''' </summary>
    <Fact>
    Public Sub AMenuExportAfterAFailedOneReportsItsOwnResult()
        Day.Seed(m_objTill)
        Dim szBlocker As String = m_objTill.AppPath & "AcrelecBlocker"
        Dim szFolder As String = m_objTill.AppPath & "AcrelecMenu" & Path.DirectorySeparatorChar
        File.WriteAllText(szBlocker, String.Empty)
        Dim objKiosk As New cAcrelecKiosk With {.AppPath = m_objTill.AppPath, .ExportFolder = szBlocker & Path.DirectorySeparatorChar & "Menu"}
        Try
            Dim objResult As cAcrelecKiosk.cExportMenuResult = objKiosk.ExportMenu(False, Date.Today)
            Assert.True(objResult.m_bError)
            Assert.StartsWith("Failed To Open File: ", objResult.m_szError)

            objKiosk.ExportFolder = szFolder
            objResult = objKiosk.ExportMenu(False, Date.Today)
            Assert.False(objResult.m_bError, objResult.m_szError)
            Dim szMenu As String = File.ReadAllText(szFolder & "AcrelecData.xml")
            Assert.Contains("<Products>", szMenu)

            Assert.True(New cRecordset().Execute("ALTER TABLE PLUS RENAME TO PLUSAway"))
            Try
                Assert.StartsWith("Failed To Open PLU File: ", objKiosk.ExportMenu(False, Date.Today).m_szError)
            Finally
                Assert.True(New cRecordset().Execute("ALTER TABLE PLUSAway RENAME TO PLUS"))
            End Try
            Assert.Equal(szMenu, File.ReadAllText(szFolder & "AcrelecData.xml"))
        Finally
            File.Delete(szBlocker)
            If Directory.Exists(szFolder) Then Directory.Delete(szFolder, True)
        End Try
    End Sub

    ''' <summary>The kiosk clerk, a PLU and the kiosk interface on a free port (written once); the server started on it.</summary>
    Private Function StartKiosk() As Integer
        If s_iPort = 0 Then
            Dim objFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            objFree.Start()
            s_iPort = CType(objFree.LocalEndpoint, Net.IPEndPoint).Port
            objFree.Stop()
            Row(New cClerk, "ClerkID", 999999998, "Description", "Kiosk")
            Row(New cPlu, "PLUNo", 9281, "Description", "Soup")
            Row(New cInterfaces, "InterfaceType", CInt(cInterfaces.eInterfaceType.eGenericKiosk), "Combo2", s_iPort)
        End If
        m_objTill.Engine.InitGenericKiosk()
        Return s_iPort
    End Function
    Private Shared s_iPort As Integer

    ''' <summary>The reply to a kiosk's GET, read as JSON.</summary>
    Private Shared Function Fetch(ByVal iPort As Integer, ByVal szPathAndQuery As String) As JObject
        Using objClient As New Net.WebClient With {.Proxy = Nothing}
            Return JObject.Parse(objClient.DownloadString("http://127.0.0.1:" & iPort & "/" & szPathAndQuery))
        End Using
    End Function

    ''' <summary>The reply to a kiosk's POST, read as JSON.</summary>
    Private Shared Function Post(ByVal iPort As Integer, ByVal szPath As String, ByVal szBody As String) As JObject
        Using objClient As New Net.WebClient With {.Proxy = Nothing}
            Return JObject.Parse(objClient.UploadString("http://127.0.0.1:" & iPort & "/" & szPath, "POST", szBody))
        End Using
    End Function

    ''' <summary>A row written as a program screen writes one; the table's cache is dropped.</summary>
    Private Shared Sub Row(ByVal objRs As cRecordset, ParamArray arrPairs() As Object)
        objRs.AddNew()
        For i As Integer = 0 To arrPairs.Length - 1 Step 2
            objRs.SetFields(CStr(arrPairs(i)), arrPairs(i + 1))
        Next
        Assert.True(objRs.Update())
        objRs.Close()
        objRs.RemoveCacheRec(Nothing)
    End Sub
End Class
