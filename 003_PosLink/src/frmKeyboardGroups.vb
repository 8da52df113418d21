' Edits one keyboard group row, keyed by GroupNo equal to the current offset, on a form built on
' frmProgramBase. The constructor fills the theme, font name, size and style combos. LoadRecord
' then fills the controls from the matching row, or from global defaults when none exists. The OK
' and Delete events call SaveRecord and DeleteRecord. m_lCurrentOffset, set in LoadRecord, is the
' shared key, so LoadRecord must run before a save or delete.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports CustomControl

Public Class frmKeyboardGroups
    Inherits frmProgramBase

    ''' <summary>
    ''' Shared by the load, save and delete methods; Find positions it on the row whose GroupNo
    ''' matches the current offset.
    ''' </summary>
    Private m_rstKeybGroups As New cKeyboardGroups

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Built so InitThemesCombo can fill comTheme; comTheme is the only form control passed in.
        Dim c As New cKeyboardSetupBase(cFunctions.ScreenType.ScreenTypeKeybGroup, Nothing, comTheme, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, cKeyboardHeadRec.eKeyBoardType.TypeKeybGroups, 0, Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Call c.InitThemesCombo()
        Dim fam As New EposDatabase.cFontFamily(gblOptions.szAppPath)
        fam.InitCombo(FontComboBox1)

        comFontSize.BeginUpdate()
        comFontSize.Items.Clear()
        ' Each item's data is the point size, which SaveRecord writes to KeybFontSize and
        ' LoadRecord reselects by value.
        comFontSize.AddCol(1, 100)
        comFontSize.Items.Add(New ComboBoxExItem("8", 8))
        comFontSize.Items.Add(New ComboBoxExItem("9", 9))
        comFontSize.Items.Add(New ComboBoxExItem("10", 10))
        comFontSize.Items.Add(New ComboBoxExItem("11", 11))
        comFontSize.Items.Add(New ComboBoxExItem("12", 12))
        comFontSize.Items.Add(New ComboBoxExItem("14", 14))
        comFontSize.Items.Add(New ComboBoxExItem("16", 16))
        comFontSize.Items.Add(New ComboBoxExItem("18", 18))
        comFontSize.Items.Add(New ComboBoxExItem("20", 20))
        comFontSize.Items.Add(New ComboBoxExItem("22", 22))
        comFontSize.Items.Add(New ComboBoxExItem("24", 24))
        comFontSize.Items.Add(New ComboBoxExItem("26", 26))
        comFontSize.Items.Add(New ComboBoxExItem("28", 28))
        comFontSize.Items.Add(New ComboBoxExItem("36", 36))
        comFontSize.Items.Add(New ComboBoxExItem("48", 48))
        comFontSize.Items.Add(New ComboBoxExItem("72", 72))
        comFontSize.EndUpdate()

        comFontStyle.BeginUpdate()
        comFontStyle.Items.Clear()
        comFontStyle.AddCol(1, 200)
        ' Data 0 for Regular and 1 for Bold is the value stored as KeybFontStyle.
        comFontStyle.Items.Add(New ComboBoxExItem("Regular", 0))
        comFontStyle.Items.Add(New ComboBoxExItem("Bold", 1))
        comFontStyle.EndUpdate()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Removes every row with GroupNo equal to the current offset, then drops that offset from
        ' the cache whatever DeleteAll returned; the result is DeleteAll's result.
        Dim bResult As Boolean
        ' delete the current record
        bResult = m_rstKeybGroups.DeleteAll("GroupNo = " & m_lCurrentOffset)
        ' remove it from the cache
        m_rstKeybGroups.RemoveCacheRec(m_lCurrentOffset)

        DeleteRecord = bResult
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An existing row is edited in place; otherwise a new row is added with its key set, e.g.
        ' offset 5 with no match adds a row with GroupNo 5.
        If m_rstKeybGroups.Find("GroupNo = " & CStr(m_lCurrentOffset), False) Then
            m_rstKeybGroups.Edit()
        Else
            m_rstKeybGroups.AddNew()
            m_rstKeybGroups.SetFields("GroupNo", m_lCurrentOffset)
        End If

        m_rstKeybGroups.SetFields("Description", txtDescription.Text)
        ' Colours are stored as ARGB integers, which LoadRecord turns back with Color.FromArgb.
        m_rstKeybGroups.SetFields("ButtonColour", btnButtonColour.Color.ToArgb)
        m_rstKeybGroups.SetFields("ButtonTextColour", btnButtonTextColour.Color.ToArgb)
        m_rstKeybGroups.SetFields("KeybTheme", comTheme.SelectedItemData)
        m_rstKeybGroups.SetFields("KeybFontSize", comFontSize.SelectedItemData)
        m_rstKeybGroups.SetFields("KeybFontStyle", comFontStyle.SelectedItemData)
        m_rstKeybGroups.SetFields("KeybFontName", FontComboBox1.SelectedItem)

        ' Update commits the row before Close; SaveRecord reports True without checking either
        ' call.
        m_rstKeybGroups.Update()
        m_rstKeybGroups.Close()

        SaveRecord = True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' Kept in the field so a later save or delete targets this same group.
        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstKeybGroups.Find("GroupNo = " & CStr(m_lCurrentOffset), False) = True Then
            txtDescription.Text = m_rstKeybGroups.Fields("Description")
            btnButtonColour.Color = Color.FromArgb(m_rstKeybGroups.Fields("ButtonColour"))
            btnButtonTextColour.Color = Color.FromArgb(m_rstKeybGroups.Fields("ButtonTextColour"))
            comTheme.SelectedItemData = m_rstKeybGroups.Fields("KeybTheme")
            comFontSize.SelectedItemData = m_rstKeybGroups.Fields("KeybFontSize")
            comFontStyle.SelectedItemData = m_rstKeybGroups.Fields("KeybFontStyle")
            FontComboBox1.SelectedItem = m_rstKeybGroups.Fields("KeybFontName")
        Else
            ' set default colours
            btnButtonColour.Color = cGlobalOptions.GetOption.m_ButtonColour
            ' For a new group the description and theme are not reset, so they keep whatever the
            ' controls already hold; size 12 matches an item in comFontSize.
            btnButtonTextColour.Color = cGlobalOptions.GetOption.m_ButtonTextColour
            ' set default format info
            comFontSize.SelectedItemData = 12
            comFontStyle.SelectedItemData = cGlobalOptions.GetOption.DefaultFontStyle
            FontComboBox1.SelectedItem = cGlobalOptions.GetOption.DefaultFontName
            ' disable delete button until save happens
            DELETEButtonVisible = False
        End If

        ' Closed on both paths once the controls are filled.
        m_rstKeybGroups.Close()

        LoadRecord = True
    End Function

    ''' <summary>
    ''' DeleteRecord's result is discarded here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub

    ''' <summary>
    ''' Saves whenever OK is pressed; SaveRecord's result is not used.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub
End Class
