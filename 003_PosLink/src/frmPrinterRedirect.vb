' Lists every printer record, ordered by printer number, in a rounded list view and lets the user
' pick one. The chosen number is left in m_iSelectedPrinterNo. Double-click or OK selects, and
' Cancel closes the form. A value of -1 means no printer was chosen.
Option Explicit On
Option Strict On

Imports EposDatabase

Public Class frmPrinterRedirect
    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' The selected PrinterNo, or -1 after Cancel or after OK with nothing selected.
    ''' </summary>
    Public m_iSelectedPrinterNo As Int64
    Private Sub frmPrinterRedirect_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        RoundedListview1.AddCol(1, 1, "999", StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, "Printer Description", StringAlignment.Near, "")

        If gblOptions.cThisECR IsNot Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoReaderBeep)
        End If

        RoundedListview1.ItemPadding = 10

        ' The printer table is read record by record, with one list row per record, and is closed
        ' once EOF is reached.
        Dim mytill As New cPrinters
        mytill.OrderBy = "PrinterNo"

        mytill.Find("", True)
        Do Until mytill.EOF
            Dim tlvitem As New CustomControl.RoundedListview.RoundedListViewItem
            tlvitem.SetItem(1, 1, mytill.Fields("PrinterNo"))
            tlvitem.SetItem(2, 1, mytill.Fields("Description"))
            ' The printer number is also stored as ItemData, so the selection handlers can read it
            ' back with CLng without parsing the displayed text.
            tlvitem.ItemData = mytill.Fields("PrinterNo")
            RoundedListview1.AddItem(tlvitem)
            mytill.MoveNext()
        Loop
        mytill.Close()
        mytill = Nothing
    End Sub
    Private Sub RoundedListview1_DoubleClick(sender As System.Object, e As System.EventArgs) Handles RoundedListview1.DoubleClick
        ' A double-click with nothing selected leaves the form open.
        If RoundedListview1.SelectedItems().Count > 0 Then
            Dim tlvitem As CustomControl.RoundedListview.RoundedListViewItem
            tlvitem = RoundedListview1.SelectedItem
            m_iSelectedPrinterNo = CLng(tlvitem.ItemData)
            CloseForm(DialogResult.OK)
        End If
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        Text = cUsrTxt.Txt("Printer Redirect")
        Title = Text

    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        m_iSelectedPrinterNo = -1
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Dim tlvitem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If tlvitem IsNot Nothing Then
            m_iSelectedPrinterNo = CLng(tlvitem.ItemData)
        Else
            m_iSelectedPrinterNo = -1
        End If
        ' OK closes with DialogResult.OK even when nothing is selected, so callers must also check
        ' for -1.
        CloseForm(DialogResult.OK)
    End Sub
End Class
