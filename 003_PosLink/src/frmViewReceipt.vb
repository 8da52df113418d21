' Previews a print document in a report view and, on request, pings the master terminal from a
' background thread to drive a status LED. Load draws the preview and sets m_bOpen; only after
' that does the ping loop start pinging. OK and Cancel clear m_bRunning, which ends the loop on
' its next pass. LED updates from the worker thread are marshalled to the form's thread by SetLED.
Imports System.Threading

Public Class frmViewReceipt
    Dim m_ButtonColour As Color
    Dim m_bShowPrintButton As Boolean
    Dim m_objPrintDoc As PosLink.cPrintDocument
    Dim m_iSingleCharWidth As Single
    Dim m_objCheckMasterThread As Thread = Nothing
    ''' <summary>
    ''' Stays False until Load has drawn the preview, so the ping thread may run for a while without
    ''' pinging.
    ''' </summary>
    Dim m_bOpen As Boolean = False

    ''' <summary>
    ''' Scrolling through the receipt counts as activity for the dialog.
    ''' </summary>
    Private Sub ReportView1_OnScroll(sender As Object, e As System.EventArgs) Handles ReportView1.OnScroll
        ResetActivity()
    End Sub

    ''' <summary>
    ''' Read by the ping thread on each pass; once False the loop exits, at most about one second
    ''' plus one ping later.
    ''' </summary>
    Private m_bRunning As Boolean = True

    Public Sub New(ByVal objPrintDoc As cPrintDocument, ByVal bPingMaster As Boolean, ByVal bShowPrintButton As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.Title = EposDatabase.cUsrTxt.Txt("View Receipt")
        Me.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
        m_ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        m_bShowPrintButton = bShowPrintButton
        m_objPrintDoc = objPrintDoc

        Me.ReportView1.Font = CustomControl.cFonts.GetFont("Courier New", 8, FontStyle.Regular)
        Dim sStr As String = String.Empty
        sStr = sStr.PadLeft(52, "X"c)

        Me.ReportView1.DefaultTextColor = EposDatabase.cGlobalOptions.GetOption.JournalTextColour
        Me.ReportView1.BackColor = EposDatabase.cGlobalOptions.GetOption.JournalBackGroundColour


        Dim fWidth As Single = Me.ReportView1.GetCharWidth(sStr, -1, FontStyle.Regular)
        ' The measured width of the 52-character string is divided by 47 to give the per-character
        ' width passed to Preview; for example, 376 pixels gives 8.
        m_iSingleCharWidth = fWidth / 47

        WantPrintButton = m_bShowPrintButton

        If bPingMaster = True Then
            ledMasterStatus.Visible = True
            ' The thread is started here, before Load, which is why the loop waits on m_bOpen.
            m_objCheckMasterThread = New Threading.Thread(AddressOf PingMaster)
            m_objCheckMasterThread.Name = "frmViewReceipt.PingMaster"
            m_objCheckMasterThread.Start()
        Else
            ledMasterStatus.Visible = False
        End If

    End Sub

    Public Sub SetLED(ByVal bActive As Boolean)
        ' Calls from the ping thread are re-invoked on the form's thread before ledMasterStatus is
        ' touched.
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSetLED(AddressOf SetLED)
            Try
                ' Any exception from Invoke is ignored, so a ping that finishes while the form is
                ' closing does not throw on the worker thread.
                Me.Invoke(d, New Object() {bActive})
            Catch ex As Exception
            End Try
        Else
            ledMasterStatus.Active = bActive
        End If
    End Sub
    Private Delegate Sub DelegateSetLED(ByVal bActive As Boolean)

    Private Sub PingMaster()
        Dim objPing As New EposDatabase.cPingUtil
        Dim cECR As EposDatabase.cECRRec = Nothing
        cECR = PosLink.cTracking.MasterTerminal
        ' With no master terminal the thread ends immediately and the LED keeps its initial state.
        If cECR Is Nothing = False Then
            Do Until m_bRunning = False
                If m_bOpen = True Then
                    If objPing.PingIP(cECR.IPAddress, 100, 32, 32).Status = EposDatabase.NativeMethods.ICMPStatusEnum.Success Then
                        SetLED(True)
                    Else
                        SetLED(False)
                    End If
                End If
                ' The one-second sleep sets both the ping rate and how quickly m_bRunning is
                ' noticed.
                Threading.Thread.Sleep(1000)
            Loop
        End If
        System.Threading.Thread.Sleep(0)
    End Sub

    Public Property ShowMasterStatus() As Boolean
        Get
            Return ledMasterStatus.Visible
        End Get
        Set(value As Boolean)
            ledMasterStatus.Visible = value
        End Set
    End Property

    Private Sub frmviewTrans_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' The preview is drawn before m_bOpen is set, so pings start only once the receipt is on
        ' screen.
        m_objPrintDoc.Preview(ReportView1, 8, m_iSingleCharWidth)
        m_bOpen = True
    End Sub


    Private Sub frmViewReceipt_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ' Clearing the flag before CloseForm lets the ping loop stop on its own.
        m_bRunning = False
        CloseForm(DialogResult.Cancel)
    End Sub


    Private Sub frmViewReceipt_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        m_bRunning = False
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmViewReceipt_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        If m_objPrintDoc Is Nothing = False Then
            m_objPrintDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR)
        End If
    End Sub
End Class
