' Runs a diagnostic of the till's web service connections and shows every step in a time-stamped
' list. Loading the form starts a worker thread that builds one request client per service. It
' calls each client's test or status method in a fixed order and logs the outcome through
' AddListBoxItem, which hands each row to the UI thread. Along the way it records whether the till
' is authorised and which service domain the file import service reported, and public properties
' expose both. Pressing OK aborts the worker if it is still set and closes the form.
Imports EposDatabase

''' <summary>
''' Popup form that is shown once per check; the values given to its constructor decide which URLs
''' and credentials the worker thread uses.
''' </summary>
Public Class frmTestWebServices
    Inherits frmPopupBase

    ''' <summary>
    ''' Worker running StartCheck. Load sets it, and the OK handler clears it after aborting it, so
    ''' a second OK press skips the abort.
    ''' </summary>
    Private m_objThread As Threading.Thread
    ''' <summary>
    ''' Company, location and web credentials supplied by the caller. An empty company or location
    ''' stops every service check. All request clients except the EposDataImport one are built from
    ''' these fields rather than from the global options.
    ''' </summary>
    Private m_szCompany As String = String.Empty
    Private m_szLocation As String = String.Empty
    Private m_szWebUser As String = String.Empty
    Private m_szWebPass As String = String.Empty
    ''' <summary>
    ''' Sent only with the EposDataImport test call.
    ''' </summary>
    Private m_szComputerID As String = String.Empty
    ''' <summary>
    ''' The loyalty URL is shared by the loyalty, gift card, ledger, rooms and vouchers checks. The
    ''' StockNet URL is shared by the StockNet status, PosLinkService and WebOrders checks.
    ''' </summary>
    Private m_szEposDataImportURL As String = String.Empty
    Private m_szFileImportServiceURL As String = String.Empty
    Private m_szLoyaltyWebServiceURL As String = String.Empty
    Private m_szStockNetAPIURL As String = String.Empty
    ''' <summary>
    ''' Passed only to the StockNet client, not to the web orders client.
    ''' </summary>
    Private m_iWebOrdersTimeout As Integer = 0
    ''' <summary>
    ''' Passed only to the gift card client.
    ''' </summary>
    Private m_iLoyaltyWebServiceTimeout As Integer = 0
    ''' <summary>
    ''' StartCheck sets this True as its first step. It is replaced by the server's answer only when
    ''' the EposDataImport test returns a non-empty version.
    ''' </summary>
    Private m_bTillIsAuthed As Boolean
    ''' <summary>
    ''' Raw domain returned by the file import test; ServiceDomain tidies it when read.
    ''' </summary>
    Private m_szServiceDomain As String
    ''' <summary>
    ''' Set True only when the file import test comes back without an error, and never reset.
    ''' </summary>
    Private m_bGotServiceDomain As Boolean

    ''' <summary>
    ''' Read by the caller after the check. It is False until StartCheck begins, then True unless
    ''' the EposDataImport reply says otherwise.
    ''' </summary>
    Public ReadOnly Property TillIsAuthed() As Boolean
        Get
            Return m_bTillIsAuthed
        End Get
    End Property

    ''' <summary>
    ''' Same signature as AddListBoxItem so the method can re-queue itself on the UI thread.
    ''' </summary>
    Private Delegate Sub DelegateSafeAddMessage(ByVal szMessage As String, ByVal bError As Boolean)
    ''' <summary>
    ''' Adds one log row. When called from the worker thread it re-invokes itself on the list's
    ''' thread through Invoke and returns. The worker waits until the UI thread has added the row,
    ''' so rows appear in call order. Any exception from Invoke is dropped, so a message is lost
    ''' rather than stopping the check.
    ''' </summary>
    Public Sub AddListBoxItem(ByVal szMessage As String, ByVal bError As Boolean)
        If Me.ListView1.InvokeRequired = True Then
            Dim d As New DelegateSafeAddMessage(AddressOf AddListBoxItem)
            Try
                Me.ListView1.Invoke(d, New Object() {szMessage, bError})
            Catch ex As Exception
            End Try
            Exit Sub
        End If

        Dim objX As Windows.Forms.ListViewItem
        objX = New Windows.Forms.ListViewItem
        ' Error rows are shown in red; all others keep the default colour.
        If bError = True Then objX.ForeColor = System.Drawing.Color.Red
        ' Time column: hour, minute and second are each padded to two digits, so 9:05:03 shows as
        ' 09:05:03.
        objX.Text = DateTime.Now.Hour.ToString.PadLeft(2, "0"c) & ":" & DateTime.Now.Minute.ToString.PadLeft(2, "0"c) & ":" & DateTime.Now.Second.ToString.PadLeft(2, "0"c)
        objX.SubItems.Add(szMessage)
        Me.ListView1.Items.Add(objX)
        ' Selecting, focusing and scrolling each sit in their own Try, so a failure in one still
        ' lets the others run.
        Try
            objX.Selected = True
        Catch ex As Exception
        End Try
        Try
            Me.ListView1.FocusedItem = objX
        Catch ex As Exception
        End Try
        Try
            objX.EnsureVisible()
        Catch ex As Exception
        End Try
        ' This sleep always runs on the UI thread, either directly or inside the Invoke. Each
        ' message therefore pauses both the form and the waiting worker for about 300 ms, which
        ' paces the log.
        Threading.Thread.Sleep(300)
    End Sub

    ''' <summary>
    ''' Only stores the settings. Nothing is contacted until Load starts StartCheck, which reads
    ''' these fields on the worker thread.
    ''' </summary>
    Public Sub New(ByVal szCompany As String, ByVal szLocation As String, ByVal szWebUser As String, ByVal szWebPass As String, ByVal szComputerID As String, ByVal szEposDataImportURL As String, ByVal szFileImportServiceURL As String, ByVal szLoyaltyWebServiceURL As String, ByVal iLoyaltyWebServiceTimeout As Integer, ByVal szStockNetAPIURL As String, ByVal iWebOrdersTimeout As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_szCompany = szCompany
        m_szLocation = szLocation
        m_szWebUser = szWebUser
        m_szWebPass = szWebPass
        m_szComputerID = szComputerID
        m_szEposDataImportURL = szEposDataImportURL
        m_szFileImportServiceURL = szFileImportServiceURL
        m_szLoyaltyWebServiceURL = szLoyaltyWebServiceURL
        m_iLoyaltyWebServiceTimeout = iLoyaltyWebServiceTimeout
        m_szStockNetAPIURL = szStockNetAPIURL
        m_iWebOrdersTimeout = iWebOrdersTimeout
    End Sub

    Public ReadOnly Property GotServiceDomain() As Boolean
        Get
            Return m_bGotServiceDomain
        End Get
    End Property

    ''' <summary>
    ''' Strips one trailing backslash and then surrounding spaces. For example, "CORP \" becomes
    ''' "CORP " and then "CORP". " CORP\ " does not end in a backslash, so it only trims to "CORP\".
    ''' Returns an empty string when no domain was received.
    ''' </summary>
    Public ReadOnly Property ServiceDomain() As String
        Get
            If m_szServiceDomain Is Nothing Then Return String.Empty
            ' Writes the shortened value back into the field, so each later read strips one more
            ' trailing backslash if one is still there.
            If m_szServiceDomain.EndsWith("\") = True Then m_szServiceDomain = Mid(m_szServiceDomain, 1, m_szServiceDomain.Length - 1)
            Return Trim(m_szServiceDomain)
        End Get
    End Property

    ''' <summary>
    ''' Worker-thread body. It first checks that a company and location are present. It then tests
    ''' each service in turn, timing every call with Now before and after. It logs the version,
    ''' errors and credential problems, and flushes DNS when an early check hit a name-resolution
    ''' failure. Every client is disposed in the Finally block.
    ''' </summary>
    Private Sub StartCheck()
        ' Assume the till is authorised unless the EposDataImport reply says otherwise.
        m_bTillIsAuthed = True
        Dim bError As Boolean = False
        Dim objEposDataImportRequests As cEPOSDataImportRequests
        ' Unlike the other clients, this one takes its company, location and credentials from the
        ' global options, not from the values given to the form.
        objEposDataImportRequests = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objEposFileImportRequests As cEPOSFileImportRequests
        objEposFileImportRequests = New cEPOSFileImportRequests(m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objLoyaltyRequests As cPosLinkLoyaltyRequests
        objLoyaltyRequests = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objGiftCardRequests As cGiftCardRequests
        objGiftCardRequests = New cGiftCardRequests(gblOptions.szAppPath, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.cThisECR.EcrNo, m_szLoyaltyWebServiceURL, m_iLoyaltyWebServiceTimeout, gblOptions.objProxyDetails)
        Dim objLedgerRequests As cPosLinkLedgerDepositRequests
        objLedgerRequests = New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objRoomRequests As cPosLinkRoomRequests
        objRoomRequests = New cPosLinkRoomRequests(gblOptions.cThisECR, gblOptions.szAppPath, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objVoucherRequests As cPosLinkVoucherRequests
        objVoucherRequests = New cPosLinkVoucherRequests(gblOptions.cThisECR, gblOptions.szAppPath, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        ' Set when the EposDataImport, FileImport or Loyalty client reports a resolve exception;
        ' it triggers the DNS flush further down.
        Dim bResolveException As Boolean = False
        Dim objStockNetAPIRequests As cStockNetAPIRequests
        ' The StockNet client also gets the package rates user name and password from the global
        ' flags, along with the web user details.
        objStockNetAPIRequests = New cStockNetAPIRequests(gblOptions.cThisECR, gblOptions.szAppPath, m_szStockNetAPIURL, m_iWebOrdersTimeout, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PackageRatesUsername), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PackageRatesPassword), m_szWebUser, m_szWebPass, m_szCompany, m_szLocation)
        Dim objPosLinkConnectionRequests As New cPosLinkConnectionRequests(gblOptions.cThisECR, gblOptions.szAppPath, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.objProxyDetails)
        Dim objWebOrders As cWebOrdersAPI
        objWebOrders = New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, gblOptions.InstanceGUID, "TestWebServices", gblOptions.objProxyDetails)

        Try
            ' One-second pause so "Please Wait..." stays on screen before the first result.
            System.Threading.Thread.Sleep(1000)

            ' A missing company or location sets bError. Every service block then skips, and only
            ' the completion message follows.
            If m_szCompany.Length = 0 Then
                AddListBoxItem("No Company Code Setup In Global Flags", True)
                bError = True
            End If
            If m_szLocation.Length = 0 Then
                AddListBoxItem("No Location Code Setup In Global Flags", True)
                bError = True
            End If
            If bError = False Then
                AddListBoxItem("Company Code = " & m_szCompany & " Location Code = " & m_szLocation, False)
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - EposDataImport", False)
                If m_szEposDataImportURL.Length = 0 Then
                    AddListBoxItem("No EposDataImport URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szEposDataImportURL, False)
                    ' Each block times its call as Now minus the start. For example, a reply after
                    ' 1250 ms logs "1.25 Seconds".
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.EposDataImport.cServiceTestResult
                    objResult = objEposDataImportRequests.TestWebService(m_szEposDataImportURL, m_szCompany, m_szLocation, m_szWebUser, m_szWebPass, m_szComputerID)
                    Dim ts As TimeSpan = Now - iTime
                    ' A non-empty version is taken as a real reply, so the till's authorised state
                    ' comes from the server. With no version, the flag stays True.
                    If objResult.m_szVersion.Length > 0 Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds Version: " & objResult.m_szVersion, False)
                        m_bTillIsAuthed = objResult.m_bTillIsAuthed
                    Else
                        m_bTillIsAuthed = True
                    End If
                    ' On a company error, the resolve flag is noted for the later DNS flush. The
                    ' TLS and certificate handlers run when the file import client reports those
                    ' conditions.
                    If objResult.m_eCompanyError <> SoapApis.EposDataImport.eNumErrorStatus.NoError Then
                        AddListBoxItem("Error = " & objResult.m_szCompanyError, True)
                        If objEposDataImportRequests.ResolveException = True Then bResolveException = True
                        If objEposFileImportRequests.TLSError = True Then EposWebComms.cHttpsCerts.HandleTLS()
                        If objEposFileImportRequests.SSLError = True Then EposWebComms.cHttpsCerts.HandleCert()
                    End If
                    If objResult.m_eLocationError <> SoapApis.EposDataImport.eNumErrorStatus.NoError Then AddListBoxItem("Location Error = " & objResult.m_szLocationError, True)
                    ' The credentials message appears only when there was no company error, so a
                    ' failed call is not also reported as a bad password.
                    If objResult.m_eCompanyError = SoapApis.EposDataImport.eNumErrorStatus.NoError Then
                        If objResult.m_bWebServiceCredentialsValid = False Then
                            AddListBoxItem("Webservice User Name / Password Invalid", True)
                        End If
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - FileImportService", False)
                If m_szFileImportServiceURL.Length = 0 Then
                    AddListBoxItem("No FileImportService URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szFileImportServiceURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As cEPOSFileImportRequests.ServiceTestResult
                    objResult = objEposFileImportRequests.TestWebService(m_szFileImportServiceURL)
                    Dim ts As TimeSpan = Now - iTime
                    ' Tells the user the file import endpoint answered through the .Net Core API.
                    If objResult.NetCoreApi = True Then
                        AddListBoxItem("WebService Using .Net Core API", False)
                    End If
                    If objResult.Version.Length > 0 Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds Version: " & objResult.Version, False)
                    End If
                    ' An error result logs the message and checks the same resolve, TLS and
                    ' certificate flags. Otherwise the reported service domain is kept for the
                    ' ServiceDomain property.
                    If objResult.IsError = True Then
                        AddListBoxItem("Error = " & objResult.ErrorMessage, True)
                        If objEposFileImportRequests.ResolveException = True Then bResolveException = True
                        If objEposFileImportRequests.TLSError = True Then EposWebComms.cHttpsCerts.HandleTLS()
                        If objEposFileImportRequests.SSLError = True Then EposWebComms.cHttpsCerts.HandleCert()
                    Else
                        m_bGotServiceDomain = True
                        m_szServiceDomain = objResult.Servicedomain
                    End If
                    ' Unlike the SOAP checks, credentials are reported invalid here even when the
                    ' call itself returned an error.
                    If objResult.Webservicecredentialsvalid = False Then
                        AddListBoxItem("Webservice User Name / Password Invalid", True)
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - LoyaltyWebService", False)
                If m_szLoyaltyWebServiceURL.Length = 0 Then
                    AddListBoxItem("No LoyaltyWebService URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szLoyaltyWebServiceURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.Loyalty.ServiceTestResult
                    objResult = objLoyaltyRequests.TestWebService(m_szLoyaltyWebServiceURL)
                    Dim ts As TimeSpan = Now - iTime
                    If objResult.m_szVersion.Length > 0 Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds Version: " & objResult.m_szVersion, False)
                    End If
                    If objResult.m_eCompanyError <> SoapApis.Loyalty.eNumErrorStatus.NoError Then
                        AddListBoxItem("Error = " & objResult.m_szCompanyError, True)
                        If objLoyaltyRequests.ResolveException = True Then bResolveException = True
                        If objEposFileImportRequests.TLSError = True Then EposWebComms.cHttpsCerts.HandleTLS()
                        If objEposFileImportRequests.SSLError = True Then EposWebComms.cHttpsCerts.HandleCert()
                    End If
                    If objResult.m_eLocationError <> SoapApis.Loyalty.eNumErrorStatus.NoError Then AddListBoxItem("Location Error = " & objResult.m_szLocationError, True)
                    If objResult.m_eCompanyError = SoapApis.Loyalty.eNumErrorStatus.NoError Then
                        If objResult.m_bWebServiceCredentialsValid = False Then
                            AddListBoxItem("Webservice User Name / Password Invalid", True)
                        End If
                    End If
                End If
            End If

            ' Runs after the first three checks and before the gift card check, only if one of
            ' them flagged a resolve exception. The output lines of ipconfig /flushdns are
            ' collected into objResults and echoed to the log.
            If bResolveException = True Then
                AddListBoxItem("** FLUSH DNS **", False)
                Dim objResults As New ArrayList
                cUtilities.RunDOSCommand("ipconfig.exe", "/flushdns", objResults, True)
                If objResults IsNot Nothing AndAlso objResults.Count > 0 Then
                    For Each szLine As String In objResults
                        AddListBoxItem(szLine, False)
                    Next
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - GiftCards", False)
                ' Gift cards, ledgers, rooms and vouchers all use the loyalty URL. These four
                ' blocks only log errors and do not take part in the DNS flush or TLS handling.
                If m_szLoyaltyWebServiceURL.Length = 0 Then
                    AddListBoxItem("No LoyaltyWebService URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szLoyaltyWebServiceURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.GiftCardReference.cServiceTestResult
                    objResult = objGiftCardRequests.TestWebService(m_szLoyaltyWebServiceURL)
                    Dim ts As TimeSpan = Now - iTime
                    If objResult.m_szVersion.Length > 0 Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds Version: " & objResult.m_szVersion, False)
                    End If
                    If objResult.m_eCompanyError <> SoapApis.GiftCardReference.eNumErrorStatus.NoError Then AddListBoxItem("Error = " & objResult.m_szCompanyError, True)
                    If objResult.m_eLocationError <> SoapApis.GiftCardReference.eNumErrorStatus.NoError Then AddListBoxItem("Location Error = " & objResult.m_szLocationError, True)
                    If objResult.m_eCompanyError = SoapApis.GiftCardReference.eNumErrorStatus.NoError Then
                        If objResult.m_bWebServiceCredentialsValid = False Then
                            AddListBoxItem("Webservice User Name / Password Invalid", True)
                        End If
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - Ledgers And Deposits", False)
                If m_szLoyaltyWebServiceURL.Length = 0 Then
                    AddListBoxItem("No LoyaltyWebService URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szLoyaltyWebServiceURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.LedgerReference.cServiceTestResult
                    objResult = objLedgerRequests.TestWebService(m_szLoyaltyWebServiceURL)
                    Dim ts As TimeSpan = Now - iTime
                    If objResult.m_szVersion.Length > 0 Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds Version: " & objResult.m_szVersion, False)
                    End If
                    If objResult.m_eCompanyError <> SoapApis.LedgerReference.eNumErrorStatus.NoError Then AddListBoxItem("Error = " & objResult.m_szCompanyError, True)
                    If objResult.m_eLocationError <> SoapApis.LedgerReference.eNumErrorStatus.NoError Then AddListBoxItem("Location Error = " & objResult.m_szLocationError, True)
                    If objResult.m_eCompanyError = SoapApis.LedgerReference.eNumErrorStatus.NoError Then
                        If objResult.m_bWebServiceCredentialsValid = False Then
                            AddListBoxItem("Webservice User Name / Password Invalid", True)
                        End If
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - Rooms", False)
                If m_szLoyaltyWebServiceURL.Length = 0 Then
                    AddListBoxItem("No LoyaltyWebService URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szLoyaltyWebServiceURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.RoomsReference.cServiceTestResult
                    objResult = objRoomRequests.TestWebService(m_szLoyaltyWebServiceURL)
                    Dim ts As TimeSpan = Now - iTime
                    If objResult.m_szVersion.Length > 0 Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds Version: " & objResult.m_szVersion, False)
                    End If
                    If objResult.m_eCompanyError <> SoapApis.RoomsReference.eNumErrorStatus.NoError Then AddListBoxItem("Error = " & objResult.m_szCompanyError, True)
                    If objResult.m_eLocationError <> SoapApis.RoomsReference.eNumErrorStatus.NoError Then AddListBoxItem("Location Error = " & objResult.m_szLocationError, True)
                    If objResult.m_eCompanyError = SoapApis.RoomsReference.eNumErrorStatus.NoError Then
                        If objResult.m_bWebServiceCredentialsValid = False Then
                            AddListBoxItem("Webservice User Name / Password Invalid", True)
                        End If
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - StockNetAPI", False)
                If m_szStockNetAPIURL.Length = 0 Then
                    AddListBoxItem("No StockNetAPI URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szStockNetAPIURL, False)
                    Dim iTime As DateTime = Now
                    Dim objStatus As cStockNetAPIRequests.cStatusResult
                    ' Calls Status with two empty arguments. A reply without an error counts as
                    ' success and only its time is logged.
                    objStatus = objStockNetAPIRequests.Status("", "")
                    Dim ts As TimeSpan = Now - iTime
                    If objStatus.m_bError = False Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds", False)
                    Else
                        ' An error text of exactly "Not Found" is logged like a success, with its
                        ' timing. Any other error text is shown in red.
                        If objStatus.m_szError <> "Not Found" Then
                            AddListBoxItem("WebService Error: " & objStatus.m_szError, True)
                        Else
                            AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds", False)
                        End If
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - StockNetAPI/PosLinkService.asmx", False)
                If m_szStockNetAPIURL.Length = 0 Then
                    AddListBoxItem("No StockNetAPI URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szStockNetAPIURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.PosLinkConnectReference.cStatusResult
                    ' Status2 can return Nothing. In that case the client's LastException text is
                    ' logged as the error.
                    objResult = objPosLinkConnectionRequests.Status2("", m_szStockNetAPIURL)
                    Dim ts As TimeSpan = Now - iTime
                    If objResult Is Nothing Then
                        AddListBoxItem("WebService Error: " & objPosLinkConnectionRequests.LastException, True)
                    Else
                        If objResult.m_bError = False Then
                            AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds", False)
                        Else
                            AddListBoxItem("WebService Error: " & objResult.m_szError, True)
                        End If
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - WebOrdersAPI.asmx", False)
                If m_szStockNetAPIURL.Length = 0 Then
                    AddListBoxItem("No StockNetAPI URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szStockNetAPIURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.WebOrdersReference.cServiceTestResult
                    ' The web orders test is sent to the StockNet URL. A Nothing result falls back
                    ' to LastException, and otherwise the error sits inside the nested m_objError.
                    objResult = objWebOrders.TestWebService(m_szStockNetAPIURL)
                    Dim ts As TimeSpan = Now - iTime
                    If objResult Is Nothing Then
                        AddListBoxItem("WebService Error: " & objWebOrders.LastException, True)
                    Else
                        If objResult.m_objError.m_bError = False Then
                            AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds", False)
                        Else
                            AddListBoxItem("WebService Error: " & objResult.m_objError.m_szError, True)
                        End If
                    End If
                End If
            End If

            If bError = False Then
                AddListBoxItem("", False)
                AddListBoxItem("Starting WebService Check - Vouchers", False)
                If m_szLoyaltyWebServiceURL.Length = 0 Then
                    AddListBoxItem("No LoyaltyWebService URL In Global Flags", True)
                Else
                    AddListBoxItem("URL: " & m_szLoyaltyWebServiceURL, False)
                    Dim iTime As DateTime = Now
                    Dim objResult As SoapApis.PosLinkVouchersReference.cServiceTestResult
                    objResult = objVoucherRequests.TestWebService(m_szLoyaltyWebServiceURL)
                    Dim ts As TimeSpan = Now - iTime
                    If objResult.m_szVersion.Length > 0 Then
                        AddListBoxItem("WebService Call Took: " & ts.TotalSeconds & " Seconds Version: " & objResult.m_szVersion, False)
                    End If
                    If objResult.m_eCompanyError <> SoapApis.PosLinkVouchersReference.eNumErrorStatus.NoError Then AddListBoxItem("Error = " & objResult.m_szCompanyError, True)
                    If objResult.m_eLocationError <> SoapApis.PosLinkVouchersReference.eNumErrorStatus.NoError Then AddListBoxItem("Location Error = " & objResult.m_szLocationError, True)
                    If objResult.m_eCompanyError = SoapApis.PosLinkVouchersReference.eNumErrorStatus.NoError Then
                        If objResult.m_bWebServiceCredentialsValid = False Then
                            AddListBoxItem("Webservice User Name / Password Invalid", True)
                        End If
                    End If
                End If
            End If
            ' Reached only when no exception occurred. The Catch is empty, so an exception simply
            ' ends the log without this line.
            AddListBoxItem("Webservice Check Completed", False)

        Catch ex As Exception
        Finally
            ' Runs whether the checks finished or threw. Each of the ten clients is disposed and
            ' cleared in turn.
            If objEposDataImportRequests IsNot Nothing Then
                objEposDataImportRequests.Dispose()
                objEposDataImportRequests = Nothing
            End If
            If objEposFileImportRequests IsNot Nothing Then
                objEposFileImportRequests.Dispose()
                objEposFileImportRequests = Nothing
            End If
            If objLoyaltyRequests IsNot Nothing Then
                objLoyaltyRequests.Dispose()
                objLoyaltyRequests = Nothing
            End If
            If objGiftCardRequests IsNot Nothing Then
                objGiftCardRequests.Dispose()
                objGiftCardRequests = Nothing
            End If
            If objLedgerRequests IsNot Nothing Then
                objLedgerRequests.Dispose()
                objLedgerRequests = Nothing
            End If
            If objRoomRequests IsNot Nothing Then
                objRoomRequests.Dispose()
                objRoomRequests = Nothing
            End If
            If objVoucherRequests IsNot Nothing Then
                objVoucherRequests.Dispose()
                objVoucherRequests = Nothing
            End If
            If objStockNetAPIRequests IsNot Nothing Then
                objStockNetAPIRequests.Dispose()
                objStockNetAPIRequests = Nothing
            End If
            If objPosLinkConnectionRequests IsNot Nothing Then
                objPosLinkConnectionRequests.Dispose()
                objPosLinkConnectionRequests = Nothing
            End If
            If objWebOrders IsNot Nothing Then
                objWebOrders.Dispose()
                objWebOrders = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the waiting message on the UI thread, then starts StartCheck on a new thread so the
    ''' form stays responsive during the slow web calls.
    ''' </summary>
    Private Sub frmTestWebServices_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.AddListBoxItem("Please Wait...", False)
        m_objThread = New System.Threading.Thread(AddressOf StartCheck)
        m_objThread.Start()
    End Sub

    ''' <summary>
    ''' Aborts the worker if it is still set, so pressing OK during a check stops the remaining
    ''' calls, then closes with an OK result.
    ''' </summary>
    Private Sub frmTestWebServices_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        If m_objThread IsNot Nothing Then
            cUtilities.ThreadAbort(m_objThread)
            m_objThread = Nothing
        End If
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

End Class
