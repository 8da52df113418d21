' Shows the detail rows of one media prompt group as keypad keys and returns the row behind the
' key pressed. The constructor reads the rows in LineNum order and places them left to right, then
' row by row. Each row is stored under a "col:row" key that the button handler rebuilds from the
' pressed key to set SelectedItem before closing with OK. ButtonText separately sets captions
' along the first row.
Option Explicit On

Imports System.Collections
Imports EposDatabase
Imports CustomControl

Public Class frmMediaPromptGroupMsgBox
    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' Stays Nothing when the pressed key has no stored row, yet the form still closes with OK.
    ''' </summary>
    Private m_objSelected As cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
    Public ReadOnly Property SelectedItem() As cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
        Get
            SelectedItem = m_objSelected
        End Get
    End Property

    ''' <summary>
    ''' Setting button 1 resets the keypad to one column, so captions should be set starting from 1.
    ''' A higher number widens Cols until that button fits in row 1.
    ''' </summary>
    Public Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String)
        'Set the text of a button

        If iButton = 1 Then
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If

        If KeyPadControl1.Cols < iButton Then
            KeyPadControl1.Cols = CInt(iButton)
        End If
        KeyPadControl1.InitKey(CInt(iButton), 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NORMAL_KEY, szCaption, Nothing, Theme.ImagePosition.Centre, False, 1, String.Empty, Nothing, 0)
    End Sub

    Private m_collRecs As New Collection
    ''' <summary>
    ''' Counts the detail rows found, which sizes the grid and decides which key is last.
    ''' </summary>
    Private m_iAvailableButtons As Integer = 0
    Private m_rstPromptGroupDet As New cMediaPrompGroupsDetail

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public ReadOnly Property AvailableButtons() As Integer
        Get
            AvailableButtons = m_iAvailableButtons
        End Get
    End Property

    Public Sub New(ByVal objPromptRec As cMediaPrompGroupsHead.cMediaPrompGroupsHeadRec, ByVal objMediaRec As cMediaRec)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.THEMED_BUTTON) Then
                KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BEEP_DISABLED)
        Else
            KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyPadControl1.FontSize = GetDefaultFontSize()
        KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour

        Dim collThreads As New ArrayList
        Dim objPromptGroupDetRec As cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec = Nothing

        m_rstPromptGroupDet.OrderBy = "LineNum"
        ' If Find fails, no keys are built and AvailableButtons stays 0.
        If m_rstPromptGroupDet.Find("PromptGroupNo=" & objPromptRec.m_lPromptGroupNo, False) Then
            Do While Not m_rstPromptGroupDet.EOF
                objPromptGroupDetRec = New cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
                objPromptGroupDetRec.initFromDatabase(m_rstPromptGroupDet)
                collThreads.Add(objPromptGroupDetRec)
                m_iAvailableButtons += 1
                m_rstPromptGroupDet.MoveNext()
            Loop
        End If
        m_rstPromptGroupDet.Close()

        KeyPadControl1.FormatRowsCols(m_iAvailableButtons)

        ' With more than one row, the keypad height is multiplied by the row count. The form
        ' becomes 310 plus that height, and the keypad sits 10 pixels above the form's bottom.
        If KeyPadControl1.Rows > 1 Then
            KeyPadControl1.Height = KeyPadControl1.Height * KeyPadControl1.Rows
            Me.Height = 310 + KeyPadControl1.Height
            KeyPadControl1.Top = Me.Height - KeyPadControl1.Height - 10
        End If

        Dim iCol As Integer = 1
        Dim iRow As Integer = 1

        Dim iWidth As Integer = 0
        Dim iButtonIndex As Integer = 0

        For Each objPromptGroupDetRec In collThreads
            iButtonIndex += 1

            ' The last key stretches across the rest of its row. With 3 columns and the fifth key
            ' at column 2, its width is 3 + 1 - 2 = 2. Every other key is one cell wide.
            If m_iAvailableButtons = iButtonIndex Then
                iWidth = (KeyPadControl1.Cols + 1) - iCol
            Else
                iWidth = 1
            End If

            If iWidth < 1 Then
                iWidth = 1
            End If

            KeyPadControl1.InitKey(iCol, iRow, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NORMAL_KEY, objPromptGroupDetRec.m_szButtonText, Nothing, Theme.ImagePosition.Centre, False, iWidth, String.Empty, Nothing, 0)

            ' This key must match the one KeyPadControl1_OnButton builds from e.Col and e.Row, or
            ' the lookup fails.
            Dim szKey As String = iCol.ToString & ":" & iRow.ToString
            m_collRecs.Add(objPromptGroupDetRec, szKey, Nothing, Nothing)

            ' Wraps to column 1 of the next row once the keypad's column count is passed.
            iCol += 1
            If iCol > KeyPadControl1.Cols Then
                iCol = 1
                iRow += 1
            End If
        Next

        KeyPadControl1.SafeInvalidate()

        Me.Prompt = cUsrTxt.ProgTxt(objPromptRec.m_szPrompt)
        Me.Title = String.Empty
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        Dim szKey As String

        ' Only keys placed by the constructor are in m_collRecs. Any other key leaves SelectedItem
        ' unchanged.
        szKey = e.Col.ToString & ":" & e.Row.ToString

        If m_collRecs.Contains(szKey) = True Then
            m_objSelected = CType(m_collRecs.Item(szKey), cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec)
        End If
        CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

End Class
