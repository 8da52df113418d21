' Shows the till's downloaded wastage book entries in a list, lets the clerk enter quantities
' against them, and turns the confirmed quantities into wastage rows for the caller to read. The
' constructor builds the columns and starts a background thread that downloads the book through
' cTracking and fills the list. OK, Cancel and Print read back what was entered in the list. After
' an OK close, the caller reads WastageItems and may call ResetWastage. ResetWastage prints those
' rows and marks the downloaded till records as done, so it relies on both the download result and
' the rows built on OK.
Option Strict Off
Option Explicit On

Imports EposComms.cTCPClient2
Imports EposDatabase
Imports EposComms.EposCommon
Imports SoapApis.EposDataImport
Imports CustomControl

''' <summary>
''' Wastage book form; the list stays hidden until the load thread has filled it.
''' </summary>
Public Class frmWastageBook

#Region "Delegates "

    ''' <summary>
    ''' Used by ShowList to call itself again on the UI thread when the load thread reaches it.
    ''' </summary>
    Private Delegate Sub DelegateShowList()

#End Region 'Delegates 

#Region "Methods "

    ''' <summary>
    ''' The clerk passed in is kept for printing, for the journal save and as the manager name on
    ''' each built wastage row.
    ''' </summary>
    Public Sub New(ByRef objCurrentClerk As cClerkRec)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()
        m_objCurrentClerk = objCurrentClerk
        ' The beep flag is set only when a till record exists, but the ReceiptPrinter check below
        ' reads the same record unguarded.
        If Not gblOptions.cThisECR Is Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableErrorBeep)
        End If

        RoundedListview1.ItemPadding = 12
        RoundedListview1.Visible = False

        Title = "Wastage Record"
        ' A ReceiptPrinter value of 0 or less is treated as no printer, so no Print button is
        ' offered.
        If (gblOptions.cThisECR.ReceiptPrinter > 0) Then
            WantPrintButton = True
        Else
            WantPrintButton = False
        End If 'If (gblOptions.cThisECR.ReceiptPrinter > 0) 

        ' The sample strings appear to size each column; column 5 is a numeric column holding the
        ' quantity that OK and Print read back as Item(5, 1).
        RoundedListview1.AddCol(1, 1, "XX/XX/XXX", StringAlignment.Near, "Date")
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXX", StringAlignment.Near, "Clerk")
        RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Reason")
        RoundedListview1.AddCol(4, 1, "XXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
        RoundedListview1.AddCol(5, 1, "XXXXXXXX", StringAlignment.Near, "Qty", RoundedListview.eColType.NumberCol)
        RoundedListview1.ShowHeaders = True

        'Lets try to download the wastage details
        m_objLoadThread = New System.Threading.Thread(AddressOf StartLoad)
        ' The download runs off the UI thread so the constructor returns and the form can be shown
        ' while StartLoad works.
        m_objLoadThread.Name = "frmWastageBook.StartLoad"
        m_objLoadThread.Start()

    End Sub

    ''' <summary>
    ''' Prints the rows built on OK and then resets every downloaded till record on the server.
    ''' Nothing happens unless the download succeeded and returned at least one till record. The
    ''' reset still runs when no rows were built or none has a positive quantity; only the printout
    ''' is skipped.
    ''' </summary>
    Public Overloads Sub ResetWastage(ByVal dtBusDate As Date, ByVal lWastageNo As Long)

        Dim objDoc As cPrintDocument

        If Not (m_objGetWastageResult Is Nothing) Then
            If Not (m_objGetWastageResult.m_arrWastageRecords Is Nothing) AndAlso m_objGetWastageResult.m_arrWastageRecords.Length > 0 Then
                'Now print the wastage book
                If Not (m_arrWastageItems Is Nothing) AndAlso m_arrWastageItems.Length > 0 Then
                    'we will basically get all the printable lines first
                    Dim arrWastageLines As New ArrayList()
                    ' Rows with a quantity of 0 or less are left off the printout. Both quantity
                    ' fields get the already multiplied m_lQty, so the printout shows the final
                    ' stock quantity.
                    For Each l_objWastageItem As cPosLinkWastageRow In m_arrWastageItems

                        If (l_objWastageItem.m_lQty > 0) Then
                            Dim l_objLine As New cWastageBookDet.cWastageBookDetRec()
                            l_objLine.m_iQuantity = l_objWastageItem.m_lQty
                            l_objLine.m_dStockQty = l_objWastageItem.m_lQty
                            l_objLine.m_szDescription = l_objWastageItem.m_szDesc
                            l_objLine.m_dTotalValue = l_objWastageItem.m_dTotalVal
                            arrWastageLines.Add(l_objLine)
                        End If
                    Next
                    ' The document goes to the receipt printer with the business date and wastage
                    ' number supplied by the caller. The print result and szError are not checked
                    ' here, and the report is saved to the journal even if printing fails.
                    If (arrWastageLines.Count > 0) Then
                        objDoc = New cPrintDocument()
                        objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                        objDoc.DocDesc = "WastageBook"
                        cPrinting.PrintWastageBook(objDoc, arrWastageLines, gblOptions.cThisECR, dtBusDate, lWastageNo, m_objCurrentClerk)
                        Dim szError As String = String.Empty
                        objDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR, False, szError, 1)
                        'We want to save the wastage report
                        objDoc.SaveReportToJournal(m_objCurrentClerk)
                    End If
                End If
                'Now let's flag wastage as complete
                Dim objTracking As New cTracking()
                ' Till entries that are Nothing or have no header records are not reset; the same
                ' entries were skipped when the list was filled.
                For Each objTill As cWasteageTillRec In m_objGetWastageResult.m_arrWastageRecords
                    If (Not objTill Is Nothing) AndAlso (Not objTill.m_arrRecords Is Nothing) Then
                        objTracking.ResetWastage(objTill, gblOptions.cThisECR)
                    End If
                Next
                ' Closes the cTracking connection opened for the reset loop.
                objTracking.Disconnect()
            End If
        End If
    End Sub

