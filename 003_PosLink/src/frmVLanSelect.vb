' Runs a repeated VLAN scan on a background thread and lists each distinct VLAN that replies, so
' the user can pick one for a caller-supplied control. The constructor sets up the list and title.
' Load builds a copy of this ECR's identity, creates a cUDPSender for the scan job and starts the
' thread. StartScan calls RunJob every 500 ms. Replies arrive through DataRecieved, are
' de-duplicated and passed to the list on the UI thread. Every way of closing goes through
' CloseThreads, which stops the loop, aborts the thread, closes the socket and unhooks the
' handler.
#Region " Imports "

Imports System.ComponentModel
Imports EposDatabase
Imports System.Threading.Thread
Imports System.Threading
Imports EposComms
Imports EposDatabase.cECRRec


#End Region

Public Class frmVLanSelect

#Region " Declarations "

    ''' <summary>
    ''' Receives the chosen VLAN text. If it is Nothing, a selection only sets DialogResult.
    ''' </summary>
    Private m_Control As Control
    Delegate Sub AddListBoxItemDelegate(ByVal szIP As String, ByVal szItemData As String)
    Delegate Sub UpDateTitleDelegate(ByVal szText As String)
    Private m_bRunning As Boolean = False
    ''' <summary>
    ''' Bound to StartScan when the form is built and started once in Load. A Thread cannot be
    ''' restarted, so a form instance scans only once.
    ''' </summary>
    Private m_ScanThread As New Thread(AddressOf StartScan)
    Private m_objBroadCastClient As cUDPSender
    ''' <summary>
    ''' Used as a set of reply strings already listed; values are always Nothing. For example, two
    ''' replies carrying "5" produce one row, "Vlan 5".
    ''' </summary>
    Private m_arrGotLans As Hashtable = New Hashtable


#End Region

#Region " Form Events "
    Private Sub frmEnquiry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DialogResult = Windows.Forms.DialogResult.None
        Dim objTempECR As New cECRRec()
        ' Copies this ECR's address, description and number, but with VLan fixed at 0.
        objTempECR.VLan = 0
        objTempECR.IPAddress = gblOptions.cThisECR.IPAddress
        objTempECR.BroadcastAddress = gblOptions.cThisECR.BroadcastAddress
        objTempECR.Description = gblOptions.cThisECR.Description
        objTempECR.EcrNo = gblOptions.cThisECR.EcrNo

        m_objBroadCastClient = New cUDPSender(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.IR_ScanForVLans,
        String.Empty, objTempECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OptionLocalLan), 11000, 12000)
        m_objBroadCastClient.IgnoreVlan = True
        AddHandler m_objBroadCastClient.DataRecieved, AddressOf m_UDPServer_DataRecieved
        m_bRunning = True
        m_ScanThread.Start()
    End Sub
    Private Sub m_UDPServer_DataRecieved(ByVal sender As Object, ByVal e As cUDPSender.UDPSenderEventArgs)
        ' Replies with no endpoint or packet, or with any other job code, are ignored.
        If e.RemoteEndPoint IsNot Nothing AndAlso e.Packet IsNot Nothing Then
            If e.Packet.JobCode = cUDPSender.eIRCJobTypes.IR_ScanForVLans Then
                ' The row shows "Vlan " plus the reply string, while ItemData keeps the raw string
                ' that is later written to m_Control.
                If Not m_arrGotLans.ContainsKey(e.Packet.DataString) Then
                    AddListBoxItem("Vlan " & e.Packet.DataString, e.Packet.DataString)
                    m_arrGotLans.Add(e.Packet.DataString, Nothing)
                End If

            End If
        End If

    End Sub
    Private Sub StartScan()
        ' Loops until CloseThreads clears m_bRunning, giving about two scan attempts per second.
        ' Exceptions from RunJob are swallowed so one failed send does not end the scan.
        While m_bRunning
            If Not m_objBroadCastClient Is Nothing Then
                Try
                    m_objBroadCastClient.RunJob(Nothing)
                Catch ex As Exception

                End Try
            End If
            Sleep(500)
        End While
    End Sub
    Public Sub AddListBoxItem(ByVal szIP As String, ByVal szItemData As String)
        ' Called from the receive path, which may be off the UI thread. The method re-invokes
        ' itself on the listview's thread. Invoke errors are swallowed, for example once the form
        ' is gone.
        If RoundedListview1.InvokeRequired Then
            Dim d As New AddListBoxItemDelegate(AddressOf AddListBoxItem)
            Try
                RoundedListview1.Invoke(d, New Object() {szIP, szItemData})
            Catch ex As Exception

            End Try


        Else
            Dim objItemTemptem As New CustomControl.RoundedListview.RoundedListViewItem
            ' Column 1 is the only column, added by AddCol in the constructor.
            objItemTemptem.SetItem(1, 1, szIP)
            objItemTemptem.ItemData = szItemData
            RoundedListview1.AddItem(objItemTemptem)
            RoundedListview1.SafeInvalidate()
        End If
    End Sub
    Public Sub UpDateTitle(ByVal szText As String)
        If Me.InvokeRequired Then
            Dim d As New UpDateTitleDelegate(AddressOf UpDateTitle)
            Try
                Me.Invoke(d, New Object() {szText})
            Catch ex As Exception
            End Try
        Else
            Me.Title = szText
        End If
    End Sub
    Public Sub New(ByVal szControl As Control)
        ' this call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization stuff after InitializeComponent().
        m_Control = szControl
        ' A single 220-wide, left-aligned column with an empty header.
        RoundedListview1.AddCol(1, 1, 220, Drawing.StringAlignment.Near, "")
        RoundedListview1.ItemPadding = 10

        If Not gblOptions.cThisECR Is Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)

        End If
        ' Called before the form has a handle, so InvokeRequired is false here and the title is
        ' set directly.
        UpDateTitle("Select VLan")
        StartPosition = FormStartPosition.CenterParent

    End Sub
#End Region

#Region " RoundedListview1 Events "

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseThreads()
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If Not e.Item Is Nothing Then
            ' A double-click on an item with no ItemData leaves the form open and the scan
            ' running.
            If CStr(e.Item.ItemData) Is Nothing Then
                Exit Sub
            End If
            If Not m_Control Is Nothing Then
                m_Control.Text = e.Item.ItemData

            End If
            CloseThreads()
            DialogResult = Windows.Forms.DialogResult.Cancel

            Me.Close()

        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        ' OK closes the form whenever an item is given, but the control's text changes only if
        ' that item has ItemData.
        If Not e.Item Is Nothing Then
            If Not e.Item.ItemData Is Nothing Then
                If Not m_Control Is Nothing Then
                    m_Control.Text = e.Item.ItemData

                End If
            End If
            CloseThreads()
            DialogResult = Windows.Forms.DialogResult.OK

            Me.Close()
        End If
    End Sub

#End Region

#Region " Methods "

    Private Sub CloseThreads()
        ' The flag is cleared first so the loop would end on its own. The thread is then aborted
        ' and the socket closed. Removing the handler stops late replies from reaching the list,
        ' and setting the sender to Nothing also trips the null check in StartScan.
        m_bRunning = False
        EposDatabase.cUtilities.ThreadAbort(m_ScanThread)
        UpDateTitle("Scan Stopped")
        If Not m_objBroadCastClient Is Nothing Then
            m_objBroadCastClient.CloseSocket()
            RemoveHandler m_objBroadCastClient.DataRecieved, AddressOf m_UDPServer_DataRecieved

            m_objBroadCastClient = Nothing
        End If
    End Sub

#End Region

End Class
