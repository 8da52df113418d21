' Lets the operator resend the graphic logo either to one printer or to all printers that can take
' it. The constructor lists, in printer-number order, each printer whose configuration supports a
' graphic logo and that is not flagged to skip it. When at least one printer qualifies, an "All
' Printers" row is placed above them. Pressing OK fills m_arrPrinters from the chosen row, hides
' the list and starts DoSendLogo on a worker thread. That thread deletes the cached .cnv logo
' files on its first run, sends the logo to each printer in turn and then shows the list again,
' reaching the UI only through the three setter helpers, which marshal their calls to the UI
' thread.
Imports EposDatabase
Imports CustomControl
Imports System.Threading

Public Class frmResendGraphicLogo

    Private m_bDeleteLogoCNV As Boolean 'Only need to delete once, otherwise deletes them as other printers are being serviced - and once deleted, will never send it
    ''' <summary>
    ''' Every printer listed individually, in the order it was added; choosing the All Printers row
    ''' sends to this list.
    ''' </summary>
    Private m_arrAllPrinters As New ArrayList
    ''' <summary>
    ''' Printers for the current send; the OK handler sets it before the worker thread starts, and
    ''' DoSendLogo only reads it.
    ''' </summary>
    Private m_arrPrinters As ArrayList

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()

        ' Add any initialization after the InitializeComponent() call.
        ProgressBar1.Visible = False

        m_bDeleteLogoCNV = True

        Me.RoundedListview1.AddCol(1, 1, "XXXX.", StringAlignment.Near, "No.")
        Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
        Me.RoundedListview1.ShowHeaders = True
        If Not gblOptions.cThisECR Is Nothing Then
            Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.ExcludeKeyBeep)
        End If

        Me.RoundedListview1.ItemPadding = 10

        Me.Title = cUsrTxt.Txt("Resend Graphic Logo")

        Dim Printers As New cPrinters
        Dim rPrinter As cPrintersRec
        ' A blank record used only as item data for the All Printers row; the OK handler
        ' recognises that row by printer number 0.
        Dim rPrinterDev As New cPrintersRec
        Dim rlLine As RoundedListview.RoundedListViewItem
        Dim PrintDoc As New cPrintDocument
        Dim PrinterConfig As cPrinterConfig
        Dim bHaveDoneAll As Boolean

        bHaveDoneAll = True

        Printers.OrderBy = "PrinterNo"

        If Printers.Find("", False) Then
            While Not Printers.EOF
                rPrinter = New cPrintersRec
                rPrinter.InitFromDatabase(Printers)
                ' Printers whose model has no configuration, so that FindConfig returns Nothing,
                ' are left out of the list.
                PrinterConfig = PrintDoc.FindConfig(rPrinter.m_eModelNo, rPrinter)

                If Not PrinterConfig Is Nothing Then

                    If PrinterConfig.SupportsGraphicLogo Then
                        If Not rPrinter.m_bDontSendGraphicLogo Then
                            ' bHaveDoneAll stays True until the first qualifying printer, so the
                            ' All row is added once and sits at the top; when no printer
                            ' qualifies, the list stays empty.
                            If bHaveDoneAll Then ' Only have to do this once
                                'Add the All- to the listview
                                rlLine = New RoundedListview.RoundedListViewItem
                                rlLine.SetItem(1, 1, 0)
                                rlLine.SetItem(2, 1, "All Printers")
                                rlLine.ItemData = rPrinterDev
                                Me.RoundedListview1.AddItem(rlLine)
                                bHaveDoneAll = False
                            End If

                            m_arrAllPrinters.Add(rPrinter)

                            'Add the printer to the listview
                            rlLine = New RoundedListview.RoundedListViewItem
                            rlLine.SetItem(1, 1, rPrinter.m_lPrinterNo)
                            rlLine.SetItem(2, 1, rPrinter.Description)
                            rlLine.ItemData = rPrinter
                            Me.RoundedListview1.AddItem(rlLine)
                        End If
                    End If
                End If
                Printers.MoveNext()
            End While
        End If

        Printers.Close()

        If Not gblOptions.cThisECR Is Nothing Then
            Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.ExcludeKeyBeep)
        End If

        Me.RoundedListview1.ItemPadding = 10

        Me.RoundedListview1.SizeToCols(2)
    End Sub
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        ' Presses are ignored while the list is hidden, which covers the whole time a send is
        ' running.
        If e.Item Is Nothing Then Exit Sub
        If Not Me.RoundedListview1.Visible Then Exit Sub

        Dim rPrinter As cPrintersRec

        rPrinter = CType(e.Item.ItemData, cPrintersRec)


        If rPrinter.m_lPrinterNo = 0 Then '-all was selected
            ' m_arrPrinters then refers to the same ArrayList as m_arrAllPrinters rather than to a
            ' copy.
            m_arrPrinters = m_arrAllPrinters
        Else
            ' A single chosen printer is wrapped in a one-item list so that it goes through the
            ' same sending loop as the All case.
            m_arrPrinters = New ArrayList
            m_arrPrinters.Add(rPrinter)
        End If

        ' The send runs off the UI thread so the form keeps repainting. The list is hidden here
        ' and stays hidden until the send finishes, so OK cannot be pressed again meanwhile.
        SetRoundedListViewEnabled(False)
        Dim SendLogoThread As New System.Threading.Thread(AddressOf DoSendLogo)
        SendLogoThread.Start()

    End Sub

    ''' <summary>
    ''' Delegates matching the three setters, so that each setter can re-invoke itself on the UI
    ''' thread.
    ''' </summary>
    Private Delegate Sub DelegateSetRoundedListViewEnabled(ByVal bEnabled As Boolean)
    Private Delegate Sub DelegateSetStatusVisible(ByVal bVisible As Boolean)
    Private Delegate Sub DelegateSetProgressVisible(ByVal bVisible As Boolean)

    ''' <summary>
    ''' Despite its name, this toggles Visible. When called from the worker thread, it forwards
    ''' itself through Me.Invoke, which blocks until the UI thread has run it. Any exception from
    ''' the invoke, such as one raised after the form has closed, is dropped so that the worker
    ''' carries on.
    ''' </summary>
    Private Sub SetRoundedListViewEnabled(ByVal bEnabled As Boolean)
        If Me.RoundedListview1.InvokeRequired Then
            Dim d As New DelegateSetRoundedListViewEnabled(AddressOf SetRoundedListViewEnabled)
            Try
                Me.Invoke(d, New Object() {bEnabled})
            Catch ex As Exception
            End Try
        Else
            Me.RoundedListview1.Visible = bEnabled
        End If
    End Sub
    ''' <summary>
    ''' Uses the same marshalling pattern for the status label, invoking through the label itself.
    ''' </summary>
    Private Sub SetStatusVisible(ByVal bVisible As Boolean)
        If Me.lblStatus.InvokeRequired Then
            Dim d As New DelegateSetStatusVisible(AddressOf SetStatusVisible)
            Try
                Me.lblStatus.Invoke(d, New Object() {bVisible})
            Catch ex As Exception
            End Try
        Else
            Me.lblStatus.Visible = bVisible
        End If
    End Sub
    ''' <summary>
    ''' Uses the same pattern for the progress bar; ProgressBar1 starts hidden in New and is hidden
    ''' again after each printer.
    ''' </summary>
    Private Sub SetProgressVisible(ByVal bVisible As Boolean)
        If Me.ProgressBar1.InvokeRequired Then
            Dim d As New DelegateSetProgressVisible(AddressOf SetProgressVisible)
            Try
                Me.ProgressBar1.Invoke(d, New Object() {bVisible})
            Catch ex As Exception
            End Try
        Else
            Me.ProgressBar1.Visible = bVisible
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by the OK handler.
    ''' </summary>
    Private Sub DoSendLogo()
        Dim PrintDoc As New cPrintDocument
        Dim rPrinter As cPrintersRec

        ' Repeats the hide already done by the OK handler before the thread started.
        SetRoundedListViewEnabled(False)

        ' The .cnv files are deleted only on the first send from this form instance, so any later
        ' send in the same form skips the deletion.
        If m_bDeleteLogoCNV Then
            cUtilities.DeleteFile(gblOptions.szAppPath & "Images\PrinterLogo\Logo.cnv")
            cUtilities.DeleteFile(gblOptions.szAppPath & "Images\PrinterLogo\SmallLogo.cnv")
            cUtilities.DeleteFile(gblOptions.szAppPath & "Images\PrinterLogo\Logo_ROW.cnv")
            cUtilities.DeleteFile(gblOptions.szAppPath & "Images\PrinterLogo\SmallLogo_ROW.cnv")
            m_bDeleteLogoCNV = False
        End If

        For Each rPrinter In m_arrPrinters

            ' The status label is shown for each printer, and both it and ProgressBar1 are passed
            ' to SendLogoToPrinter together with the application path and the ECR; both are hidden
            ' again once that printer's send returns.
            SetStatusVisible(True)

            PrintDoc.SendLogoToPrinter(gblOptions.szAppPath, gblOptions.cThisECR, rPrinter, Nothing, Me.lblStatus, Me.ProgressBar1, Nothing, Nothing, Nothing, Nothing, Nothing, True)

            SetStatusVisible(False)
            SetProgressVisible(False)
        Next

        ' Shows the list again so that another printer can be chosen.
        SetRoundedListViewEnabled(True)

    End Sub

End Class