#Region "Private Methods "

    ''' <summary>
    ''' Runs the base form's CloseForm with the result before closing the window.
    ''' </summary>
    Private Sub DoCloseForm(ByVal objRes As DialogResult)
        Me.CloseForm(objRes)
        Me.Close()
    End Sub

#End Region 'Private Methods 

#End Region 'Methods 

#Region "Fields "

    Private m_objResult As cTracking.cGetWastageBookResult

    ''' <summary>
    ''' Set once in the constructor.
    ''' </summary>
    Private m_objCurrentClerk As cClerkRec
    Private m_objLoadThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Written by the load thread and read later by ResetWastage. It stays Nothing if the form is
    ''' closed before the download returns.
    ''' </summary>
    Private m_objGetWastageResult As cTracking.cGetWastageBookResult = Nothing
    ''' <summary>
    ''' Cleared by both OK and Cancel. It is filled only after the Yes confirmation on OK, so after
    ''' Cancel or a declined confirmation it is Nothing.
    ''' </summary>
    Private m_arrWastageItems As cPosLinkWastageRow() = Nothing

#End Region 'Fields 

#Region "Enums "

#End Region 'Enums 

#Region "Properties "

    ''' <summary>
    ''' Returns the array itself, not a copy; it is Nothing unless OK was confirmed with at least
    ''' one positive quantity.
    ''' </summary>
    Public ReadOnly Property WastageItems() As cPosLinkWastageRow()
        Get
            Return m_arrWastageItems
        End Get
    End Property

#End Region 'Properties 

