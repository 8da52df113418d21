Imports EposDatabase
Imports EposDatabase.cUtilities
Imports CustomControl
Imports System.IO

Public Class frmSaveAs

    ''' <summary>
    ''' Opens at the default folder if it exists, otherwise at the top of the app's drive.
    ''' </summary>
    Public Sub New(ByVal szDefaultDrive As String, ByVal szDefaultFolder As String, ByVal szDefaultFileName As String)
        InitializeComponent()

        ' put this in here so that we see the correct fonts inside the designer and 
        ' we can also reformat them at runtime to match the screen resolution
        SetControlFonts()

        '
        ' Build a list of all drives connected to this computer
        '
        comDrive.Items.Clear()
        ' The default drive and folder are joined. If that path does not exist, no default folder
        ' is opened and the drive list alone decides the start point.
        Dim szDefaultSearchLocation As String = szDefaultDrive & szDefaultFolder
        If cUtilities.DirectoryExists(szDefaultSearchLocation) = False Then
            szDefaultSearchLocation = String.Empty
        End If

        If szDefaultSearchLocation.Length > 0 AndAlso szDefaultDrive.Length = 0 Then
            szDefaultDrive = Path.GetPathRoot(szDefaultSearchLocation)
        End If

        '
        ' set the default file name
        '
        If szDefaultFileName.Length > 0 Then
            txtFileName.Text = szDefaultFileName
        End If

        Dim szAppPath As String = cUtilities.GetAppPath
        ' The app drive is the text before the first backslash, e.g. "C:\Pos\" gives "C:".
        Dim aryFolders() As String = szAppPath.Split(CChar("\"))
        Dim szCurAppDrive As String = aryFolders(0)

        Dim drives() As String = System.IO.Directory.GetLogicalDrives
        If drives IsNot Nothing Then
            For Each drive As String In drives
                Dim oItem As New ComboBoxExItem
                oItem.SetItem(1, drive)
                oItem.ItemData = drive
                comDrive.Items.Add(oItem)
                ' "C:" is found inside "C:\". If several drives match, the last one stays
                ' selected.
                If drive.IndexOf(szCurAppDrive) > -1 Then
                    comDrive.SelectedItem = oItem
                End If
            Next
        End If

        If comDrive.Items.Count > 0 Then
            Dim oSelItem As ComboBoxExItem = comDrive.SelectedItem
            If oSelItem Is Nothing Then
                ' nothing is currently selected so select the first drive
                comDrive.SelectFirstItem()
            End If

            ' Fills the folder list for the selected drive before any default folder replaces it
            ' below.
            OnChangeDrive()
        End If

        lstFolders.AddCol(1, 1, 500, StringAlignment.Near, "Folder")
        lstFolders.ItemPadding = 10
        lstFolders.ShowHeaders = True

        '
        ' if we have an existing default folder to search in re-set the current directory
        '
        If szDefaultSearchLocation.Length > 0 Then
            ' Drop the trailing backslash so GetDirectoryName returns the real parent, e.g.
            ' "D:\Data\" would give "D:\Data" but "D:\Data" gives "D:\".
            If szDefaultSearchLocation.EndsWith("\") = True AndAlso szDefaultSearchLocation <> Path.GetPathRoot(szDefaultSearchLocation) Then
                szDefaultSearchLocation = Mid(szDefaultSearchLocation, 1, szDefaultSearchLocation.Length - 1)
            End If
            Dim oItem As New RoundedListview.RoundedListViewItem
            oItem.ItemData = szDefaultSearchLocation
            onChangeFolder(oItem)
        End If
    End Sub

    Private Sub onChangeFolder(ByVal objSelItem As RoundedListview.RoundedListViewItem)
        If objSelItem IsNot Nothing Then
            ' get an array of all directories that are in THIS directory. We only 
            ' allow the user to select files in the current directory they have
            ' navigated to. They can also navigate UP 1 level at a time to find the
            ' file they want to select
            lstFolders.ClearItems()

            Dim aryDirectories() As String = GetDirectories(CStr(objSelItem.ItemData), "")


            ' Add a shortcut so can skip to the parent folder of this folder
            Dim szParentDir As String = System.IO.Path.GetDirectoryName(CStr(objSelItem.ItemData))
            ' GetDirectoryName returns Nothing for a drive root, so no ".." entry is added there.
            If szParentDir Is Nothing Then szParentDir = String.Empty
            If szParentDir.Length > 0 Then
                Dim oItem As New RoundedListview.RoundedListViewItem
                oItem.SetItem(1, 1, "..")
                oItem.ItemData = szParentDir
                lstFolders.AddItem(oItem)
            End If


            ' set the current directory
            m_szCurrentDir = CStr(objSelItem.ItemData)
            ' PopulateFolderList reads SelectedFolder, so m_szCurrentDir must be set before this
            ' call.
            PopulateFolderList()
        End If
    End Sub
    Private Sub OnChangeDrive()
        ' get an array of top level directories
        Dim objSelItem As CustomControl.ComboBoxExItem = comDrive.SelectedItem
        If objSelItem IsNot Nothing Then
            ' An empty current folder makes SelectedFolder fall back to the drive root.
            m_szCurrentDir = String.Empty
            m_szCurrentDrive = CStr(objSelItem.ItemData)
        End If
        lstFolders.ClearItems()
        PopulateFolderList()

    End Sub
    Private Sub PopulateFolderList()
        Dim aryDirectories() As String = GetDirectories(SelectedFolder, "")
        lstFolders.SetHeaderText(1, SelectedFolder)
        If aryDirectories IsNot Nothing Then
            For Each szDirectory As String In aryDirectories
                Dim szFolder As String = System.IO.Path.GetFileName(szDirectory)
                ' Names starting with "$" are not listed.
                If szFolder.StartsWith("$") = False Then
                    Dim oItem As New RoundedListview.RoundedListViewItem
                    oItem.SetItem(1, 1, szFolder)
                    ' ItemData holds the full path that a double-click navigates to.
                    oItem.ItemData = szDirectory
                    lstFolders.AddItem(oItem)
                End If
            Next
        End If
    End Sub

    Private m_szCurrentDir As String = String.Empty
    Private m_szCurrentDrive As String = String.Empty

    ''' <summary>
    ''' The folder being viewed, or the drive root when no folder has been entered.
    ''' </summary>
    Public ReadOnly Property SelectedFolder() As String
        Get
            Dim szTarget As String
            If m_szCurrentDir.Length = 0 Then
                szTarget = m_szCurrentDrive
            Else
                szTarget = m_szCurrentDir
            End If

            Return szTarget
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when no name has been typed. The name is not checked here.
    ''' </summary>
    Public ReadOnly Property SelectedFileName() As String
        Get
            Dim szFileNameS As String = String.Empty
            If txtFileName.Text.Length > 0 Then
                szFileNameS = txtFileName.Text
            End If
            Return szFileNameS
        End Get
    End Property

    Private Sub frmSaveAs_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub lstFolders_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstFolders.OnItemDoubleClicked
        onChangeFolder(lstFolders.SelectedItem())
    End Sub

    Private Sub frmSaveAs_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub comDrive_SelectedValueChanged(sender As System.Object, e As System.EventArgs) Handles comDrive.SelectedValueChanged
        OnChangeDrive()
    End Sub
End Class
