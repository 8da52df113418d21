''' <summary>
''' Collects a table number, a shape and a table to copy the size from, for adding a table to a
''' plan, and returns them through three read-only properties. The constructor fills the copy combo
''' from the plan and preselects the last added table. It also sets up the keypad with the
''' terminal's theme and suggests the next free number. The form's OK and the keypad's Enter both
''' copy the keypad value and both combo selections into the fields. Either cancel route resets them
''' to -1, 0 and Nothing, so a caller can read SelectedTable = -1 as no choice.
''' </summary>
Public Class frmPickTableForPlan
    Dim m_ButtonColour As System.Drawing.Color
    Dim m_lLastAddedTableNo As Long
    ''' <summary>
    ''' Stays -1 until OK or Enter stores a number, and both cancel paths set it back to -1.
    ''' </summary>
    Dim m_SelectedTable As Long = -1
    Dim m_SelectedShape As CustomControl.TablePlanDetRec.TableType
    Dim m_SelectedSize As CustomControl.TablePlanDetRec

    Public Sub New(ByVal objtableplan As CustomControl.TablePlan, ByVal lLastAddedTableNo As Long)
        Dim objItem As CustomControl.ComboBoxExItem

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bDoesNotBroadcast = True
        m_lLastAddedTableNo = lLastAddedTableNo

        If Not objtableplan Is Nothing Then
            objtableplan.initCombo(comCopyTable)
            ' Starts on the first entry so a choice exists even when no record matches the last
            ' added number below.
            comCopyTable.SelectedIndex = 0
            If m_lLastAddedTableNo > 0 Then
                ' Items whose ItemData is not a table record are skipped, and the first record
                ' with the matching table number wins.
                For Each objItem In comCopyTable.Items
                    Dim objTableplanRec As CustomControl.TablePlanDetRec = objItem.ItemData
                    If Not objTableplanRec Is Nothing Then
                        If objTableplanRec.m_lTableNo = m_lLastAddedTableNo Then
                            comCopyTable.SelectedItem = objItem
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        comShape.Items.Clear()
        comShape.AddCol(1, 300)
        comShape.Items.Add(New CustomControl.ComboBoxExItem("Square", 0))
        comShape.Items.Add(New CustomControl.ComboBoxExItem("Circle", 1))
        comShape.Items.Add(New CustomControl.ComboBoxExItem("Diamond", 2))


        ' A ThemeButtons flag on this terminal selects its own button theme; otherwise the global
        ' default applies. Whether themes are used at all follows the PortraitMode flag, and with
        ' no terminal record themes stay off.
        Dim bUseThemes As Boolean = False
        Dim Theme As CustomControl.fsButton.Themes

        If Not gblOptions.cThisECR Is Nothing Then
            If gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.ThemeButtons) = True Then
                Theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                Theme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            End If
            bUseThemes = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.PortraitMode)
        Else
            Theme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitStandardLayout(lblDisplay, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour, _
                                          bUseThemes, Theme, _
                                          EposDatabase.cGlobalOptions.GetOption.DefaultFontName, _
                                          EposDatabase.cGlobalOptions.GetOption.DefaultFontSize,
                                          EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle, False, EposDatabase.cGlobalOptions.GetOption.m_TextColour)

        'init nex table number
        Dim lNextNo As Long
        Dim objTables As New EposDatabase.cTablePlanDet
        lNextNo = objTables.NextNo("TableNo", "")
        ' Suggests the higher of the database's next number and one past the plan's highest table,
        ' so a number already in the plan is not offered. For example, NextNo 12 and MaxTableNo 15
        ' give 16.
        If Not objtableplan Is Nothing AndAlso objtableplan.MaxTableNo + 1 > lNextNo Then
            KeyPadControl1.Value = objtableplan.MaxTableNo + 1
        Else
            KeyPadControl1.Value = lNextNo
        End If
        ' Item data 0 is Square, so the shape defaults to it.
        comShape.SelectedItemData = 0

    End Sub
    ReadOnly Property SelectedTable() As Long
        Get
            Return m_SelectedTable
        End Get
    End Property
    ReadOnly Property SelectedShape() As CustomControl.TablePlanDetRec.TableType
        Get
            Return m_SelectedShape
        End Get
    End Property
    ReadOnly Property SelectedSize() As CustomControl.TablePlanDetRec
        Get
            Return m_SelectedSize
        End Get
    End Property
    Private Sub frmPickTableForPlan_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        m_SelectedTable = -1
        m_SelectedShape = 0
        m_SelectedSize = Nothing
    End Sub
    ''' <summary>
    ''' If the keypad or shape value cannot be read, it falls back to 0; if the size cannot be read,
    ''' the field keeps whatever it already held.
    ''' </summary>
    Private Sub frmPickTableForPlan_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Try
            m_SelectedTable = KeyPadControl1.Value
        Catch ex As Exception
            m_SelectedTable = 0
        End Try
        Try
            m_SelectedShape = comShape.SelectedItemData
        Catch ex As Exception
            m_SelectedShape = 0
        End Try
        Try
            m_SelectedSize = comCopyTable.SelectedItemData
        Catch

        End Try

    End Sub


    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel

        m_SelectedTable = -1
        m_SelectedShape = 0
        m_SelectedSize = Nothing


        CloseForm(DialogResult.Cancel)

    End Sub

    ''' <summary>
    ''' Performs the same reads and fallbacks as OnOKPressed, then closes the form with OK.
    ''' </summary>
    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        Try
            m_SelectedTable = KeyPadControl1.Value
        Catch ex As Exception
            m_SelectedTable = 0
        End Try
        Try
            m_SelectedShape = comShape.SelectedItemData
        Catch ex As Exception
            m_SelectedShape = 0
        End Try
        Try
            m_SelectedSize = comCopyTable.SelectedItemData
        Catch

        End Try

        CloseForm(DialogResult.OK)

    End Sub

End Class