#Region "Private Sub "

    ''' <summary>
    ''' Shows the filled list. When called from the load thread, it hands the call to the UI thread
    ''' through Invoke, and any exception from Invoke is discarded.
    ''' </summary>
    Private Sub ShowList()
        If (Me.InvokeRequired) Then
            Try
                Dim del As New DelegateShowList(AddressOf ShowList)
                Me.Invoke(del)
            Catch
            End Try
        Else
            'We can now show the list
            RoundedListview1.Visible = True
            RoundedListview1.SizeToCols(4)
            RoundedListview1.SafeInvalidate()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the background thread started by the constructor. It downloads the wastage book,
    ''' adds one list row per book line, then shows the list or puts a message in Prompt.
    ''' </summary>
    Private Sub StartLoad()
        'Show the form
        System.Threading.Thread.Sleep(300)

        'Lets start off by downloading the wastage details
        Dim objTracking As New cTracking()
        ' The result is kept in the field because ResetWastage later walks the same till records.
        m_objGetWastageResult = objTracking.GetWastageBook(gblOptions.cThisECR)
        If Not (m_objGetWastageResult Is Nothing) Then
            ' On a server error, only the error text is shown and the list stays hidden.
            If (m_objGetWastageResult.m_bError) Then
                Prompt = m_objGetWastageResult.m_szError
            Else
                If Not (m_objGetWastageResult.m_arrWastageRecords Is Nothing) Then
                    If (m_objGetWastageResult.m_arrWastageRecords.Length > 0) Then
                        Dim l_objItem As RoundedListview.RoundedListViewItem
                        ' Layout is till record, then header, then line; a Nothing entry or a
                        ' Nothing child array at any level is skipped.
                        For Each objTill As cWasteageTillRec In m_objGetWastageResult.m_arrWastageRecords
                            If (Not objTill Is Nothing) AndAlso (Not objTill.m_arrRecords Is Nothing) Then
                                For Each objHeader As cWastageBookHead.cWastageBookHeadRec In objTill.m_arrRecords
                                    If (Not objHeader Is Nothing) AndAlso (Not objHeader.m_arrLines Is Nothing) Then
                                        Dim l_szClerk As String = String.Empty
                                        ' The clerk name comes from the cached clerk list; an
                                        ' unknown ID falls back to a plain label, so ID 7 shows as
                                        ' "Clerk 7".
                                        Dim objClerk As cClerkRec = (New cClerk).FindCache(objHeader.m_lClerkID)
                                        If Not objClerk Is Nothing Then
                                            l_szClerk = objClerk.Description
                                        Else
                                            l_szClerk = "Clerk " & objHeader.m_lClerkID
                                        End If
                                        For Each objline As cWastageBookDet.cWastageBookDetRec In objHeader.m_arrLines
                                            If Not (objline Is Nothing) Then
                                                l_objItem = New RoundedListview.RoundedListViewItem()
                                                l_objItem.SetItem(1, 1, cUtilities.FormatDateString(objHeader.m_dtBusdate, True, "/"))
                                                l_objItem.SetItem(2, 1, l_szClerk)
                                                l_objItem.SetItem(3, 1, objHeader.m_szReasonDesc)
                                                l_objItem.SetItem(4, 1, objline.m_szDescription)
                                                ' The booked quantity is the starting value of the
                                                ' editable column and is also passed to SetMaxVal
                                                ' for that cell.
                                                l_objItem.SetItem(5, 1, objline.m_iQuantity)
                                                l_objItem.SetMaxVal(5, 1, objline.m_iQuantity)
                                                ' The book line and its header are stored on the row
                                                ' so OK and Print can rebuild wastage data from what
                                                ' was selected.
                                                l_objItem.ItemData = objline
                                                l_objItem.ItemData2 = objHeader
                                                Me.RoundedListview1.Items.Add(l_objItem)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                        ' Called only when the book had till records; rows may still be none if
                        ' every record was empty.
                        ShowList()
                    Else
                        Prompt = "No Wastage Entries"
                    End If
                Else
                    Prompt = "No Wastage Entries"
                End If
            End If
        End If
        ' Runs on every path, including the error and empty cases.
        objTracking.Disconnect()
    End Sub

    ''' <summary>
    ''' Clears any earlier result so a cancelled form reports no wastage items.
    ''' </summary>
    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnCancelPressed
        m_arrWastageItems = Nothing
        DoCloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Collects rows with a positive entered quantity, asks for a Yes/No confirmation, then builds
    ''' m_arrWastageItems and closes with OK. If nothing qualifies or the clerk answers No, the form
    ''' stays open with no items.
    ''' </summary>
    Private Sub frmWastageBook_OnOKPressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnOKPressed
        m_arrWastageItems = Nothing


        Dim lQty As Integer = 0
        Dim arrLines As New ArrayList()
        ' Rows whose book line has a stock quantity of 0 or less are never sent, whatever quantity
        ' was entered.
        For Each l_objItem As RoundedListview.RoundedListViewItem In RoundedListview1.Items
            'now we want to set the modifier (qty)
            'We will use the factor and then adjust the quantity accordingl7
            If (DirectCast(l_objItem.ItemData, cWastageBookDet.cWastageBookDetRec).m_dStockQty > 0) Then
                Try
                    ' A quantity cell that cannot be read as a number counts as 0, so that row is
                    ' dropped.
                    lQty = l_objItem.Item(5, 1)
                Catch ex As Exception
                    lQty = 0
                End Try
                If (lQty > 0) Then
                    arrLines.Add(l_objItem)
                End If
            End If
            'Now in this case we will have to set the modifier 
        Next
        ' The confirmation dialog closes itself after the configured dialog timeout; only the
        ' first button counts as Yes.
        If (arrLines.Count > 0) Then
            Dim bConfirm As Boolean = False
            Dim objConfirmForm As frmMsgBox
            objConfirmForm = New frmMsgBox("Add Wastage", "Add Wastage To StockLink")
            objConfirmForm.initYesNo()
            objConfirmForm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            objConfirmForm.ShowDialog(Me)
            If (objConfirmForm.ButtonSelected = frmPopupBase.eButtonSelected.eButton1) Then
                bConfirm = True
            End If
            objConfirmForm.Dispose()
            If (bConfirm) Then
                'We know the quantity is more than 0
                'So lets build up the list
                For Each l_objItem As RoundedListview.RoundedListViewItem In arrLines
                    ' Each selected row gives one wastage row, built from its book line and the
                    ' header stored on it.
                    Dim l_objBookLine As cWastageBookDet.cWastageBookDetRec = l_objItem.ItemData
                    Dim l_objHead As cWastageBookHead.cWastageBookHeadRec = l_objItem.ItemData2
                    If (l_objBookLine.m_dStockQty > 0) Then
                        Try
                            lQty = l_objItem.Item(5, 1)
                        Catch ex As Exception
                            lQty = 0
                        End Try
                        Dim l_iPos As Integer
                        ' The array grows by one element per row with ReDim Preserve, so the first
                        ' row goes to index 0.
                        If (m_arrWastageItems Is Nothing) Then
                            l_iPos = 0
                        Else
                            l_iPos = m_arrWastageItems.Length
                        End If
                        ReDim Preserve m_arrWastageItems(l_iPos)
                        m_arrWastageItems(l_iPos) = New cPosLinkWastageRow
                        ' Value and weight are scaled by the entered quantity; for example, a line
                        ' value of 1.50 with 3 entered gives 4.50.
                        m_arrWastageItems(l_iPos).m_dTotalVal = l_objBookLine.m_dTotalValue * lQty
                        m_arrWastageItems(l_iPos).m_dWeight = l_objBookLine.m_dWeight * lQty
                        m_arrWastageItems(l_iPos).m_lCategory = 0
                        m_arrWastageItems(l_iPos).m_lOffset = l_objBookLine.m_lPluNo
                        ' The stock quantity per line acts as a factor; for example, a factor of 2
                        ' with 3 entered gives a quantity of 6, and the factor itself is also kept
                        ' in m_dModifierFactor.
                        m_arrWastageItems(l_iPos).m_lQty = l_objBookLine.m_dStockQty * lQty
                        m_arrWastageItems(l_iPos).m_szDesc = l_objBookLine.m_szDescription
                        m_arrWastageItems(l_iPos).m_szType = "L"
                        m_arrWastageItems(l_iPos).m_szManager = m_objCurrentClerk.Description
                        m_arrWastageItems(l_iPos).m_lReasonCode = l_objHead.m_lReasonCode
                        m_arrWastageItems(l_iPos).m_lPriceLevel = l_objBookLine.m_iPriceLevel
                        m_arrWastageItems(l_iPos).m_dRetailPrice = l_objBookLine.m_dRetailPrice
                        m_arrWastageItems(l_iPos).m_szComments = l_objHead.m_szComments
                        m_arrWastageItems(l_iPos).m_iModifierNo = l_objBookLine.m_iModifierNo
                        m_arrWastageItems(l_iPos).m_lClerkNo = l_objHead.m_lClerkID
                        m_arrWastageItems(l_iPos).m_dModifierFactor = l_objBookLine.m_dStockQty
                    End If

                Next
                ' Closes only after a Yes confirmation, so a caller seeing OK can expect
                ' WastageItems to hold at least one row.
                DoCloseForm(DialogResult.OK)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prints the currently entered quantities without building wastage rows or resetting anything.
    ''' It uses today's business date and wastage number 0.
    ''' </summary>
    Private Sub frmWastageBook_OnPrintButtonPressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnPrintButtonPressed
        Dim arrLines As New ArrayList()
        Dim lQty As Integer = 0
        For Each l_objItem As RoundedListview.RoundedListViewItem In RoundedListview1.Items
            'now we want to set the modifier (qty)
            'We will use the factor and then adjust the quantity accordingl7
            Dim l_objRec As cWastageBookDet.cWastageBookDetRec
            l_objRec = l_objItem.ItemData
            ' The same filter as OK is used: a positive stock quantity on the line and a positive,
            ' readable entered quantity.
            If (l_objRec.m_dStockQty > 0) Then
                Try
                    lQty = l_objItem.Item(5, 1)
                Catch ex As Exception
                    lQty = 0
                End Try
                If (lQty > 0) Then
                    Dim l_objOut As New cWastageBookDet.cWastageBookDetRec
                    l_objOut.Copy(l_objRec)
                    ' The copy carries the entered quantity as its stock quantity, with value
                    ' scaled to match, so the stored book line stays unchanged for a later OK.
                    l_objOut.m_dStockQty = lQty
                    l_objOut.m_dTotalValue = l_objRec.m_dTotalValue * lQty
                    arrLines.Add(l_objOut)
                End If
            End If
            'Now in this case we will have to set the modifier 
        Next

        If (arrLines.Count > 0) Then
            Dim szError As String = String.Empty
            Dim objDoc As New cPrintDocument()
            objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
            objDoc.DocDesc = "WastageBook"
            cPrinting.PrintWastageBook(objDoc, arrLines, gblOptions.cThisECR, gblOptions.cThisECR.BusinessDate, 0, m_objCurrentClerk)
            ' Unlike ResetWastage, a failed print is reported to the clerk and nothing is saved to
            ' the journal.
            If Not objDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR, False, szError, 1) Then
                ShowError("Error", szError)
            End If
        End If
    End Sub

#End Region 'Private Sub 

End Class
