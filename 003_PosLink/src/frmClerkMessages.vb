' Lets a clerk browse, read, delete and compose messages, using three modes held in
' m_eMessageMode: the message list, one message being read, and a message being written. Each
' handler sets the mode and then calls FillView, which clears and rebuilds the list, shows or
' hides controls and redoes the layout. Inbox and Sent Items rows come from the ClerkMessages
' table, with each row's body in a text file under the ClerkMessages folder of the app path.
' OutBox shows the messages composed while the form is open. The records read, composed and
' deleted build up in three ArrayLists that code outside the form can read.
Imports EposDatabase
Imports CustomControl
Imports EposComms

Public Class frmClerkMessages
    ''' <summary>
    ''' Selects the branch FillView runs: the list of the current folder, one message wrapped into
    ''' rows, or the compose editor.
    ''' </summary>
    Private Enum eMessageMode
        eMessages = 1
        eRead = 2
        eNewMessage = 3
    End Enum

    ''' <summary>
    ''' Each value is stored as the ItemData of a folder row and read back with CByte in
    ''' lstFolders_ItemClicked, so its Byte base type has to match that conversion.
    ''' </summary>
    Private Enum eFolderItems As Byte
        eUnknown = 0
        eInbox = 1
        eSentItems = 2
        eOutBox = 3
    End Enum
    ''' <summary>
    ''' Set by the constructor and used only in the Inbox and Sent Items queries, so those folders
    ''' list only this clerk's rows.
    ''' </summary>
    Private m_lClerkNo As Long = 0
    Private m_eMessageMode As eMessageMode = eMessageMode.eMessages
    ''' <summary>
    ''' The list row whose ItemData is a cClerkMsgRec. It is set when a message is opened and
    ''' cleared when New Message is pressed in list mode. Reply prefill, the read view, Delete and
    ''' the form's Cancel all depend on whether it is Nothing.
    ''' </summary>
    Private m_objCurrentMessage As RoundedListview.RoundedListViewItem

    ''' <summary>
    ''' Returns the form's own list object, not a copy, so later additions show up through any
    ''' reference taken earlier.
    ''' </summary>
    Public ReadOnly Property MessagesRead() As ArrayList
        Get
            Return m_arrReadMessages
        End Get
    End Property

    Public ReadOnly Property MessagesToSend() As ArrayList
        Get
            Return m_arrMessagesToSend
        End Get
    End Property

    Public ReadOnly Property DeletedMessages() As ArrayList
        Get
            Return m_arrDeletedMessages
        End Get
    End Property
    ''' <summary>
    ''' All three lists are created with the form, so the properties above never return Nothing.
    ''' </summary>
    Private m_arrReadMessages As New ArrayList
    Private m_arrMessagesToSend As New ArrayList
    Private m_arrDeletedMessages As New ArrayList

    ''' <summary>
    ''' Cancel in the read view goes back to the folder list. In list mode it closes the form with a
    ''' Cancel result.
    ''' </summary>
    Private Sub lstMessages_OnCancelPressed(ByVal sender As Object, ByVal e As RoundedListview.RoundedListviewEventArgs) Handles lstMessages.OnCancelPressed
        Select Case m_eMessageMode
            Case eMessageMode.eRead
                m_eMessageMode = eMessageMode.eMessages
                FillView()
            Case Else
                CloseForm(Windows.Forms.DialogResult.Cancel)
        End Select
    End Sub
    ''' <summary>
    ''' Starts at Inbox to match the folder row that the Load handler selects.
    ''' </summary>
    Private m_eCurrentFolder As eFolderItems = eFolderItems.eInbox
    ''' <summary>
    ''' The clerk number is stored before InitializeComponent. SetControlFonts runs afterwards
    ''' because it needs the controls to exist.
    ''' </summary>
    Public Sub New(ByVal lClerkNo As Long)
        MyBase.New()
        m_lClerkNo = lClerkNo
        Call InitializeComponent()
        SetControlFonts()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole screen for the current mode and folder, then places the list, subject and
    ''' To controls to suit which of them are visible. Every mode change goes through here.
    ''' </summary>
    Private Sub FillView()

        Dim objItem As RoundedListview.RoundedListViewItem

        Dim objClerkMessages As New EposDatabase.cClerkMessage
        Dim objClerkMsgRec As EposDatabase.cClerkMsgRec

        ' Every call starts from an empty list with the folder list disabled. Only list mode turns
        ' the folder list back on, so folders can't be switched while reading or composing.
        lstMessages.ClearItems()
        lstFolders.Enabled = False
        InputKeyboard1.Visible = False

        ' Turned off here and turned on again only in the read branch, so Delete is offered only
        ' while a message is open.
        WantDeleteButton = False

        Select Case m_eMessageMode
            Case eMessageMode.eNewMessage

                lstMessages.Visible = False
                txtReplyMessage.Visible = True
                txtSubject.Visible = True
                WantExitButton = True
                WantOKButton = True
                WantAddNewButton = False
                btnTo.Visible = True
                txtTo.Visible = True
                lblSubJect.Visible = True
                InputKeyboard1.Visible = True
                txtReplyMessage.Text = String.Empty
                txtSubject.Text = String.Empty

                ' The body starts with one empty line so the new text goes above any quoted
                ' message.
                txtReplyMessage.Text = txtReplyMessage.Text & vbNewLine

                ' The current message is set only when Reply is pressed from the read view, and
                ' then the editor is prefilled. For example, subject "Stock" becomes "RE: Stock",
                ' To gets the sender's id, and a header block and the original lines are quoted
                ' below. From list mode the current message was cleared, so the editor stays
                ' blank.
                If m_objCurrentMessage IsNot Nothing Then
                    objClerkMsgRec = CType(m_objCurrentMessage.ItemData, cClerkMsgRec)
                    If objClerkMsgRec IsNot Nothing Then


                        txtSubject.Text = "RE: " & objClerkMsgRec.m_szSubject
                        txtTo.Text = objClerkMsgRec.m_szStockNetUSERID
                        If objClerkMsgRec.m_arrMessageLines IsNot Nothing Then

                            txtReplyMessage.Text = txtReplyMessage.Text & "----------------------------------------------------------------------------------------------" & vbNewLine
                            txtReplyMessage.Text = txtReplyMessage.Text & "From: " & objClerkMsgRec.m_szStockNetUSERID & vbNewLine
                            txtReplyMessage.Text = txtReplyMessage.Text & "Sent: " & objClerkMsgRec.m_dtDateTime & vbNewLine
                            txtReplyMessage.Text = txtReplyMessage.Text & "To: " & objClerkMsgRec.m_lClerkNo & vbNewLine
                            txtReplyMessage.Text = txtReplyMessage.Text & "Subject: " & objClerkMsgRec.m_szSubject & vbNewLine
                            txtReplyMessage.Text = txtReplyMessage.Text & vbNewLine
                            For Each szLine As String In objClerkMsgRec.m_arrMessageLines
                                txtReplyMessage.Text = txtReplyMessage.Text & szLine & vbNewLine
                            Next
                        End If
                    End If
                End If

            Case eMessageMode.eMessages

                lstMessages.Visible = True
                txtReplyMessage.Visible = False
                txtSubject.Visible = False
                WantExitButton = False
                WantOKButton = False
                btnTo.Visible = False
                txtTo.Visible = False
                lblSubJect.Visible = False
                lstFolders.Enabled = True

                lstMessages.ResizeColNo = 2

                ' In Sent Items the first column names the recipient. In the other folders it
                ' names the sender.
                If m_eCurrentFolder = eFolderItems.eSentItems Then
                    lstMessages.AddCol(1, 1, "XXXXXXXXXXXXXX", StringAlignment.Near, "To")
                Else
                    lstMessages.AddCol(1, 1, "XXXXXXXXXXXXXX", StringAlignment.Near, "From")
                End If
                lstMessages.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Subject")
                lstMessages.AddCol(3, 1, "dd/mm/yy hh:mm!", StringAlignment.Near, "Received")
                lstMessages.AddCol(4, 1, "READ!", StringAlignment.Near, "Read")
                lstMessages.ShowHeaders = True
                lstMessages.ItemPadding = 15
                ' Inbox takes rows with FromStockNet=1 and Sent Items takes rows with
                ' FromStockNet=0, newest first. OutBox builds no query, so the empty filter sends
                ' it to the in-memory branch below.
                Dim szFilter As String = String.Empty
                Select Case m_eCurrentFolder
                    Case eFolderItems.eInbox
                        szFilter = "Select * From ClerkMessages Where ClerkNo=" & m_lClerkNo & " And FromStockNet=1 Order By Received DESC"
                    Case eFolderItems.eSentItems
                        szFilter = "Select * From ClerkMessages Where ClerkNo=" & m_lClerkNo & " And FromStockNet=0 Order By Received DESC"
                End Select
                If szFilter.Length > 0 Then
                    ' Collects the IDs of rows whose text file is missing. They are deleted only
                    ' after the read loop has ended and the recordset is closed.
                    Dim arrMissing As New ArrayList
                    If objClerkMessages.Open(szFilter, True) Then
                        Do While Not objClerkMessages.EOF
                            ' The path is the app path joined directly to the ClerkMessages
                            ' folder, so szAppPath must end with a separator. For example,
                            ' FileName "abc" gives <AppPath>ClerkMessages\abc.Txt.
                            Dim szFileName As String = gblOptions.szAppPath & "ClerkMessages\" & objClerkMessages.StringValue("FileName") & ".Txt"
                            If cUtilities.FileExists(szFileName) Then
                                objClerkMsgRec = New cClerkMsgRec
                                objClerkMsgRec.LoadFile(szFileName)
                                ' Set after LoadFile, so the clerk number, read flag and ID shown
                                ' always come from the table row and not from the file.
                                objClerkMsgRec.m_lClerkNo = objClerkMessages.LongValue("ClerkNo")
                                objClerkMsgRec.m_bHasRead = objClerkMessages.BoolValue("HasRead")
                                objClerkMsgRec.m_lID = objClerkMessages.LongValue("ID")
                                objItem = New RoundedListview.RoundedListViewItem()
                                If m_eCurrentFolder = eFolderItems.eSentItems Then
                                    objItem.SetItem(1, 1, objClerkMsgRec.m_szStockNetUSERID)
                                Else
                                    objItem.SetItem(1, 1, objClerkMessages.Fields("FromUser"))
                                End If
                                objItem.SetItem(2, 1, objClerkMessages.Fields("Subject"))
                                objItem.SetItem(3, 1, cUtilities.FormatDateTime(CType(objClerkMessages.Fields("Received"), Date)))
                                ' Unread rows are shown bold with "No" in the Read column. Read
                                ' rows are normal weight with "Yes".
                                If objClerkMessages.BoolValue("HasRead") Then
                                    objItem.SetItem(4, 1, "Yes")
                                    objItem.SetRowBold(1, False)
                                Else
                                    objItem.SetRowBold(1, True)
                                    objItem.SetItem(4, 1, "No")
                                End If
                                ' The loaded record rides on the row, and opening, replying and
                                ' deleting read it back from ItemData.
                                objItem.ItemData = objClerkMsgRec
                                lstMessages.AddItem(objItem)
                            Else
                                arrMissing.Add(objClerkMessages.LongValue("ID"))
                            End If
                            objClerkMessages.MoveNext()
                        Loop
                    End If
                    objClerkMessages.Close()

                    ' Deletes rows whose file was missing, so later fills no longer find them.
                    For Each lID As Long In arrMissing
                        objClerkMessages.Execute("Delete From ClerkMessages Where ID=" & lID, True)
                    Next

                Else
                    ' OutBox rows come straight from m_arrMessagesToSend with no database access,
                    ' and their Read column is left empty.
                    If m_eCurrentFolder = eFolderItems.eOutBox Then

                        For Each objClerkMsgRec In m_arrMessagesToSend
                            objItem = New RoundedListview.RoundedListViewItem()
                            objItem.SetItem(1, 1, objClerkMsgRec.m_szStockNetUSERID)
                            objItem.SetItem(2, 1, objClerkMsgRec.m_szSubject)
                            objItem.SetItem(3, 1, objClerkMsgRec.m_dtDateTime)

                            objItem.ItemData = objClerkMsgRec
                            lstMessages.AddItem(objItem)
                        Next
                    End If
                End If
                AddNewButtonText = "New Message"
                WantAddNewButton = True

            ' Read mode shows one headerless column as wide as the list, with one row per wrapped
            ' line of the body.
            Case eMessageMode.eRead
                lstMessages.Visible = True
                txtReplyMessage.Visible = False
                txtSubject.Visible = True
                WantExitButton = False
                WantOKButton = False
                btnTo.Visible = False
                txtTo.Visible = False
                lblSubJect.Visible = True
                WantDeleteButton = True
                lstMessages.ItemPadding = 0
                lstMessages.AddCol(1, 1, lstMessages.Width, StringAlignment.Near, "")
                lstMessages.ShowHeaders = False
                If m_objCurrentMessage IsNot Nothing Then
                    objClerkMsgRec = CType(m_objCurrentMessage.ItemData, cClerkMsgRec)
                    If objClerkMsgRec IsNot Nothing Then

                        txtSubject.Text = objClerkMsgRec.m_szSubject

                        ' The stored lines are joined with single spaces before wrapping, so the
                        ' original line breaks are not kept. For example, {"Hello", "world"}
                        ' becomes "Hello world".
                        Dim szMessage As String = String.Empty
                        If objClerkMsgRec.m_arrMessageLines IsNot Nothing Then
                            For Each szLine As String In objClerkMsgRec.m_arrMessageLines
                                If szMessage.Length > 0 Then
                                    szMessage = szMessage & " "
                                End If
                                szMessage = szMessage & szLine
                            Next
                        End If

                        Dim objGraphics As System.Drawing.Graphics
                        objGraphics = CreateGraphics()
                        Dim Size As modColorFunctions.MeasureStringExtend_Struct = Nothing
                        ' The text is measured against the view width less 10, and each entry of
                        ' the returned arrLines becomes one list row.
                        Size = modColorFunctions.MeasureStringExtend(objGraphics, szMessage, lstMessages.Font, lstMessages.ViewWidth - 10, True)
                        If Size.arrLines IsNot Nothing Then

                            For Each szLine As String In Size.arrLines
                                objItem = New RoundedListview.RoundedListViewItem()
                                objItem.SetItem(1, 1, szLine)
                                lstMessages.AddItem(objItem)
                            Next
                        End If
                        ' The Graphics object from CreateGraphics is disposed here, after it has
                        ' been used for measuring.
                        objGraphics.Dispose()
                        objGraphics = Nothing


                        ' An unread message is marked read once. HasRead is set on its table row
                        ' and the record is added to m_arrReadMessages. The Contains check keeps
                        ' the same record from being added or updated twice.
                        If objClerkMsgRec.m_bHasRead = False Then
                            If Not m_arrReadMessages.Contains(objClerkMsgRec) Then
                                If objClerkMessages.Open("Select ID, HasRead From ClerkMessages Where ID=" & objClerkMsgRec.m_lID, False) Then
                                    If Not objClerkMessages.EOF Then
                                        objClerkMessages.SetFields("HasRead", True)
                                        objClerkMessages.Update()
                                    End If
                                End If
                                objClerkMessages.Close()
                                m_arrReadMessages.Add(objClerkMsgRec)
                            End If
                        End If
                    End If

                End If
                ' Reply is offered only for Inbox messages. For the other folders the Add New
                ' button is hidden while reading.
                If m_eCurrentFolder = eFolderItems.eInbox Then
                    AddNewButtonText = "Reply"
                    WantAddNewButton = True
                Else
                    WantAddNewButton = False
                End If
        End Select


        ' The list's top and height when neither the subject row nor the keyboard takes up space.
        Dim lTop As Integer = 47
        Dim lHeight As Integer = 453


        ' The keyboard is visible only while composing. Then the folder list is hidden, and the
        ' reply box spans the form with the folder list's left margin on both sides.
        If InputKeyboard1.Visible Then

            txtReplyMessage.Left = lstFolders.Left
            txtReplyMessage.Width = Me.Width - (txtReplyMessage.Left * 2)

            lstFolders.Visible = False
            btnTo.Left = lstFolders.Left
            lblSubJect.Left = lstFolders.Left

            txtTo.Left = btnTo.Left + btnTo.Width
            txtSubject.Left = lblSubJect.Left + lblSubJect.Width
            txtSubject.Width = Me.Width - txtSubject.Left - (lstFolders.Left * 2)
            txtTo.Width = txtSubject.Width
        Else
            ' In the other modes the list sits 2 pixels to the right of the folder list, and the
            ' To and subject rows line up with it.
            lstMessages.Left = lstFolders.Left + lstFolders.Width + 2
            lstFolders.Visible = True

            btnTo.Left = lstMessages.Left
            lblSubJect.Left = lstMessages.Left

            txtTo.Left = btnTo.Left + btnTo.Width
            txtSubject.Left = lblSubJect.Left + lblSubJect.Width
            txtSubject.Width = Me.Width - txtSubject.Left - (lstFolders.Left * 2)
            txtTo.Width = txtSubject.Width
        End If


        ' When the subject row shows, the list starts 2 pixels below the subject box and gives up
        ' the extra top offset, plus the keyboard height while composing. For example, with the
        ' subject box at top 47 and 30 high, the list top is 79 and its height is 453-32=421, or
        ' 221 with a 200-high keyboard.
        If lblSubJect.Visible Then
            lstMessages.Top = txtSubject.Top + txtSubject.Height + 2
            Dim lHeightRemoved As Integer = lstMessages.Top - lTop

            If InputKeyboard1.Visible Then
                lHeightRemoved += InputKeyboard1.Height
            End If

            lstMessages.Height = lHeight - lHeightRemoved
        Else
            lstMessages.Top = lTop
            lstMessages.Height = lHeight
        End If


    End Sub

    ''' <summary>
    ''' A message opens only from list mode. In the read view the rows are just lines of text.
    ''' </summary>
    Private Sub lstMessages_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstMessages.OnItemDoubleClicked
        If e.Item IsNot Nothing Then
            If m_eMessageMode = eMessageMode.eMessages Then
                m_eMessageMode = eMessageMode.eRead
                m_objCurrentMessage = e.Item
                FillView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pressing OK on a selected row opens it, the same as a double-click.
    ''' </summary>
    Private Sub lstMessages_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstMessages.OnOkPressed
        If e.Item IsNot Nothing AndAlso m_eMessageMode = eMessageMode.eMessages Then
            m_eMessageMode = eMessageMode.eRead
            m_objCurrentMessage = e.Item
            FillView()
        End If
    End Sub

    ''' <summary>
    ''' Adds the Inbox, OutBox and Sent Items rows, each tagged with its folder value, selects Inbox
    ''' to match m_eCurrentFolder, and then fills the first view.
    ''' </summary>
    Private Sub frmClerkMessages_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objItem As RoundedListview.RoundedListViewItem

        lstFolders.ClearItems()
        lstFolders.AddCol(1, 1, 300, StringAlignment.Near, "Folders")
        lstFolders.ShowHeaders = True
        lstFolders.ItemPadding = 15

        objItem = New RoundedListview.RoundedListViewItem()
        objItem.SetItem(1, 1, "Inbox")
        objItem.ItemData = eFolderItems.eInbox
        lstFolders.AddItem(objItem)

        objItem = New RoundedListview.RoundedListViewItem()
        objItem.SetItem(1, 1, "OutBox")
        objItem.ItemData = eFolderItems.eOutBox
        lstFolders.AddItem(objItem)

        objItem = New RoundedListview.RoundedListViewItem()
        objItem.SetItem(1, 1, "Sent Items")
        objItem.ItemData = eFolderItems.eSentItems
        lstFolders.AddItem(objItem)


        lstFolders.SelectItemFromItemData(eFolderItems.eInbox)

        FillView()
    End Sub


    ''' <summary>
    ''' From the list the current message is cleared, so a blank message is composed. From the read
    ''' view it is kept, so FillView prefills a reply.
    ''' </summary>
    Private Sub frmClerkMessages_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        If m_eMessageMode = eMessageMode.eMessages Then
            m_objCurrentMessage = Nothing
        End If
        m_eMessageMode = eMessageMode.eNewMessage
        FillView()
    End Sub

    ''' <summary>
    ''' Leaving the editor returns to the message it was replying to when there is one, and
    ''' otherwise to the list.
    ''' </summary>
    Private Sub frmClerkMessages_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        If m_objCurrentMessage Is Nothing Then
            m_eMessageMode = eMessageMode.eMessages
        Else
            m_eMessageMode = eMessageMode.eRead
        End If
        FillView()
    End Sub

    ''' <summary>
    ''' Works only in the read view. The record is added to m_arrDeletedMessages and taken out of
    ''' the OutBox list (ArrayList.Remove does nothing if it is absent). Then its table rows and its
    ''' text file are deleted, and the list is shown again.
    ''' </summary>
    Private Sub frmClerkMessages_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeleteButtonPressed
        If m_eMessageMode = eMessageMode.eRead Then
            If m_objCurrentMessage IsNot Nothing Then
                Dim objClerkMsgRec As EposDatabase.cClerkMsgRec = CType(m_objCurrentMessage.ItemData, cClerkMsgRec)
                If objClerkMsgRec IsNot Nothing Then
                    m_arrDeletedMessages.Add(objClerkMsgRec)
                    m_arrMessagesToSend.Remove(objClerkMsgRec)

                    Dim objClerkMessages As New EposDatabase.cClerkMessage
                    ' Rows are matched on clerk number and file name, with quotes doubled, so a
                    ' name such as O'Neil is written as O''Neil in the statement.
                    objClerkMessages.Execute("Delete From ClerkMessages Where ClerkNo=" & objClerkMsgRec.m_lClerkNo & " AND FileName='" & Replace(objClerkMsgRec.m_szFileName, "'", "''") & "'", True)
                    EposDatabase.cUtilities.DeleteFile(gblOptions.szAppPath & "ClerkMessages\" & objClerkMsgRec.m_szFileName & ".Txt")
                    m_eMessageMode = eMessageMode.eMessages
                    FillView()
                End If

            End If
        End If
    End Sub

    Private Sub frmClerkMessages_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' Only the compose mode saves anything. OK in other modes does nothing here.
        If m_eMessageMode = eMessageMode.eNewMessage Then
            ' Each CrLf ends a line. For
            ' example, "a" & vbNewLine & "b" gives "a" and "b".
            Dim arrLines As String() = txtReplyMessage.Text.Split(New String() {vbNewLine}, StringSplitOptions.None)
            Dim objClerkMessage As New cClerkMessage
            Dim objClerkMsgRec As New cClerkMsgRec
            objClerkMsgRec.m_szSubject = txtSubject.Text
            ' The sender is the clerk currently logged on, not the clerk number passed to the
            ' constructor.
            objClerkMsgRec.m_lClerkNo = gblOptions.objCurrentClerk.ClerkID
            objClerkMsgRec.m_bFromStockNet = False
            ' FromStockNet False matches the Sent Items query, and HasRead True keeps the row from
            ' being shown bold there.
            objClerkMsgRec.m_bHasRead = True
            objClerkMsgRec.m_bReceived = False
            objClerkMsgRec.m_dtDateTime = Date.Now
            ' A new GUID gives each message its own table row key and its own text file name.
            objClerkMsgRec.m_szFileName = Guid.NewGuid.ToString()
            objClerkMsgRec.m_szFrom = gblOptions.objCurrentClerk.Description
            objClerkMsgRec.m_szStockNetUSERID = txtTo.Text

            ' Grows m_arrMessageLines one slot at a time. The first ReDim creates the array and
            ' the later ones keep the earlier lines. Three split lines end up at indexes 0 to 2.
            For i As Integer = 0 To arrLines.Length - 1
                If i = 0 Then
                    ReDim objClerkMsgRec.m_arrMessageLines(i)
                Else
                    ReDim Preserve objClerkMsgRec.m_arrMessageLines(i)
                End If
                objClerkMsgRec.m_arrMessageLines(i) = arrLines(i)
            Next

            ' The record is queued for OutBox only when both the table insert and the file save
            ' succeed. Either way the form goes back to the list.
            If objClerkMessage.AddClerkMsg(objClerkMsgRec.m_lClerkNo, objClerkMsgRec, False) Then
                If objClerkMsgRec.SaveFile(gblOptions.szAppPath & "ClerkMessages\" & objClerkMsgRec.m_szFileName & ".Txt") Then
                    m_arrMessagesToSend.Add(objClerkMsgRec)
                End If
            End If

            m_eMessageMode = eMessageMode.eMessages

            FillView()

        End If
    End Sub

    ''' <summary>
    ''' The list is rebuilt only when a different folder is clicked. Clicking the current folder
    ''' again does nothing.
    ''' </summary>
    Private Sub lstFolders_ItemClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstFolders.ItemClicked
        If e.Item IsNot Nothing Then
            If CByte(e.Item.ItemData) <> m_eCurrentFolder Then
                m_eCurrentFolder = CType(CByte(e.Item.ItemData), eFolderItems)
                FillView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the web service for the user list and shows it with a Send toggle per user. Users
    ''' already named in txtTo are ticked. On OK, txtTo is replaced by the chosen user ids.
    ''' </summary>
    Private Sub btnTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTo.Click


        Dim objFileImporter As New cEPOSFileImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                        EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                        EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                        EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                        gblOptions.cThisECR, _
                                                        gblOptions.szAppPath, _
                                                        gblOptions.szVersionString, _
                                                        gblOptions.objProxyDetails)
        Dim objList As cEPOSFileImportRequests.UsersResult
        Dim colSelected As ArrayList = Nothing

        ' If the call returns nothing or no users, no dialog is shown and txtTo stays as it was.
        objList = objFileImporter.GetStockNetUsersList(gblOptions.objLicenceInfo.PcSerialNo)
        If objList IsNot Nothing AndAlso objList.Users IsNot Nothing AndAlso objList.Users.Count > 0 Then

            Dim objFrm As New frmListSelection
            Dim objItem As RoundedListview.RoundedListViewItem
            Dim objUser As cEPOSFileImportRequests.UserItem

            ' Entries are split on semicolons and compared trimmed and case-insensitively, so "ab;
            ' CD" ticks the users with ids ab and cd.
            Dim arrUsers() As String = txtTo.Text.Split(";")

            objFrm.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "User")
            objFrm.AddCol(2, "XXXXX", "Send")
            objFrm.SetToggleCol(2, "Send", "")
            objFrm.DisableDoubleClick = True

            For Each objUser In objList.Users
                objItem = New RoundedListview.RoundedListViewItem()
                objItem.SetItem(1, 1, objUser.Name)
                objItem.ItemData = objUser
                For Each szCurr As String In arrUsers
                    If Trim(szCurr).ToLower = objUser.UserID.ToLower Then
                        objItem.ToggleState = True
                    End If
                Next
                objFrm.AddItem(objItem)
            Next

            objFrm.ShowDialog()
            If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                colSelected = objFrm.SelectedItems
            End If

            objFrm.Dispose()
            objFrm = Nothing

        End If

        ' The importer is disposed whether or not a dialog was shown.
        objFileImporter.Dispose()
        objFileImporter = Nothing


        ' txtTo is rewritten only when at least one user was chosen. Each id is followed by a
        ' semicolon, giving for example "ab;cd;". Cancelling or choosing nobody leaves the old
        ' text.
        If colSelected IsNot Nothing AndAlso colSelected.Count > 0 Then
            txtTo.Text = String.Empty
            For Each objitem As RoundedListview.RoundedListViewItem In colSelected
                Dim objUser As cEPOSFileImportRequests.UserItem = DirectCast(objitem.ItemData, cEPOSFileImportRequests.UserItem)
                txtTo.Text = txtTo.Text & objUser.UserID & ";"
            Next
        End If
    End Sub

    ''' <summary>
    ''' The on-screen keyboard allows several lines for the body and one line for the subject and To
    ''' boxes.
    ''' </summary>
    Private Sub txtReplyMessage_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReplyMessage.GotFocus
        InputKeyboard1.MultiLine = True
    End Sub

    Private Sub lblSubJect_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSubJect.GotFocus, txtSubject.GotFocus
        InputKeyboard1.MultiLine = False
    End Sub

    Private Sub txtTo_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTo.GotFocus
        InputKeyboard1.MultiLine = False
    End Sub
End Class
