''' <summary>
''' Shows the transactions held for one clerk, tab or table as a strip of sliding buttons next to a
''' journal that displays the selected one. The constructor copies the main journal's spacing, font
''' and header styling, takes colours from the global options, and adds one button per transaction,
''' labelled with the type text and Offset plus a second "Bill n" line when BillNo is above zero.
''' The first transaction is highlighted, filled into the journal and held as current; a button
''' click refills the journal and replaces it. Print sends the current transaction to the receipt
''' printer and is offered only when ReceiptPrinter is above zero.
''' </summary>
Public Class frmTableInfo
    Private m_objMainJournal As CustomControl.CustomJournal
    Private m_CollTransactions As Collection
    Private m_objCurrentTrans As EposDatabase.cTransaction

    Public Sub New(ByVal lTableNo As Long, ByVal objMainJournal As CustomControl.CustomJournal, ByVal CollTransactions As Collection, ByVal eTrackType As EposDatabase.cTransaction.eTrackType)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objMainJournal = objMainJournal
        m_CollTransactions = CollTransactions

        ' Add any initialization after the InitializeComponent() call.

        Dim sType As String = String.Empty
        Select Case eTrackType
            Case EposDatabase.cTransaction.eTrackType.eClerk : sType = EposDatabase.cUsrTxt.Txt("Clerk")
            Case EposDatabase.cTransaction.eTrackType.eTab : sType = EposDatabase.cUsrTxt.Txt("Tab")
            Case EposDatabase.cTransaction.eTrackType.eTable : sType = EposDatabase.cUsrTxt.Txt("Table")
        End Select

        Me.Title = EposDatabase.cUsrTxt.Txt(sType) & " " & lTableNo.ToString & " " & EposDatabase.cUsrTxt.Txt("Information")
        Me.CustomJournal1.ItemSpace = m_objMainJournal.ItemSpace
        Me.CustomJournal1.Font = CustomControl.cFonts.GetFont(m_objMainJournal.Font.Name, m_objMainJournal.Font.Size, m_objMainJournal.Font.Style)
        Me.CustomJournal1.HeaderTextColour = m_objMainJournal.HeaderTextColour
        Me.CustomJournal1.HeaderBackColour = m_objMainJournal.HeaderBackColour
        Me.CustomJournal1.HeaderFontName = m_objMainJournal.HeaderFontName
        Me.CustomJournal1.HeaderFontSize = m_objMainJournal.HeaderFontSize
        Me.CustomJournal1.HeaderFontStyle = m_objMainJournal.HeaderFontStyle
        Me.CustomJournal1.BackGroundColour = EposDatabase.cGlobalOptions.GetOption.JournalBackGroundColour
        Me.CustomJournal1.JournalTextColour = EposDatabase.cGlobalOptions.GetOption.JournalTextColour
        Me.CustomJournal1.JournalHilightColour = EposDatabase.cGlobalOptions.GetOption.JournalHilightColour

        SlidingButtonControl1.BackColor = EposDatabase.cGlobalOptions.GetOption.m_BackGround1

        Dim bFirst As Boolean = True
        For Each objTrans As EposDatabase.cTransaction In CollTransactions
            Dim objBut As New CustomControl.SlidingButtonControl.cSlidingButton
            If objTrans.BillNo > 0 Then
                objBut.m_szKeyText = sType & " " & objTrans.Offset.ToString
                objBut.m_szKeyText += vbCrLf + "Bill " + objTrans.BillNo.ToString
            Else
                objBut.m_szKeyText = sType & " " & objTrans.Offset.ToString
            End If
            If bFirst = True Then
                objBut.m_bHilight = True
                objTrans.FillJournal(CustomJournal1, True, gblOptions.cThisECR)
                m_objCurrentTrans = objTrans
                bFirst = False
            End If
            objBut.m_objItemData = objTrans
            SlidingButtonControl1.AddButton(objBut)
        Next

        SlidingButtonControl1.Width = SlidingButtonControl1.MaxControlWidth

        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            WantPrintButton = True
        Else
            WantPrintButton = False
        End If
    End Sub
    Private Sub frmTableInfo_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        CloseForm(DialogResult.OK)
    End Sub
    Private Sub frmTableInfo_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        cPrinting.PrintJournal(m_objCurrentTrans, 0, gblOptions.cThisECR.ReceiptPrinter, gblOptions.objCurrentClerk, gblOptions.cThisECR)
    End Sub
    Private Sub SlidingButtonControl1_OnButtonClick(ByVal sender As System.Object, ByVal e As CustomControl.SlidingButtonControl.SlidingButtonEventArgs) Handles SlidingButtonControl1.OnButtonClick
        If e.Button Is Nothing = False Then
            If e.Button.m_objItemData Is Nothing = False Then
                Dim objTrans As EposDatabase.cTransaction = e.Button.m_objItemData
                objTrans.FillJournal(CustomJournal1, True, gblOptions.cThisECR)
                m_objCurrentTrans = objTrans
            End If
        End If

    End Sub
End Class
