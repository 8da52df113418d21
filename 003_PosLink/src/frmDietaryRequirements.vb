' Edits one DietaryRequirements row, identified by its Offset column. The constructor fills the
' image combo with a "<NO IMAGE>" entry and then the recognised image files in the Keyboard
' folder. LoadRecord stores the offset, then either copies the row into the controls or sets
' defaults for a new row. SaveRecord queries the same offset again and writes the controls back,
' editing or adding as needed. The OK and Delete events call SaveRecord and DeleteRecord, and both
' act on the offset that LoadRecord set, so LoadRecord must run first.
Imports EPOSDatabase
Public Class frmDietaryRequirements
    ''' <summary>
    ''' One recordset is reused by every call; LoadRecord and SaveRecord each open it and close it
    ''' again before returning.
    ''' </summary>
    Private m_rstDietaryRequirements As New EposDatabase.cDietaryRequirements

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim szImageFile As String
        Dim szFiles() As String

        'Fill the combo box with bitmap files on the server.
        Dim myItem As CustomControl.ComboBoxExItem
        ' This first entry lets the user choose no image; its empty ItemData is what SaveRecord
        ' writes to ImageFileName.
        myItem = New CustomControl.ComboBoxExItem
        myItem.SetItem(1, "<NO IMAGE>")
        myItem.ItemData = ""
        comImage.Items.Add(myItem)


        ' The folder option is joined straight onto "Keyboard", so it must end with a separator:
        ' "C:\Img\" gives "C:\Img\Keyboard".
        If IO.Directory.Exists(gblOptions.szImageFolders & "Keyboard") Then
            szFiles = EposDatabase.cUtilities.GetFilesEx(gblOptions.szImageFolders & "Keyboard", "*.*")
            If szFiles IsNot Nothing Then
                For Each szImageFile In szFiles
                    ' Files of unknown type are skipped, and only the bare file name is kept as
                    ' both text and item data.
                    If CustomControl.cFileItem.GetFileType(szImageFile) <> CustomControl.cFileItem.eFileType.ftUnknown Then
                        myItem = New CustomControl.ComboBoxExItem
                        myItem.SetItem(1, IO.Path.GetFileName(szImageFile))
                        myItem.ItemData = IO.Path.GetFileName(szImageFile)
                        comImage.Items.Add(myItem)
                    End If
                Next
            End If
        End If
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Removes the row by offset, then drops the cache entry stored under that same offset.
        DeleteRecord = m_rstDietaryRequirements.DeleteALL("Offset = " & m_lCurrentOffset)
        m_rstDietaryRequirements.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' A matching row is edited; otherwise AddNew is used. If the query itself fails, nothing
        ' is written and False is returned.
        If m_rstDietaryRequirements.Open("Select * From DietaryRequirements Where Offset = " & m_lCurrentOffset, False) Then
            If Not m_rstDietaryRequirements.EOF Then
                m_rstDietaryRequirements.Edit()
            Else
                ' A new row gets its Offset set here because it is the key every query filters on.
                m_rstDietaryRequirements.AddNew()
                'if ive added the record then i am in edit mode
                m_rstDietaryRequirements.SetFields("Offset", m_lCurrentOffset)
            End If

            m_rstDietaryRequirements.SetFields("Description", txtDescription.Text)
            m_rstDietaryRequirements.SetFields("ImageFileName", comImage.SelectedItemData)
            m_rstDietaryRequirements.SetFields("InUse", chkInUse.Checked)
            m_rstDietaryRequirements.SetFields("AppliesToAll", chkAppliesToAll.Checked)
            ' The result is Update's outcome; Close below runs whichever branch was taken.
            SaveRecord = m_rstDietaryRequirements.Update()
        Else
            SaveRecord = False
        End If
        m_rstDietaryRequirements.Close()
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' The offset is kept even when no row exists, so a later save creates the row under this
        ' number.
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstDietaryRequirements.Open("Select * From DietaryRequirements Where Offset = " & m_lCurrentOffset, False) Then
            LoadRecord = True
            If Not m_rstDietaryRequirements.EOF Then
                txtDescription.Text = m_rstDietaryRequirements.StringValue("Description")
                ' Selects the combo entry whose item data equals the stored name, the same value
                ' SaveRecord reads back.
                comImage.SelectedItemData = m_rstDietaryRequirements.StringValue("ImageFileName")
                chkInUse.Checked = m_rstDietaryRequirements.BoolValue("InUse")
                chkAppliesToAll.Checked = m_rstDietaryRequirements.BoolValue("AppliesToAll")
            Else
                chkInUse.Checked = True
                DELETEButtonVisible = False
            End If
        Else
            ' If the query fails, LoadRecord keeps its default of False.
            DELETEButtonVisible = False
        End If
        m_rstDietaryRequirements.Close()
    End Function


    ''' <summary>
    ''' The Boolean results of DeleteRecord and SaveRecord are ignored by these handlers.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class
