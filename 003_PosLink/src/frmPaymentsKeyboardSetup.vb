' Lets the user edit the payments keyboard layout. The constructor hands the form's controls to a
' cKeyboardSetupBase helper, which then handles page adding, removal and navigation and also does
' the save. LoadRecord always works on keyboard 1. It asks the helper to load first, then feeds
' each PaymentKeybDet row for that keyboard into KeyboardControl1 and draws it. Pressing OK saves
' the layout with the selected theme, image and image scale.
Imports CustomControl
Imports EposDatabase
Public Class frmPaymentsKeyboardSetup
    Inherits frmProgramBase


    ''' <summary>
    ''' The keyboard number passed to SaveRecord. LoadRecord resets it to the same offset it loaded,
    ''' so a save writes back to the keyboard that was read.
    ''' </summary>
    Private m_iCurrentKeyboard As Integer = 1
    Dim m_KeyHead As New cKeyboardHead()
    ''' <summary>
    ''' Opened and closed within LoadRecord, and also passed to the helper when saving.
    ''' </summary>
    Dim m_KeyDet As New cPaymentKeybDet()
    Private m_objKeyboardSetup As cKeyboardSetupBase

    ''' <summary>
    ''' Only the theme, image and image scale come from the combos. Every other argument is fixed:
    ''' empty text, zeros, False and VGA screen mode.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        Return m_objKeyboardSetup.SaveRecord(KeyboardControl1, cKeyboardHeadRec.eKeyBoardType.kbPayments, _
        m_iCurrentKeyboard, String.Empty, comtheme.SelectedItemData, 0, 0, 0, _
        m_KeyDet, False, comImage.SelectedItemData, String.Empty, _
        cKeyboardHeadRec.eScreenMode.vgaScreen, 0, comImageScale.SelectedItemData, False)
    End Function

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' This must run after InitializeComponent, because the helper is given the designer's
        ' controls, and they only exist once that call has run.
        m_objKeyboardSetup = New cKeyboardSetupBase(cFunctions.ScreenType.stGeneralKeyb, KeyboardControl1, _
                                                    comtheme, comboTypes, lstItems, btnEditKey, btnMakeBig, btnResetKey, _
                                                    btnResetAllSizes, btnCopyColour, btnPasteColour, cKeyboardHeadRec.eKeyBoardType.kbPayments, 1, comImage, gblOptions.szImageFolders, Nothing, Nothing, Nothing, comImageScale, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Deletion is not offered from this form. It reports failure without touching the data.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Return False
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' lOffset and szItemData are ignored, so keyboard 1 is always loaded.
        m_lCurrentOffset = 1
        m_objKeyboardSetup.CurrentOffset = m_lCurrentOffset
        m_objKeyboardSetup.Load(cKeyboardHeadRec.eKeyBoardType.kbPayments)
        ' If Open fails, no keys are added, but the Close below still runs.
        If m_KeyDet.Open("Select * from PaymentKeybDet where KeyboardNo = " & m_lCurrentOffset, False) Then
            Do While Not m_KeyDet.EOF
                KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, _
                m_KeyDet.Fields("ID"), m_KeyDet.Fields("KeyboardNo"), _
                                                  m_KeyDet.Fields("PageNo"), m_KeyDet.Fields("KeyCol"), _
                                                  m_KeyDet.Fields("KeyRow"), m_KeyDet.Fields("TextColour"), m_KeyDet.Fields("KeyColour"), _
                                                  m_KeyDet.Fields("KeyType"), m_KeyDet.Fields("KeyText"), m_KeyDet.Fields("KeyOffset"), _
                                                  m_KeyDet.Fields("KeysRight"), m_KeyDet.Fields("KeysDown"), _
                                                  m_KeyDet.Fields("SecurityEnabled"), m_KeyDet.Fields("SecurityGroups"), _
                                                  m_KeyDet.Fields("BtnImagePos"), m_KeyDet.Fields("ImageFileName"), _
                                                  m_KeyDet.Fields("FontFamily"), m_KeyDet.Fields("FontSize"), _
                                                  m_KeyDet.Fields("FontBold"), m_KeyDet.Fields("ButtonGroupNo"), _
                                                  m_KeyDet.Fields("UseItemDescription"), m_KeyDet.IntValue("TextAlignment"), _
                                                  KeyboardControl.cButton.eKeyBoardType.kbPayments, m_KeyDet.IntValue("Modifier"), _
                                                  m_KeyDet.IntValue("PromptGroup"))
                ' Without this step the EOF test never becomes true and the loop repeats the same
                ' row.
                m_KeyDet.MoveNext()
            Loop
        End If
        m_KeyDet.Close()
        ' Drawing happens once, after every key has been added.
        KeyboardControl1.DrawKeyboard(True, m_lCurrentOffset, 1)
        KeyboardControl1.Refresh()
        m_iCurrentKeyboard = m_lCurrentOffset
        ' For example, with CurrentPage 1 the title reads "Page 1".
        KeyboardControl1.Title = "Page " & KeyboardControl1.CurrentPage
        Return True
    End Function

    ''' <summary>
    ''' The Boolean result of the save is not checked here.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' This button and the other page buttons act through the helper on KeyboardControl1, as wired
    ''' in the constructor.
    ''' </summary>
    Private Sub btnAddPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPage.Click
        m_objKeyboardSetup.AddPage()
    End Sub

    Private Sub btnRemovePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemovePage.Click
        m_objKeyboardSetup.RemovePage()
    End Sub

    Private Sub btnPrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevPage.Click
        m_objKeyboardSetup.PrevPage()
    End Sub

    Private Sub btnNextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
        m_objKeyboardSetup.NextPage()
    End Sub

End Class
