''' <summary>
''' Edits one till restriction by letting the user pick the terminal it applies to. The constructor
''' fills the terminal combo and keeps the record, offset and restriction type. It adds " For Rear
''' Images" to the title only for the image type, and preselects the record's terminal when a record
''' was given. The delete button shows only for existing records. On OK the chosen terminal number
''' is written back into the held record only if a terminal is selected; otherwise the record keeps
''' its previous terminal.
''' </summary>
Public Class frmChangeTillRestriction
    Private m_objCurrentRec As EposDatabase.cTillRestrictionsRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long
    Private m_eType As EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As EposDatabase.cTillRestrictionsRec, ByVal eType As EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        Dim objTerm As New EposDatabase.cIRCFile()
        objTerm.InitCombo(Me.comTerminal, String.Empty, -1, Nothing)

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset
        m_eType = eType

        Dim szTitle As String = String.Empty
        Select Case eType
            Case EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes.m_kiImage
                szTitle = "Rear Images"
        End Select
        If szTitle.Length > 0 Then Me.Title = Me.Title & " For " & szTitle

        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        If Not m_objCurrentRec Is Nothing Then
            Me.comTerminal.SelectedItemData = m_objCurrentRec.m_iTerminalNo
        End If
    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        If Not Me.comTerminal.SelectedItemData Is Nothing Then
            Me.m_objCurrentRec.m_iTerminalNo = CType(Me.comTerminal.SelectedItemData, Integer)
        End If
    End Sub
End Class
