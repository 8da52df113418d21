''' <summary>The start: a new database, the tables checked, the sales screen; no start without a licence.</summary>
<Collection("Till")>
Public Class StartTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
    End Sub

    <Fact>
    Public Sub NewDatabaseHasEveryTableAndTheTillStarts()
        Dim arrTables As ArrayList = New cRecordset().GetTablesList()
        For Each objType As Type In gblOptions.arrDataBaseTypes
            Dim objTable As cRecordset = CType(Activator.CreateInstance(objType), cRecordset)
            If objTable.TableName.Length > 0 Then Assert.Contains(objTable.TableName, arrTables.Cast(Of String)(), StringComparer.OrdinalIgnoreCase)
            objTable.Close()
        Next
        ' CheckAllTables writes the version it checked the tables for only once every table passed.
        Assert.Equal(gblOptions.szVersionString, File.ReadAllLines(cRecordset.LastVerisonFile(m_objTill.AppPath))(0))
        Assert.True(cGlobalOptions.OptionsInitalized)
        Assert.NotNull(gblOptions.cThisECR)
        Assert.NotNull(m_objTill.Engine)
    End Sub

    <Fact>
    Public Sub MissingOrUnsignedLicenceFileIsNotValid()
        Dim szUnsigned As String = m_objTill.AppPath & "Unsigned.Lic"
        File.WriteAllText(szUnsigned, "LicenceNo=1" & vbCrLf & "Product=1" & vbCrLf)
        Dim objLicence As New cLicenceInfo(m_objTill.AppPath, m_objTill.AppPath & "Licence.Lic", cLicenceInfo.eProduct.ePosLinkComms)
        Dim objMissing As cLicenceInfo.cPopulateMembersResult = objLicence.PopulateMembers(m_objTill.AppPath & "Licence.Lic")
        Assert.True(objMissing.m_bFileCorrupt)
        Assert.False(objMissing.m_bOK)
        Dim objUnsigned As cLicenceInfo.cPopulateMembersResult = objLicence.PopulateMembers(szUnsigned)
        Assert.False(objUnsigned.m_bFileCorrupt)
        Assert.False(objUnsigned.m_bOK)
    End Sub

    ''' <summary>
    ''' The -CONFIG switch, as StartAfterLicence runs it (InitConfiguration on the form's thread): the screen shows this
    ''' terminal's number, description and printer, and a save with a new description (and the till model a save asks for)
    ''' keeps the rest of the row.
    ''' </summary>
    <Fact>
    Public Sub ConfigSwitchShowsThisTerminalAndKeepsItsRow()
        Day.Seed(m_objTill)
        ' The save rewrites the terminal's row and its IRC row: both tables are kept as they were, to be given back.
        Assert.True(New cRecordset().Execute("CREATE TABLE TerminalConfigBefore AS SELECT * FROM TerminalConfig; CREATE TABLE IRCBefore AS SELECT * FROM IRC"))
        Dim objBefore As New cTerminalConfig
        Assert.True(objBefore.Find(String.Empty, True))
        Try
            Dim objInit As Reflection.MethodInfo = GetType(cEposEngine).GetMethod("InitConfiguration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            m_objTill.OnUi(Sub() objInit.Invoke(m_objTill.Engine, {True, False, gblOptions.objCurrentClerk, False}), 1000)
            Dim objConfig As frmConfig = m_objTill.Dialog(Of frmConfig)()
            Assert.Equal(objBefore.StringValue("EcrNo"), objConfig.Controls.Find("txtEcrNo", True)(0).Text)
            Assert.Equal("Till", objConfig.Controls.Find("txtDescription", True)(0).Text)
            Assert.Equal(1L, CLng(CType(objConfig.Controls.Find("comReceiptPrinter", True)(0), ComboBoxEx).SelectedItemData))
            m_objTill.OnUi(Sub()
                               objConfig.Controls.Find("txtDescription", True)(0).Text = "Bar Till"
                               CType(objConfig.Controls.Find("comTillModel", True)(0), ComboBoxEx).SelectedItemData = cECRRec.eTillModels.Aurora
                               objConfig.CloseDialog()
                           End Sub)
            Assert.True(m_objTill.Closed(objConfig))
            Dim objRow As New cTerminalConfig
            Assert.True(objRow.Find(String.Empty, True))
            Assert.Equal("Bar Till", objRow.StringValue("EcrDescription"))
            For Each szField As String In {"EcrNo", "ReceiptPrinter", "DefaultPriceLevel", "DefaultKeyboardLevel", "DefaultFunctionBarPage"}
                Assert.Equal(objBefore.LongValue(szField), objRow.LongValue(szField))
            Next
            Assert.Equal(objBefore.DateValue("BusinessDay"), objRow.DateValue("BusinessDay"))
            objRow.Close()
        Finally
            objBefore.Close()
            Assert.True(New cRecordset().Execute("DELETE FROM TerminalConfig; INSERT INTO TerminalConfig SELECT * FROM TerminalConfigBefore; DROP TABLE TerminalConfigBefore; " &
                                                 "DELETE FROM IRC; INSERT INTO IRC SELECT * FROM IRCBefore; DROP TABLE IRCBefore"))
            Call New cIRCFile().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The terminal's settings taken up as StartAfterLicence takes them up (OnAfterRestore, off the form's thread): with a
    ''' Bill Manager media saved on the terminal (iLink, 1 as the enum stands), the bill manager listens on the terminal's
    ''' port (so a bill is not lodged from the till) and the Release Lock button's time out is the one saved.
    ''' </summary>
    <Fact>
    Public Sub StartTakesUpTheTerminalsBillManager()
        Day.Seed(m_objTill)
        Assert.True(New cRecordset().Execute("CREATE TABLE TerminalConfigBefore AS SELECT * FROM TerminalConfig; " &
                                             "UPDATE TerminalConfig SET BillManagerMediaNo = 1, BillManagerEFTSystem = 1, BillManagerPortNo = 29001, BilManagerEFTBillReleaseTimeout = 45"))
        Try
            ' The company code in the options accepted as a global flags edit accepts it (a test before may have changed it),
            ' so the take-up asks nothing about it.
            m_objTill.Engine.CheckCompanyCodeChanged(True)
            Dim objTakeUp As Reflection.MethodInfo = GetType(cEposEngine).GetMethod("OnAfterRestore", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            objTakeUp.Invoke(m_objTill.Engine, {m_objTill.Form, String.Empty, gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk, Nothing})
            Assert.Equal(45, gblOptions.cThisECR.BilManagerEFTBillReleaseTimeout)
            Using objClient As New Net.Sockets.TcpClient
                objClient.Connect(Net.IPAddress.Loopback, 29001)
            End Using
            Day.SignedOn(m_objTill)
            Dim objLodge As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eBillPayments)}
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objLodge, 3000))
            Assert.Equal("Function Not Allowed With PosLink Bill Manager", Day.Answer(m_objTill, "OK"))
        Finally
            m_objTill.Engine.StopBillManager()
            PutTerminalConfigBack(m_objTill)
        End Try
    End Sub

    ''' <summary>
    ''' A till started after its business day ended (yesterday's on its row): the take-up as StartAfterLicence runs it, while the
    ''' engine loads (until LoadComplete) and with the business date check due as a new engine holds it, leaves the check due, so
    ''' the inactive thread's check (each second) closes yesterday at once, before a clerk can ring a sale.
    ''' </summary>
    <Fact>
    Public Sub StartClosesAnEndedBusinessDayAtOnce()
        Day.Seed(m_objTill)
        m_objTill.Engine.CheckCompanyCodeChanged(True)
        Const NONPUBLIC As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim objLastCheck As Reflection.FieldInfo = GetType(cEposEngine).GetField("m_dtLastCheckBusDate_Thread", NONPUBLIC)
        Assert.True(New cRecordset().Execute("CREATE TABLE TerminalConfigBefore AS SELECT * FROM TerminalConfig"))
        Try
            ' The start is played just after one of the inactive thread's checks (a second apart), the thread starting after it.
            Dim dtLastCheck As Date = CDate(objLastCheck.GetValue(m_objTill.Engine))
            While CDate(objLastCheck.GetValue(m_objTill.Engine)) = dtLastCheck
                Thread.Sleep(10)
            End While
            Day.BusinessDayYesterday(m_objTill)
            GetType(cEposEngine).GetField("m_bLoading", NONPUBLIC).SetValue(m_objTill.Engine, True)
            GetType(cEposEngine).GetField("m_objNextBusDateCheck", NONPUBLIC).SetValue(m_objTill.Engine, Date.Now)
            GetType(cEposEngine).GetMethod("OnAfterRestore", NONPUBLIC).Invoke(m_objTill.Engine, {m_objTill.Form, String.Empty, gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk, Nothing})
            m_objTill.Engine.LoadComplete()
            For iTry As Integer = 1 To 25
                If gblOptions.cThisECR.BusinessDate.Date = Date.Today Then Exit For
                Thread.Sleep(200)
            Next
            Assert.Equal(Date.Today, gblOptions.cThisECR.BusinessDate.Date)
        Finally
            m_objTill.Engine.LoadComplete()
            PutTerminalConfigBack(m_objTill)
        End Try
    End Sub

    ''' <summary>The terminal's row put back from the copy a test made of it (TerminalConfigBefore), and the terminal read from it again.</summary>
    Friend Shared Sub PutTerminalConfigBack(ByVal objTill As TillFixture)
        Assert.True(New cRecordset().Execute("DELETE FROM TerminalConfig; INSERT INTO TerminalConfig SELECT * FROM TerminalConfigBefore; DROP TABLE TerminalConfigBefore"))
        Dim objTerminal As New cTerminalConfig
        objTerminal.Find(String.Empty, True)
        objTerminal.LoadEcrRec(objTill.AppPath, gblOptions.cThisECR)
        objTerminal.Close()
    End Sub
End Class
