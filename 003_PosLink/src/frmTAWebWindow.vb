' Hosts an embedded browser on a time-attendance web page and drives a clock-on or clock-off flow
' from it. Identity comes either from a fingerprint read or from an employee code that the page
' displays. A fingerprint read resolves the clerk to an employee code through the web service, and
' injected script then types that code into the page's keypad. A code shown on the page is
' resolved back to a clerk ID. Each DocumentCompleted works out which route loaded and reacts to
' it, and the punch-done route closes the form a second later through DoCloseForm, which releases
' the browser and the biometric instance.
Option Explicit On

Imports EposWebComms.EposWebComms
Imports System.Threading
Public Class frmTAWebWindow

    ''' <summary>
    ''' Only the fingerprint path assigns this field.
    ''' </summary>
    Private m_objClerkRec As EposDatabase.cClerkRec = Nothing

    ''' <summary>
    ''' Declared WithEvents so that m_objBioMetricInstance_OnFingerPrintRead is wired to the
    ''' reader's events.
    ''' </summary>
    Private WithEvents m_objBioMetricInstance As New cBioMetric.cBioMetricInstance

    Private m_szUserName As String
    Private m_szPassword As String
    ''' <summary>
    ''' This is the base URL with any trailing slash removed. The route checks in DocumentCompleted
    ''' append fragments such as "/#/login" to it.
    ''' </summary>
    Private m_szSourceURL As String = String.Empty

    ''' <summary>
    ''' DocumentCompleted sets this from the "Punch in" or "Punch out" text on the page, and resets
    ''' it to eNone on the root route.
    ''' </summary>
    Public Enum eMode
        eNone
        eClockOn
        eClockOff
    End Enum

    Public m_eMode As eMode

    Public m_lClerkID As Long
    ''' <summary>
    ''' An empty value means no identity has been captured yet. Both the fingerprint path and the
    ''' page-scrape path test for empty so they do not overwrite an existing code, and the root
    ''' route clears it again.
    ''' </summary>
    Private m_szEmployeeCode As String = String.Empty
    Private m_szEmployeeNameUsed As String = String.Empty

    ''' <summary>
    ''' Non-Nothing once a delayed close has started. This stops a repeated punch-done load from
    ''' starting a second close thread.
    ''' </summary>
    Private m_objCloseThread As System.Threading.Thread = Nothing
    Private m_bSiteError As Boolean

    ''' <summary>
    ''' Failures to open the biometric reader are swallowed, so the form still works without one.
    ''' The browser navigates only when a non-empty URL is supplied. Otherwise the caller must call
    ''' SetURL later.
    ''' </summary>
    Public Sub New(ByVal szURL As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal szUserName As String, ByVal szPassword As String)

        EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath, EposDatabase.cLog.eLogType.None, "In TA Web")
        ' This call is required by the designer.
        InitializeComponent()

        m_szUserName = szUserName
        m_szPassword = szPassword

        OnScreenKeyboard1.KeyPadding = 4
        Try
            cBioMetric.OpenInstance(mainModule.gblOptions.cThisECR, Me, m_objBioMetricInstance)
        Catch ex As Exception

        End Try

        Me.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

        Dim szAppName As String = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly().Location)
        EposDatabase.cUtilities.FixBrowserVersion(mainModule.gblOptions.szAppPath, szAppName)
        WebBrowser1.IsWebBrowserContextMenuEnabled = True
        If Not szURL Is Nothing AndAlso szURL.Length > 0 Then
            SetURL(szURL)
        End If

        EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath, EposDatabase.cLog.eLogType.None, "In TA Web - Final")
    End Sub

    Public Function SetURL(ByVal szURL As String) As String


        Dim szError As String = String.Empty
        If szURL.Length > 0 Then
            If Mid(szURL, 1, 3).ToLower = "www" Then
                szURL = "Http://" & szURL
            End If
        End If

        m_szSourceURL = szURL

        If m_szSourceURL.EndsWith("/") = True Then
            m_szSourceURL = Mid(m_szSourceURL, 1, m_szSourceURL.Length - 1)
        End If

        Try
            WebBrowser1.Url = New Uri(m_szSourceURL)
        Catch ex As Exception
            szError = ex.Message
        End Try

        Return szError
    End Function

    ''' <summary>
    ''' Used both by Cancel and by the delayed close thread. Each release step has its own Try, so a
    ''' failure in one still lets the next run before the base CloseForm receives the result.
    ''' </summary>
    Private Sub DoCloseForm(ByVal objResp As System.Windows.Forms.DialogResult)
        If Not WebBrowser1 Is Nothing Then
            Try
                WebBrowser1.Stop()
            Catch ex As Exception

            End Try
            Try
                WebBrowser1.Dispose()
            Catch ex As Exception

            End Try
            WebBrowser1 = Nothing
        End If

        Try
            cBioMetric.CloseInstance(m_objBioMetricInstance)
        Catch ex As Exception

        End Try

        EposDatabase.MemoryManagement.FlushAllMemory()

        MyBase.CloseForm(objResp)
    End Sub

    ''' <summary>
    ''' Cancel closes the form with DialogResult.Cancel through the same cleanup as the automatic
    ''' close.
    ''' </summary>
    Private Sub frmWebBrowse_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        DoCloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Returns a trimmed code. Nothing becomes an empty string.
    ''' </summary>
    Public ReadOnly Property EmployeeCodeUsed() As String
        Get
            If m_szEmployeeCode Is Nothing Then Return String.Empty
            Return Trim(m_szEmployeeCode)
        End Get
    End Property

    Public ReadOnly Property EmployeeNameUsed() As String
        Get
            If m_szEmployeeNameUsed Is Nothing Then Return String.Empty
            Return Trim(m_szEmployeeNameUsed)
        End Get
    End Property

    ''' <summary>
    ''' This handler acts only when the reader reports a positive ClerkID, the clerk is in the
    ''' cache, and no employee code has been captured yet. It asks the web service for the employee
    ''' code linked to that clerk. Every failure branch shows an error and leaves szCode empty, so
    ''' DoLogon runs only after a successful lookup.
    ''' </summary>
    Private Sub m_objBioMetricInstance_OnFingerPrintRead(ByVal sender As Object, ByVal e As cBioMetric.cBioMetricInstance.BioMetricEventArgs) Handles m_objBioMetricInstance.OnFingerPrintRead
        ResetActivity()
        Dim objClerk As New EposDatabase.cClerk
        Dim objClerkRec As EposDatabase.cClerkRec = Nothing
        If e.ClerkID > 0 Then
            objClerkRec = objClerk.FindCache(e.ClerkID)
            If Not objClerkRec Is Nothing Then
                If m_szEmployeeCode.Length = 0 Then
                    m_lClerkID = objClerkRec.ClerkID
                    m_objClerkRec = objClerkRec
                    m_eSwipeTypeUsed = EposDatabase.cKeyboardWedge.ReaderTypes.eFingerPrint
                    Dim szCode As String = String.Empty

                    Dim objWebRequest As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                 EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                 gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                 gblOptions.objLicenceInfo, _
                                                                 gblOptions.szVersionString, _
                                                                 gblOptions.objProxyDetails)

                    Dim objResponse As SoapApis.EposDataImport.cGetClerkDetailsResult = objWebRequest.GetClerkDetails(SoapApis.EposDataImport.enumClerkDataType.eClerkID, CStr(m_lClerkID))
                    If Not objResponse Is Nothing Then
                        If objResponse.m_bError = False Then
                            If Not objResponse.m_szEmployeeCode Is Nothing AndAlso objResponse.m_szEmployeeCode.Length > 0 Then
                                szCode = objResponse.m_szEmployeeCode
                                m_szEmployeeNameUsed = objResponse.m_szClerkDesc
                            Else
                                ShowError("Error", "Not Linked To An Employee")
                            End If
                        Else
                            ShowError("Error", objResponse.m_szError)
                        End If
                    Else
                        ShowError("Error", objWebRequest.LastException)
                    End If

                    ' The request is disposed before DoLogon runs, so the web service connection
                    ' is not held while the page is driven.
                    objWebRequest.Dispose()
                    objWebRequest = Nothing

                    If szCode.Length > 0 Then
                        DoLogon(szCode)
                    End If

                End If
            End If
        Else
            ' A non-positive ClerkID is treated as a failed read, and the reader's message is
            ' shown.
            ShowError("Error", e.Message)
        End If

    End Sub


    Private Function CompareURLS(ByVal sz1 As String, ByVal sz2 As String) As Boolean
        Dim sz1New As String = sz1.ToLower().Replace("http://", "")
        sz1New = sz1New.Replace("https://", "")

        Dim sz2New As String = sz2.ToLower().Replace("http://", "")
        sz2New = sz2New.Replace("https://", "")

        If sz1New.EndsWith("/") = True Then
            sz1New = Mid(sz1New, 1, sz1New.Length - 1)
        End If
        If sz2New.EndsWith("/") = True Then
            sz2New = Mid(sz2New, 1, sz2New.Length - 1)
        End If
        If sz1New = sz2New Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Only yields the thread. It has no other effect.
    ''' </summary>
    Private Sub WebBrowser1_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser1.CausesValidationChanged
        System.Threading.Thread.Sleep(0)
    End Sub

    ''' <summary>
    ''' Reports m_bSiteError.
    ''' </summary>
    ReadOnly Property SiteError() As Boolean
        Get
            Return m_bSiteError
        End Get
    End Property

    ''' <summary>
    ''' Counts completed page loads. After more than three loads, any page other than the bare
    ''' source URL hides the exit button.
    ''' </summary>
    Dim m_iLoadCount As Integer = 0
    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath, EposDatabase.cLog.eLogType.None, "WebBrowser1_DocumentCompleted " & m_iLoadCount)


        System.Threading.Thread.Sleep(0)
        ResetActivity()
        m_iLoadCount += 1

        If Not WebBrowser1.Document Is Nothing Then
            Dim szURL As String = String.Empty

            Dim ele As System.Windows.Forms.HtmlElement = WebBrowser1.Document.GetElementById("Fx8MjZh5")

            ' The first time this element appears while no code is recorded, its text becomes the
            ' employee code.
            ele = WebBrowser1.Document.GetElementById("inout-input")
            If Not ele Is Nothing Then
                If Not ele.OuterText Is Nothing AndAlso m_szEmployeeCode.Length = 0 Then
                    m_szEmployeeCode = ele.OuterText
                    ' The clerk is looked up only when the fingerprint path has not already set
                    ' m_lClerkID. In that case the scraped code simply records what the page
                    ' shows.
                    If m_lClerkID < 1 Then
                        Dim objWebRequest As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                               EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                               gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                               gblOptions.objLicenceInfo, _
                                               gblOptions.szVersionString, _
                                               gblOptions.objProxyDetails)

                        Dim objResponse As SoapApis.EposDataImport.cGetClerkDetailsResult = objWebRequest.GetClerkDetails(SoapApis.EposDataImport.enumClerkDataType.eEmployeeCode, m_szEmployeeCode)
                        If Not objResponse Is Nothing Then
                            If objResponse.m_bError = False Then
                                If objResponse.m_lClerkID > 0 Then
                                    m_lClerkID = objResponse.m_lClerkID
                                    m_szEmployeeNameUsed = objResponse.m_szClerkDesc
                                Else
                                    ShowError("Error", "Not Linked To An Clerk")
                                End If
                            Else
                                ShowError("Error", objResponse.m_szError)
                            End If
                        Else
                            ShowError("Error", objWebRequest.LastException)
                        End If

                        objWebRequest.Dispose()
                        objWebRequest = Nothing
                        ' If the lookup did not produce a clerk, the page is reloaded from the
                        ' source URL to restart the flow. The scraped code stays recorded.
                        If m_lClerkID < 1 Then
                            SetURL(m_szSourceURL)
                        End If
                    End If
                End If
                System.Threading.Thread.Sleep(0)
            End If

            Dim body As HtmlElement = WebBrowser1.Document.Body
            Dim szInnerHtml As String = String.Empty


            If Not body Is Nothing Then
                szInnerHtml = body.InnerHtml

                ' Both checks run in order. If the page contains both phrases, eClockOn wins.
                If szInnerHtml.IndexOf("Punch out") > -1 Then
                    Me.m_eMode = eMode.eClockOff
                End If
                If szInnerHtml.IndexOf("Punch in") > -1 Then
                    Me.m_eMode = eMode.eClockOn
                End If
            End If


            szURL = m_szSourceURL & "/#/"
            If CompareURLS(e.Url.ToString(), szURL) Then
                WantExitButton = True
                m_lClerkID = 0
                m_szEmployeeCode = String.Empty
                m_szEmployeeNameUsed = String.Empty
                m_eMode = eMode.eNone
            ElseIf Not CompareURLS(e.Url.ToString(), m_szSourceURL) AndAlso m_iLoadCount > 3 Then
                WantExitButton = False
            End If

            ' On the login route, the configured credentials are written into the first form's
            ' inputs. The inputs are recognised by class names found in their OuterHtml. A page
            ' with no forms leaves frm as Nothing.
            szURL = m_szSourceURL & "/#/login"
            If CompareURLS(e.Url.ToString(), szURL) Then
                WantExitButton = True
                Dim frm As HtmlElement = Nothing
                Try
                    frm = body.Document.Forms(0)
                Catch ex As Exception
                    frm = Nothing
                End Try
                If Not frm Is Nothing Then
                    For Each objInput As HtmlElement In frm.All
                        If Not objInput.TagName Is Nothing AndAlso objInput.TagName = "INPUT" Then
                            If objInput.OuterHtml.IndexOf("login__input--username") > -1 Then
                                objInput.InnerText = m_szUserName
                            End If
                            If objInput.OuterHtml.IndexOf("login__input--password") > -1 Then
                                objInput.InnerText = m_szPassword
                            End If
                        End If
                    Next
                End If

            End If
            ' On the punch-done route, the reader is released first so no further read can start
            ' another logon. The close then runs on a separate thread, so this handler returns and
            ' the page can render.
            szURL = m_szSourceURL & "/#punch/done"
            If CompareURLS(e.Url.ToString(), szURL) AndAlso m_objCloseThread Is Nothing Then
                Try
                    cBioMetric.CloseInstance(m_objBioMetricInstance)
                Catch ex As Exception
                End Try
                m_objCloseThread = New Threading.Thread(AddressOf DoCloseThread)
                m_objCloseThread.Start()
            End If


        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. It waits one second, then uses Invoke to marshal DoCloseForm onto
    ''' the UI thread that owns the controls. Exceptions are swallowed, for example when the form is
    ''' already gone.
    ''' </summary>
    Private Sub DoCloseThread()
        System.Threading.Thread.Sleep(1000)
        Try
            Me.Invoke(New Action(Of System.Windows.Forms.DialogResult)(AddressOf DoCloseForm), System.Windows.Forms.DialogResult.OK)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Injects a script whose DoClicky function presses the page's keypad. For each character of
    ''' the code it finds the first element under "app-container" whose innerHTML equals that
    ''' character and dispatches a mouseup on it, then does the same for "OK". It exits quietly if
    ''' the page has no "inout-input" element, head, or script element.
    ''' </summary>
    Private Sub DoLogon(ByVal szCode As String)

        EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath, EposDatabase.cLog.eLogType.None, "DoLogon")

        If Not WebBrowser1.Document Is Nothing Then
            If WebBrowser1.Document.GetElementById("inout-input") Is Nothing Then
                Exit Sub
            End If
            Dim head As System.Windows.Forms.HtmlElement = WebBrowser1.Document.GetElementsByTagName("head")(0)

            If head Is Nothing Then Exit Sub


            Dim scriptEl As System.Windows.Forms.HtmlElement = WebBrowser1.Document.CreateElement("script")
            If scriptEl Is Nothing Then
                Exit Sub
            End If
            Dim element As Object = scriptEl.DomElement

            If element Is Nothing Then
                Exit Sub
            End If
            Dim szFuncs As String = String.Empty

            szFuncs = szFuncs & "function DoClicky()"
            szFuncs = szFuncs & "{"
            szFuncs = szFuncs & "var parent = document.getElementById(""app-container"");"

            ' Quotes and backslashes are escaped so the generated JavaScript string stays valid.
            ' Example: a code of 1"2 produces clickNumber(parent, "1"), then clickNumber(parent,
            ' "\""), then clickNumber(parent, "2"). A control character still produces a call, but
            ' with an empty string.
            For Each sc As Char In szCode
                Dim szChar As String = sc.ToString()
                If sc = """"c OrElse sc = "\"c Then
                    szChar = "\" & szChar
                ElseIf Char.IsControl(sc) Then
                    szChar = String.Empty
                End If
                szFuncs = szFuncs & "clickNumber(parent, """ & szChar & """);"
            Next
            szFuncs = szFuncs & "clickNumber(parent, ""OK"");"
            szFuncs = szFuncs & "}"
            szFuncs = szFuncs & "function clickNumber(oParent, sNumber) "
            szFuncs = szFuncs & "{"
            ' Depth-first recursive search. It stops at the first match, so duplicate labels only
            ' ever hit the earliest element in document order.
            szFuncs = szFuncs & "for(var i = 0; oParent.children && i < oParent.children.length; i++)"
            szFuncs = szFuncs & "{"
            szFuncs = szFuncs & "var oChild = oParent.children[i];"
            szFuncs = szFuncs & "if(oChild.innerHTML == sNumber)"
            szFuncs = szFuncs & "{"
            szFuncs = szFuncs & "var evt = document.createEvent(""MouseEvents"");"
            szFuncs = szFuncs & "evt.initMouseEvent(""mouseup"", true, true, window, 0, 0, 0, 0, 0, false, false, false, false, 0, null);"
            szFuncs = szFuncs & "oChild.dispatchEvent(evt);"
            szFuncs = szFuncs & "return true;"
            szFuncs = szFuncs & "}"
            szFuncs = szFuncs & "else"
            szFuncs = szFuncs & "{"
            szFuncs = szFuncs & "if (clickNumber(oChild, sNumber))"
            szFuncs = szFuncs & "return true;"
            szFuncs = szFuncs & "}"
            szFuncs = szFuncs & "}"
            szFuncs = szFuncs & "return false;"
            szFuncs = szFuncs & "}"

            ' Late-bound assignment on the DOM object, which sets the script's source before it is
            ' attached.
            element.text = szFuncs

            ' The script must be appended before InvokeScript can find DoClicky. Any error is
            ' swallowed and leaves the page unchanged.
            Try
                head.AppendChild(scriptEl)
                WebBrowser1.Document.InvokeScript("DoClicky")
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The print button runs DoLogon with the fixed code "100", regardless of any fingerprint or
    ''' page state.
    ''' </summary>
    Private Sub frmTAWebWindow_OnPrintButtonPressed(sender As Object, e As EventArgs) Handles Me.OnPrintButtonPressed
        DoLogon("100")

    End Sub
End Class
