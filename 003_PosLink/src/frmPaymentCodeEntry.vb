' Shows a popup where the operator keys in a payment code for the displayed licence and serial
' number, while a background thread polls a licence web service. Loading the form starts the
' polling thread, and every way out (OK, Enter, Cancel or the thread itself) passes through
' CloseForm, which clears the shared running flag. The thread closes the form itself when the
' server reports the licence disabled, confirms a payment code, or sends licence data that is
' written successfully. Callers tell these outcomes apart afterwards through ReturnString,
' LicenceDisabled and UpdateSerial.
Imports EposDatabase
Imports CustomControl.OnScreenKeyboard

Public Class frmPaymentCodeEntry
    Inherits frmPopupBase

    ''' <summary>
    ''' Shared between the UI thread and the polling thread: it is set on start and cleared by
    ''' StopCheckServer or by the loop itself once it decides to close.
    ''' </summary>
    Private m_bCheckServerRunning As Boolean
    Private m_objCheckServerThread As Threading.Thread = Nothing
    Private m_bUpdateSerial As Boolean = False
    Private m_bLicenceDisabled As Boolean = False

    Private Delegate Sub DelegateSetLED(ByVal bActive As Boolean)

    ''' <summary>
    ''' Called from both threads; off the UI thread it re-invokes itself through Invoke and swallows
    ''' any failure. The LED is lit only while the latest poll returned a result.
    ''' </summary>
    Public Sub SetLED(ByVal bActive As Boolean)
        If Me.InvokeRequired Then
            Dim d As New DelegateSetLED(AddressOf SetLED)
            Try
                Me.Invoke(d, New Object() {bActive})
            Catch ex As Exception
            End Try
        Else
            Led1.Active = bActive
        End If
    End Sub

    Public ReadOnly Property LicenceDisabled() As Boolean
        Get
            Return m_bLicenceDisabled
        End Get
    End Property


    Public ReadOnly Property UpdateSerial() As Boolean
        Get
            Return m_bUpdateSerial
        End Get
    End Property

    Private Sub frmPaymentCodeEntry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        StartCheckServer()
    End Sub

    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        ' Cancel returns "0", whereas a disabled licence leaves ReturnString empty.
        Me.ReturnString = "0"
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        ' Polling is stopped before the base class closes the form.
        StopCheckServer()
        MyBase.CloseForm(objResult)
    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        ReturnString = txtDisplay.Text
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Public Sub New(ByVal szSerialno As String, ByVal lLicenceNo As Long)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Label2.Text = cUsrTxt.Txt("Licence No") & ":"
        Me.Label3.Text = cUsrTxt.Txt("Serial No") & ":"
        Title = cUsrTxt.Txt("Enter Payment Code")
        lblSerialNo.Text = szSerialno
        lblLicenceNo.Text = lLicenceNo

        InputKeyboard1.ShowCaps = False
        InputKeyboard1.CapsLock = True
        InputKeyboard1.FocusControl = Me.txtDisplay

        If gblOptions.cThisECR IsNot Nothing Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepOnButtonPress)
        End If


        SetLED(False)
    End Sub

    Private Sub StartCheckServer()
        m_bCheckServerRunning = True
        ' The thread is created only once per form; a later call just sets the flag again and does
        ' not restart a thread that has already finished.
        If m_objCheckServerThread Is Nothing Then
            m_objCheckServerThread = New Threading.Thread(AddressOf CheckServer)
            m_objCheckServerThread.Name = "frmPaymentCodeEntry.CheckServer"
            m_objCheckServerThread.Start()
        End If
    End Sub

    Private Sub StopCheckServer()
        m_bCheckServerRunning = False
    End Sub

    ''' <summary>
    ''' The loop waits 5 s, then polls about every 10 s (20 sleeps of 500 ms). The flag is checked
    ''' on each sleep, so a stop takes effect within half a second unless a request is in progress.
    ''' </summary>
    Private Sub CheckServer()
        Dim objRequests As cEPOSFileImportRequests
        Dim objResult As cEPOSFileImportRequests.CheckLicenceResult = Nothing
        Dim eLicenceStatus As cEPOSFileImportRequests.LicenceStatus = cEPOSFileImportRequests.LicenceStatus.InternalError
        Dim bCloseForm As Boolean = False

        Threading.Thread.Sleep(5000)    '' Wait 5 seconds before first check
        objRequests = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        While m_bCheckServerRunning
            objResult = Nothing
            ' Until the options and licence info exist, objResult stays Nothing, so the LED goes
            ' off and the loop tries again on the next round.
            If cGlobalOptions.OptionsInitalized AndAlso gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.objLicenceInfo IsNot Nothing AndAlso m_bCheckServerRunning Then
                '' Get licence info
                objResult = objRequests.CheckLicenceFile(20, gblOptions.objLicenceInfo.m_lLicenceNo, gblOptions.objLicenceInfo.PcSerialNo, gblOptions.objLicenceInfo.m_bPayCodeEntered, gblOptions.objLicenceInfo.Paycode, gblOptions.szVersionString, gblOptions.objLicenceInfo.DaysToExpire, gblOptions.objLicenceInfo.m_bExtraCodeEntered, gblOptions.objLicenceInfo.PCSerialNoGenMethod, gblOptions.objLicenceInfo.RemainingDays, gblOptions.bDotNet4Compatable, gblOptions.eTLS12Status)
            End If
            If objResult IsNot Nothing Then
                SetLED(True)
                ' Disabled takes priority: both later branches require Disabled to be False or
                ' bCloseForm to still be False, so neither can overwrite this outcome.
                If objResult.Disabled Then
                    Me.ReturnString = String.Empty
                    m_bCheckServerRunning = False
                    bCloseForm = True
                    m_bLicenceDisabled = True
                End If
                eLicenceStatus = objResult.Status
                ' The server reports a payment code that has not been recorded locally, so the
                ' returned key is generated from the PC serial rather than typed by the operator.
                If gblOptions.objLicenceInfo.m_bPayCodeEntered = False AndAlso eLicenceStatus = cEPOSFileImportRequests.LicenceStatus.PaymentCodeEntered AndAlso objResult.Disabled = False AndAlso m_bCheckServerRunning Then
                    Me.ReturnString = gblOptions.objLicenceInfo.CreateKey(gblOptions.objLicenceInfo.PcSerialNo)
                    m_bCheckServerRunning = False
                    bCloseForm = True
                End If
                If bCloseForm = False AndAlso objResult.FileLength > 0 AndAlso objResult.Data IsNot Nothing Then
                    ' If writing the data fails, nothing is flagged and polling simply continues.
                    If gblOptions.objLicenceInfo.WriteDataFromServer(gblOptions.szAppPath, objResult.Data) Then
                        m_bUpdateSerial = True
                        m_bCheckServerRunning = False
                        bCloseForm = True
                    End If
                End If
            Else
                SetLED(False)
            End If

            If m_bCheckServerRunning Then
                For iIdx As Integer = 1 To 20
                    If m_bCheckServerRunning Then Threading.Thread.Sleep(500) '' Wait half a second before checking again
                Next
            End If
        End While
        objRequests.Dispose()
        ' CloseForm runs on this polling thread, after the flag is already cleared.
        If bCloseForm Then CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As System.Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        ' The keyboard's Enter button behaves exactly like OK.
        ReturnString = txtDisplay.Text
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

End Class
