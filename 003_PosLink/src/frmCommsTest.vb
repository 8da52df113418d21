' Lets the user pick a till and then repeatedly tests a TCP connection to it on a background
' thread, logging each attempt in a one-column list view. btnStart_Click turns the selected entry
' into a terminal record and starts DoWork once. DoWork loops while m_bRunning is set: it
' connects, times the connect and disconnects. UpdateStatus hands each message to the UI thread,
' and cancelling clears m_bRunning so the loop and further updates stop.
Imports System.Threading
Imports EposDatabase
Imports EposComms
Imports CustomControl

Public Class frmCommsTest
    Private m_rstIRC As cIRCFile = New cIRCFile
    Private m_objCheckThread As Thread = Nothing
    ''' <summary>
    ''' Shared by the UI thread and the worker. Clearing it ends the DoWork loop after its current
    ''' attempt and suppresses further list updates.
    ''' </summary>
    Private m_bRunning As Boolean = True
    Private m_objCheckECR As cECRRec = Nothing
    Private m_objClient As cTCPClient2 = New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_rstIRC.InitCombo(comTills, String.Empty, -1, Nothing)


        ' A single wide Status column holds one row per message that UpdateStatus adds.
        Dim newCol As ColumnHeader
        newCol = New ColumnHeader
        newCol.Text = "Status"
        newCol.Width = 400
        ListView1.Columns.Add(newCol)

    End Sub

    Private Sub frmCommsTest_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        m_bRunning = False
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim lngIRCNumber As Integer = 0
        Dim objSelected As ComboBoxExItem = comTills.SelectedItem
        If objSelected IsNot Nothing Then
            ' With no selection the number stays at zero, and a non-positive number starts
            ' nothing.
            lngIRCNumber = CInt(objSelected.ItemData)
        End If

        If lngIRCNumber > 0 Then
            m_objCheckECR = cIRCFile.FindTerminal(lngIRCNumber, gblOptions.cThisECR)
            If m_objCheckECR IsNot Nothing Then
                ' Only one worker is ever created. A later click only replaces m_objCheckECR, and
                ' the running loop reads that field on its next pass.
                If m_objCheckThread Is Nothing Then
                    m_objCheckThread = New Thread(AddressOf DoWork)
                    m_objCheckThread.Start()
                End If
            End If
        End If
    End Sub

    Private Sub DoWork()
        While m_bRunning
            If m_objCheckECR IsNot Nothing Then
                UpdateStatus("Connecting To: " & m_objCheckECR.IPAddress, False)
                Dim lngStart As Integer = Environment.TickCount
                If m_objClient.Connect(m_objCheckECR, 16000) = True Then
                    Dim lngEnd As Integer = Environment.TickCount
                    If m_objClient.ConnectedWithPingBack = True Then
                        ' The elapsed milliseconds of the Connect call; for example, a start of
                        ' 1000 and an end of 1250 give "Connected (250) ms".
                        Dim lngTotal As Integer = lngEnd - lngStart
                        UpdateStatus("Connected (" & lngTotal & ") ms", False)
                        ' Pauses only after a successful ping back, so failed attempts retry at
                        ' once.
                        If m_bRunning = True Then Thread.Sleep(500)
                    Else
                        UpdateStatus("Ping Back Failed", True)
                    End If
                Else
                    UpdateStatus("Failed To Connect", True)
                End If
                ' Runs after every attempt, whether it succeeded or failed, so each pass opens a
                ' fresh connection.
                m_objClient.Disconnect()
            End If
        End While
    End Sub

    Private Delegate Sub DelegateUpdateStatus(ByVal szText As String, ByVal berror As Boolean)
    Public Sub UpdateStatus(ByVal szText As String, ByVal berror As Boolean)
        If m_bRunning = True Then
            ' DoWork calls this off the UI thread, so it calls itself again through Invoke. That
            ' second call finds InvokeRequired false and adds the item.
            If ListView1.InvokeRequired Then
                Dim d As New DelegateUpdateStatus(AddressOf UpdateStatus)
                Try
                    ListView1.Invoke(d, New Object() {szText, berror})
                Catch ex As Exception

                End Try
            Else
                Dim newItem As ListViewItem = New ListViewItem
                newItem.Text = szText
                If berror = True Then newItem.ForeColor = Color.Red Else newItem.ForeColor = Color.Black

                ListView1.Items.Add(newItem)
                Dim lngNewIndex As Integer = ListView1.Items.Count - 1
                ListView1.EnsureVisible(lngNewIndex)
            End If
        End If
    End Sub

End Class
