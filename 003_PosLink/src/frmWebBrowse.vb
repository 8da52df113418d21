' Shows a popup WebKit browser with an optional address bar, back and forward buttons, and one of
' three keyboard setups. The constructor lays out the form from the URL flag and the keyboard
' type, then opens any initial URL through SetURL. For the Windows keyboard, the started process
' is kept in m_objProc so that DoCloseForm can end it. Both the embedded keyboard's user key and
' the cancel event close the form through DoCloseForm, which stops and disposes the browser first.
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports CustomControl

Public Class frmWebBrowse : Inherits frmPopupBase

    Private m_objProc As Process

    Public Sub New(ByVal bAllowURL As Boolean, ByVal szStartupURL As String, ByVal eOSKType As cWebBrowser.eOSKType, ByVal szURL As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AllowMoveDialog = False
        Me.btnGo.Text = cUsrTxt.Txt("Go")
        Dim lngKeyboardHeight As Integer = Me.InputKeyboard1.Height

        Dim szAppName = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly().Location)
        cUtilities.FixBrowserVersion(gblOptions.szAppPath, szAppName)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Basic, "Webbrowser Ver: " & WebKitBrowser1.Version.ToString & " ProdVer: " & WebKitBrowser1.ProductVersion)

        If bAllowURL = False Then
            '-- Hide the buttons and give all remaining space to the browser
            Me.WebKitBrowser1.Top = 2
            ' The browser fills the form below a 2-pixel top offset, leaving room for the keyboard
            ' plus a 10-pixel margin. For example, a 768-high form with a 300-high keyboard gives
            ' 768 - 2 - 310 = 456.
            Me.WebKitBrowser1.Height = Me.Height - 2 - (lngKeyboardHeight + 10)
            Me.btnGo.Visible = False
            Me.btnLeft.Visible = False
            Me.btnRight.Visible = False
            Me.txtUrl.Visible = False
        End If

        Select Case eOSKType

            Case cWebBrowser.eOSKType.Embedded
                Me.InputKeyboard1.Visible = True
                Me.InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableERC)
                Me.InputKeyboard1.UserKey1 = cUsrTxt.Txt("Exit")
                Me.InputKeyboard1.MultiLine = True
                Me.InputKeyboard1.EnableArrows()

            Case cWebBrowser.eOSKType.Windows

                Me.InputKeyboard1.Visible = False
                lngKeyboardHeight = 50
                Me.WantExitButton = True
                ' The browser is stretched to 5 pixels above the button row. This replaces any
                ' height set by the URL-flag branch above.
                Me.WebKitBrowser1.Height = Me.ButtonTop - Me.WebKitBrowser1.Top - 5

                Try
                    ' If starting the keyboard fails, m_objProc stays Nothing, so DoCloseForm has
                    ' no process to kill.
                    Me.m_objProc = System.Diagnostics.Process.Start("osk")
                Catch ex As System.Exception
                    'do nout
                End Try

            Case cWebBrowser.eOSKType.None

                Me.InputKeyboard1.Visible = False
                lngKeyboardHeight = 50
                Me.WantExitButton = True
                Me.WebKitBrowser1.Height = Me.ButtonTop - Me.WebKitBrowser1.Top - 5

        End Select

        ' The beep setting is reapplied for every keyboard type, but only when the ECR record
        ' exists.
        If Not gblOptions.cThisECR Is Nothing Then
            Me.InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableERC)
        End If

        If Not szURL Is Nothing AndAlso szURL.Length > 0 Then
            SetURL(szURL)
        End If

    End Sub

    Public Function SetURL(ByVal szURL As String) As String

        Dim szResult As String = String.Empty
        ' Text beginning with "www" in any letter case gets a scheme prefix, because System.Uri
        ' rejects a string with no scheme. An empty string skips this check, and the Uri
        ' constructor below then fails.
        If szURL.Length > 0 AndAlso Mid(szURL, 1, 3).ToLower = "www" Then
            szURL = "Http://" & szURL
        End If

        Try
            ' The result is an empty string on success, or the exception message on failure. The
            ' address box is updated only when the Uri was built and assigned.
            Me.WebKitBrowser1.Url = New System.Uri(szURL)
            Me.txtUrl.Text = szURL
        Catch ex As System.Exception
            szResult = ex.Message
        End Try

        Return szResult

    End Function

    Private Sub DoCloseForm()
        If Not Me.m_objProc Is Nothing Then
            Try
                ' Kill can throw if the keyboard process has already exited. The handle is still
                ' disposed and cleared afterwards.
                m_objProc.Kill()
            Catch ex As System.Exception
                'probably no OSK anyway
            End Try
            m_objProc.Dispose()
            m_objProc = Nothing
        End If

        If Not Me.WebKitBrowser1 Is Nothing Then
            Try
                Me.WebKitBrowser1.Stop()
            Catch ex As System.Exception
                'not really too bothered
            End Try
            Try
                Me.WebKitBrowser1.Dispose()
            Catch ex As System.Exception
                'not really too bothered
            End Try
            ' Clearing the reference makes a second call to DoCloseForm skip the browser cleanup.
            Me.WebKitBrowser1 = Nothing
        End If

        MemoryManagement.FlushAllMemory()
        Me.Close()

    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        ' Only the user key, which is labelled Exit in embedded mode, closes the form.
        If e.ButtonKey.IsUserKey Then
            DoCloseForm()
        End If
    End Sub


    Private Sub btnGo_OnButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.OnButtonClick
        Try
            ' Unlike SetURL, the typed text is not given a scheme prefix. Text that does not parse
            ' is ignored, and the current page stays loaded.
            Me.WebKitBrowser1.Url = New System.Uri(txtUrl.Text)
        Catch ex As System.Exception
            'user may've enter a dud uRL
        End Try
    End Sub

    Private Sub btnLeft_OnButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeft.OnButtonClick
        Me.WebKitBrowser1.GoBack()
        Me.txtUrl.Text = Me.WebKitBrowser1.Url.ToString
    End Sub

    Private Sub btnRight_OnButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRight.OnButtonClick
        Me.WebKitBrowser1.GoForward()
        Me.txtUrl.Text = Me.WebKitBrowser1.Url.ToString
    End Sub

    Private Sub frmWebBrowse_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        DoCloseForm()
    End Sub

End Class
