' Lets the user pick which lines of a transaction to reorder, in a multi-select journal styled
' after the main journal. The constructor keeps the caller's transaction as the working one plus a
' copy taken first, fills the journal and can preselect lines by walking the transaction
' backwards. OK closes leaving the working transaction in place, while cancel or the auto-close
' timeout swap in the copy, so GetTransaction then returns the snapshot. GetSelectedItems reports
' the highlighted lines.
Imports EposDatabase

Public Class frmReOrder
    Inherits PosLink.frmPopupBase
    ''' <summary>
    ''' The caller's own transaction object; it is replaced by the copy on cancel or timeout.
    ''' </summary>
    Private m_objCurrentTrans As cTransaction
    ''' <summary>
    ''' Snapshot taken before the journal is filled; it is the state handed back on cancel.
    ''' </summary>
    Private m_objOriginalTrans As cTransaction
    Private m_lMajorGroup As Int64
    Private m_lPrimaryGroup As Int64
    Private m_bLastItemOnly As Boolean
    Private m_bWholeOrder As Boolean

    Public Sub New(ByRef objTrans As cTransaction, ByVal lMajorGroup As Int64, ByVal objMainJournal As CustomControl.CustomJournal,
                    ByVal bSelectItems As Boolean, ByVal bAutoReorder As Boolean, ByVal lPrimaryGroup As Int64, ByVal bLastItemOnly As Boolean, ByVal bWholeOrder As Boolean)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Title = cUsrTxt.Txt("Reorder Items")
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        m_objOriginalTrans = objTrans.CreateCopy
        m_bWholeOrder = bWholeOrder
        m_bLastItemOnly = bLastItemOnly
        m_objCurrentTrans = objTrans
        m_lMajorGroup = lMajorGroup
        m_lPrimaryGroup = lPrimaryGroup
        AllowMoveDialog = False
        ' Width, fonts, header styling and item spacing follow the main journal so lines look the
        ' same as there.
        JournalCurrent.Width = objMainJournal.Width
        JournalCurrent.BackGroundColour = EposDatabase.cGlobalOptions.GetOption.JournalBackGroundColour
        JournalCurrent.JournalTextColour = EposDatabase.cGlobalOptions.GetOption.JournalTextColour
        JournalCurrent.JournalHilightColour = EposDatabase.cGlobalOptions.GetOption.JournalHilightColour
        JournalCurrent.SentToKPColour = EposDatabase.cGlobalOptions.GetOption.SentToKPColour
        JournalCurrent.Font = CustomControl.cFonts.GetFont(objMainJournal.Font.Name, objMainJournal.Font.Size, objMainJournal.Font.Style)
        JournalCurrent.HeaderTextColour = objMainJournal.HeaderTextColour
        JournalCurrent.HeaderBackColour = objMainJournal.HeaderBackColour
        JournalCurrent.HeaderFontName = objMainJournal.HeaderFontName
        JournalCurrent.HeaderFontSize = objMainJournal.HeaderFontSize
        JournalCurrent.HeaderFontStyle = objMainJournal.HeaderFontStyle
        JournalCurrent.SelectionSelectsCondiments = True
        JournalCurrent.ItemSpace = objMainJournal.ItemSpace

        JournalCurrent.InitTheme(gblOptions.cThisECR.ButtonTheme, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour)

        JournalCurrent.MultiSelectMode = True
        If Not m_objCurrentTrans Is Nothing Then
            m_objCurrentTrans.FillJournal(JournalCurrent, True, gblOptions.cThisECR)
            If bSelectItems Then
                'select items we shuold reorder
                Dim lLastRecallableItemIndex As Integer
                Dim lCount As Integer = 0
                Dim bSelect As Boolean
                Dim objFirstPlu As cTransItem = Nothing
                ' Walks lines from newest to oldest; separators split the transaction into order
                ' blocks. When not reordering the whole order, the first separator reached after
                ' something was highlighted ends the walk and the constructor. A block with no
                ' match is passed over and the walk goes on into earlier blocks.
                For lLastRecallableItemIndex = m_objCurrentTrans.TransItems.Count - 1 To 0 Step -1
                    Dim objItem As cTransItem = CType(m_objCurrentTrans.TransItems.Item(lLastRecallableItemIndex), cTransItem)
                    If objItem.LineType = cTransItem.eLineTypes.eSeperator Then
                        If m_bWholeOrder = False AndAlso lCount > 0 Then
                            Exit Sub
                        End If

                    Else
                        bSelect = False
                        ' Only priced item lines are candidates. Rules are tried in order: last
                        ' item only, then a primary group above zero, then major group 0 meaning
                        ' every line, then a matching major group.
                        If objItem.LineType = cTransItem.eLineTypes.eItemWithPrices Then
                            ' Lines are selected until the first one with no MainPlu, which is
                            ' also selected and stops further selection. For Burger followed by
                            ' Cheese whose MainPlu is set, Cheese is selected, then Burger becomes
                            ' objFirstPlu and is selected, and nothing earlier is.
                            If m_bLastItemOnly Then
                                If objFirstPlu Is Nothing Then
                                    If objItem.MainPlu Is Nothing Then
                                        objFirstPlu = objItem
                                    End If
                                    bSelect = True
                                End If
                            ElseIf m_lPrimaryGroup > 0 Then
                                If m_lPrimaryGroup = objItem.PrimaryGroup Then
                                    bSelect = True
                                End If
                            ElseIf m_lMajorGroup = 0 Then
                                bSelect = True
                            ElseIf m_lMajorGroup = objItem.MajorGroup Then
                                bSelect = True
                            End If
                        End If
                        If bSelect Then
                            ' With SelectionSelectsCondiments on, highlighting a line also selects
                            ' its condiments. lCount feeds the separator stop above.
                            JournalCurrent.HiLight(objItem.Key)
                            lCount += 1
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub frmReOrder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        JournalCurrent.ScrollToLast(Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SCROLLLISTTOLAST))
    End Sub

    ''' <summary>
    ''' Restores the snapshot so GetTransaction returns the transaction as it was on opening.
    ''' </summary>
    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        m_objCurrentTrans = m_objOriginalTrans
        JournalCurrent.MultiSelectMode = False
        CloseForm(Windows.Forms.DialogResult.Cancel)
        Me.Close()
    End Sub

    Public Function GetTransaction() As cTransaction
        Return m_objCurrentTrans
    End Function

    ''' <summary>
    ''' Returns the journal's current highlights, including any preselected by the constructor, or
    ''' Nothing if the journal is gone.
    ''' </summary>
    Public Function GetSelectedItems() As ArrayList
        If Not JournalCurrent Is Nothing Then
            Return JournalCurrent.SelectedItems()
        Else
            Return Nothing
        End If
    End Function

    Private Sub frmListSelection_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(Windows.Forms.DialogResult.OK)
        Me.Close()
    End Sub

    Private Sub frmReOrder_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Centres the journal and leaves 100 above and below it: an 800 by 600 client area with a
        ' 500-wide journal gives Left 150 and Height 400.
        Dim iLeft As Integer = CInt((Me.ClientRectangle.Width / 2) - (JournalCurrent.Width / 2))
        JournalCurrent.Left = iLeft
        JournalCurrent.Top = 100
        JournalCurrent.Height = Me.ClientRectangle.Height - 200
        JournalCurrent.ScrollToLast(Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SCROLLLISTTOLAST))
    End Sub

    ''' <summary>
    ''' A timeout is handled exactly like cancel.
    ''' </summary>
    Private Sub frmReOrder_OnAutoDialogClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnAutoDialogClose
        m_objCurrentTrans = m_objOriginalTrans
        JournalCurrent.MultiSelectMode = False
        CloseForm(Windows.Forms.DialogResult.Cancel)
        Me.Close()
    End Sub
End Class
