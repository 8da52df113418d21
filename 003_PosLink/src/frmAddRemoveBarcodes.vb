' Lets the user edit the set of barcodes attached to one PLU. The constructor loads that PLU's
' stored barcode records into a list kept for comparison, and Load shows them in a one-column list
' box, tagging each row with its record. Adding and deleting change only the list box; nothing is
' written until OK, which deletes stored barcodes no longer listed, saves untagged rows and
' closes. The recordset is shared by every step, and each Find is followed by a Close before the
' next query.
Imports EposDatabase
Imports CustomControl

Public Class frmAddRemoveBarcodes
    Dim m_lPluNo As Long
    Dim m_rstBarCodes As New cBarcodes
    ''' <summary>
    ''' Snapshot of the records stored when the form opened; OK compares it with the list box to
    ''' find removals.
    ''' </summary>
    Dim m_arrExistingBarcodes As New ArrayList

    Sub New(ByVal lPluNo As Long)

        MyBase.New()

        InitializeComponent()
        m_lPluNo = lPluNo

        ' If the PLU has no barcodes, the snapshot stays empty and the list opens blank.
        If (m_rstBarCodes.Find("PluNo=" & m_lPluNo, False)) Then
            While Not m_rstBarCodes.EOF()
                Dim rec As New cBarcodeRec()

                rec.InitFromDatabase(m_rstBarCodes)
                m_arrExistingBarcodes.Add(rec)
                m_rstBarCodes.MoveNext()
            End While
        End If
        m_rstBarCodes.Close()

        ' Single column 1, which every handler reads back through Item(1, 1).
        ListBoxExBarcodes.AddCol(1, 1, 300, StringAlignment.Near)

    End Sub

    Private Sub frmAddRemoveBarcodes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rec As cBarcodeRec
        Dim plurec As cPluRec = New cPlu().FindCache(m_lPluNo)
        If Not plurec Is Nothing Then
            Title = cUsrTxt.Txt("Add Edit Barcodes For #1", plurec.DescriptionWithNumber)
        End If

        ListBoxExBarcodes.Items.Clear()
        For Each rec In m_arrExistingBarcodes
            Dim barcodeRef As New ListBoxEx.ListBoxExItem()

            barcodeRef.SetItem(1, 1, rec.m_szBarCode)
            ' Stored rows carry their record here, while added rows carry Nothing, which is how OK
            ' tells new rows apart.
            barcodeRef.ItemData = rec
            ListBoxExBarcodes.Items.Add(barcodeRef)
        Next
    End Sub

    Private Sub frmAddRemoveBarcodes_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnAddNewPressed
        Dim aBarcode As New frmAddBarcode()
        Dim lAddedIntoPluNo As Long = 0

        aBarcode.StartPosition = FormStartPosition.CenterParent
        aBarcode.ShowDialog()

        ' A cancelled dialog or an empty entry adds nothing.
        If (aBarcode.DialogResult = DialogResult.OK AndAlso aBarcode.m_szBarcode.Length > 0) Then
            For Each rec As ListBoxEx.ListBoxExItem In ListBoxExBarcodes.Items
                If Not rec Is Nothing Then
                    ' A barcode already in the list sets the current PLU number, so the error
                    ' names this PLU and the database check is skipped.
                    If cUtilities.ObjectToString(rec.Item(1, 1)) = aBarcode.m_szBarcode Then
                        lAddedIntoPluNo = m_lPluNo
                    End If
                End If
            Next

            If lAddedIntoPluNo = 0 Then

                ' Single quotes are doubled to keep the SQL literal intact, so O'1 is sent as
                ' 'O''1'; only other PLUs are searched.
                If (m_rstBarCodes.Find("Barcode = '" & Replace(aBarcode.m_szBarcode, "'", "''") & "' AND PLUNo <> " & m_lPluNo, False)) Then
                    lAddedIntoPluNo = CLng(m_rstBarCodes.Fields("PluNo"))
                End If
                m_rstBarCodes.Close()
            End If


            ' Zero means the barcode was found neither in the list nor on another PLU.
            If lAddedIntoPluNo < 1 Then
                Dim barcodeRef As New ListBoxEx.ListBoxExItem()

                barcodeRef.SetItem(1, 1, aBarcode.m_szBarcode)
                barcodeRef.ItemData = Nothing

                ListBoxExBarcodes.Items.Add(barcodeRef)
            Else
                Dim msgBox As New frmMsgBox("Error", "Barcode Already Exists On Plu " & lAddedIntoPluNo)
                msgBox.initOK()
                msgBox.ShowDialog()
                msgBox.Dispose()
            End If
        End If

        aBarcode.Dispose()
        aBarcode = Nothing

    End Sub

    Private Sub frmAddRemoveBarcodes_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmAddRemoveBarcodes_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeleteButtonPressed
        Dim itemRef As ListBoxEx.ListBoxExItem
        ' Removal only affects the list; a stored barcode is deleted when OK is pressed.
        itemRef = ListBoxExBarcodes.SelectedItem
        If Not itemRef Is Nothing Then
            ListBoxExBarcodes.Items.Remove(itemRef)
        Else
            Dim msgBox As New frmMsgBox("Error", "No Barcode Selected")
            msgBox.initOK()
            msgBox.ShowDialog()
            msgBox.Dispose()
        End If
    End Sub

    Private Sub frmAddRemoveBarcodes_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        ' See if the item has been removed.
        For Each rec As cBarcodeRec In m_arrExistingBarcodes
            If Not rec Is Nothing Then
                Dim bFound As Boolean = False

                For Each item As ListBoxEx.ListBoxExItem In ListBoxExBarcodes.Items
                    If Not item Is Nothing Then
                        If cUtilities.ObjectToString(item.Item(1, 1)) = rec.m_szBarCode Then
                            bFound = True
                            Exit For
                        End If
                    End If
                Next
                ' Not in list, remove
                If bFound = False Then
                    ' The delete runs at once for each stored barcode whose text no longer appears
                    ' in any list row.
                    m_rstBarCodes.Execute("DELETE FROM BARCODES WHERE ID=" & rec.m_lID, True)
                End If
            End If
        Next

        For Each item As ListBoxEx.ListBoxExItem In ListBoxExBarcodes.Items
            If Not item Is Nothing Then
                ' Only rows added in this session are written; tagged rows already exist.
                If item.ItemData() Is Nothing Then
                    Dim szBarcode As String = item.Item(1, 1)
                    ' A barcode removed and re-added keeps its text, so it escapes the delete
                    ' above and is found here and edited rather than duplicated.
                    If (m_rstBarCodes.Find("Barcode='" & Replace(szBarcode, "'", "''") & "' AND PluNo=" & m_lPluNo, False)) Then
                        m_rstBarCodes.Edit()
                    Else
                        m_rstBarCodes.AddNew()
                    End If

                    m_rstBarCodes.SetFields("PluNo", m_lPluNo)
                    m_rstBarCodes.SetFields("Barcode", szBarcode)
                    m_rstBarCodes.Update()
                    m_rstBarCodes.Close()
                End If
            End If
        Next

        ' Runs once, after all deletes and writes, before the form closes with OK.
        m_rstBarCodes.Cache()
        CloseForm(DialogResult.OK)
    End Sub
End Class
