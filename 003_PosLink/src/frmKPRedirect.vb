' Lets the operator redirect each kitchen printer (KP) or kitchen video (KV) slot, numbered 1 to
' the configured maximum, to "None", "Local Receipt" or one eligible printer or KV unit. The
' constructor stores which kind is being edited and a flag set that hides some slots.
' ConstructControls then builds a label and a toggle button for each visible slot, and
' SizeControls lays them out on load and resize. OK compares every visible selection with the
' default mapping: any difference rewrites the redirect file through CreateRedirectFile, and no
' difference removes the redirector. Reset clears an active redirect after the operator confirms.
Option Strict On
Option Explicit On
Imports EposDatabase
Public Class frmKPRedirect
    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' Created by SizeControls the first time it is needed and then reused for every later text
    ''' measurement.
    ''' </summary>
    Private m_objGraphics As System.Drawing.Graphics = Nothing
    ''' <summary>
    ''' Set only by the KP constructor. When its flag for slot i is set, slot i gets no controls and
    ''' is skipped on OK.
    ''' </summary>
    Private m_objKPFlags As EposDatabase.FunctionFlags.cKPRedirect

    ''' <summary>
    ''' Set only by the KV constructor and used for hiding slots in the same way as the KP flags. If
    ''' both were set, the KV flag would win, because it is checked second.
    ''' </summary>
    Private m_objKVFlags As EposDatabase.FunctionFlags.cKVRedirect

    ''' <summary>
    ''' Supplies the slot counts (MaxKP, MaxKV), the current mapping that preselects each toggle,
    ''' and the default mapping that OK compares against.
    ''' </summary>
    Private m_rstKPKVOptions As New EposDatabase.cKPKVOptions
    ''' <summary>
    ''' Chooses which slot count, record table, file name and redirector type each method uses.
    ''' eNone leads to no controls, and OK closes without writing or deleting anything.
    ''' </summary>
    Public Enum eKPKVType
        eNone
        eKP
        eKV
    End Enum

    Private m_eType As eKPKVType
    ''' <summary>
    ''' Holds every label and toggle created so far, keyed by the name each had at creation ("Label"
    ''' &amp; i, "Button" &amp; i). Reset rebuilds the form with ConstructControls, and this table
    ''' lets it reuse those controls instead of adding duplicates.
    ''' </summary>
    Private m_arrAddedControls As New Hashtable

    ''//---------------------------------------------------------------------------------
    Public Sub New(ByVal objFlags As EposDatabase.FunctionFlags.cKPRedirect, ByVal eType As eKPKVType)
        ' The flags and the type must be stored before ConstructControls runs, because it reads
        ' both to decide which slots get controls.
        m_objKPFlags = objFlags
        m_eType = eType
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        DeleteButtonText = "Reset"
        ' The Reset (delete) button appears only when a redirect of this kind is already active,
        ' so there is something to clear.
        Select Case m_eType
            Case eKPKVType.eKP
                Title = EposDatabase.cUsrTxt.Txt("KP Redirect")
                WantDeleteButton = cKPKVOptions.RedirectActive(cKPKVOptions.ePrinterRecType.ePrinter)
            Case eKPKVType.eKV
                Title = EposDatabase.cUsrTxt.Txt("KV Redirect")
                WantDeleteButton = cKPKVOptions.RedirectActive(cKPKVOptions.ePrinterRecType.eKitchenVideo)
            Case Else
                WantDeleteButton = False
        End Select
        ConstructControls()
    End Sub

    ''//---------------------------------------------------------------------------------
    Public Sub New(ByVal objFlags As EposDatabase.FunctionFlags.cKVRedirect, ByVal eType As eKPKVType)
        ' Mirrors the KP constructor but stores KV flags. m_objKPFlags stays Nothing, so only the
        ' KV flags hide slots.
        m_objKVFlags = objFlags
        m_eType = eType
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        DeleteButtonText = "Reset"
        Select Case m_eType
            Case eKPKVType.eKP
                Title = EposDatabase.cUsrTxt.Txt("KP Redirect")
                WantDeleteButton = cKPKVOptions.RedirectActive(cKPKVOptions.ePrinterRecType.ePrinter)
            Case eKPKVType.eKV
                Title = EposDatabase.cUsrTxt.Txt("KV Redirect")
                WantDeleteButton = cKPKVOptions.RedirectActive(cKPKVOptions.ePrinterRecType.eKitchenVideo)
            Case Else
                WantDeleteButton = False
        End Select


        ConstructControls()
    End Sub

    ''//---------------------------------------------------------------------------------
    Private Sub SizeControls()
        ' Places the controls that ConstructControls created. Controls are found by their final
        ' names, so any slot without both controls is left alone.
        Dim iMaxKitchen As Integer = 0

        Select Case m_eType
            Case eKPKVType.eKP
                iMaxKitchen = m_rstKPKVOptions.MaxKP
            Case eKPKVType.eKV
                iMaxKitchen = m_rstKPKVOptions.MaxKV
        End Select
        If iMaxKitchen > 0 Then
            Dim objLabel As Label
            Dim objButton As CustomControl.ButtonToggleControl
            Dim i As Integer
            ' Rows divide the whole working area by the full slot count, including hidden slots,
            ' so hidden slots leave empty space at the bottom. Example: WorkingAreaHeight 400 and
            ' MaxKP 8 give 50-pixel rows, with controls 48 pixels tall.
            Dim iRowHeight As Integer = CInt(WorkingAreaHeight / iMaxKitchen)
            Dim iTop As Integer = TitleHeight
            Dim iLeft As Integer = 10
            Dim szStyleSize As System.Drawing.SizeF
            szStyleSize = New System.Drawing.SizeF
            ' The Graphics object is created lazily on first layout and kept in the field for
            ' later resizes.
            If m_objGraphics Is Nothing Then
                m_objGraphics = CreateGraphics()
            End If
            ' Measuring a fixed sample gives every label the same width, wide enough for "KP "
            ' plus three characters, whatever its actual number.
            szStyleSize = m_objGraphics.MeasureString("KP XXX", Font)
            For i = 1 To iMaxKitchen
                Dim bFlag As Boolean = False
                If m_objKPFlags IsNot Nothing Then
                    bFlag = m_objKPFlags.GetFlag(CType(i, EposDatabase.FunctionFlags.cKPRedirect.Flags))
                End If
                If m_objKVFlags IsNot Nothing Then
                    bFlag = m_objKVFlags.GetFlag(CType(i, EposDatabase.FunctionFlags.cKVRedirect.Flags))
                End If
                ' A hidden slot does not advance iTop, so the visible rows close up with no gaps
                ' between them.
                If (Not bFlag) Then
                    If Controls.ContainsKey("lblKP" & CStr(i)) Then
                        objLabel = CType(Controls.Item("lblKP" & CStr(i)), System.Windows.Forms.Label)
                    Else
                        objLabel = Nothing
                    End If
                    If Controls.ContainsKey("btnControl" & CStr(i)) Then
                        objButton = CType(Controls.Item("btnControl" & CStr(i)), CustomControl.ButtonToggleControl)
                    Else
                        objButton = Nothing
                    End If

                    If (Not objButton Is Nothing And Not objLabel Is Nothing) Then
                        objLabel.Left = iLeft
                        objLabel.Top = iTop
                        objLabel.Width = CInt(szStyleSize.Width)
                        objLabel.Height = iRowHeight - 2
                        ' The button starts after the label plus a 2-pixel gap plus the left
                        ' margin again. Example: a 50-pixel label puts the button at 10 + 50 + 2 +
                        ' 10 = 72.
                        objButton.Left = objLabel.Left + objLabel.Width + 2 + iLeft
                        objButton.Top = iTop
                        ' The button stretches to the client width, keeping a right margin equal
                        ' to the left margin.
                        objButton.Width = ClientRectangle.Width - (objButton.Left + iLeft)
                        objButton.Height = iRowHeight - 2
                        iTop = iTop + iRowHeight
                    End If
                End If
            Next

        End If
    End Sub

    ''//---------------------------------------------------------------------------------
    Private Sub ConstructControls()
        ' Builds or refreshes the per-slot controls. It first collects the selectable targets,
        ' then fills one toggle per visible slot with the same option list and preselects the
        ' entry that matches the current mapping.
        Dim iMaxKitchen As Integer = 0
        Dim i As Integer
        Dim objLabel As Label
        Dim objButton As CustomControl.ButtonToggleControl
        Dim objKPKVOptions As New Collection
        Dim objItem As CustomControl.ButtonToggleControl.cButtonToggleItem
        Dim rstPrinter As EposDatabase.cPrintersRec
        Dim rstKVRec As EposDatabase.cKitchenVideoRec
        Select Case m_eType
            Case eKPKVType.eKP
                iMaxKitchen = m_rstKPKVOptions.MaxKP
                Dim rstPrinters As New EposDatabase.cPrinters
                ' Records are read in PrinterNo order, so the toggle options appear in that order.
                ' Records with DisableKPRedirect set are left out as targets.
                rstPrinters.OrderBy = "PrinterNo"
                rstPrinters.Find(String.Empty, True)
                Do While Not rstPrinters.EOF
                    rstPrinter = New EposDatabase.cPrintersRec
                    rstPrinter.InitFromDatabase(rstPrinters)
                    If Not rstPrinter.DisableKPRedirect Then
                        objKPKVOptions.Add(rstPrinter)
                    End If
                    rstPrinters.MoveNext()
                Loop
                rstPrinters.Close()
                rstPrinters = Nothing
            Case eKPKVType.eKV
                iMaxKitchen = m_rstKPKVOptions.MaxKV
                ' Same collection pass as for printers, this time over kitchen video records in
                ' KVNo order.
                Dim rstKV As New EposDatabase.cKitchenVideo
                rstKV.OrderBy = "KVNo"
                rstKV.Find(String.Empty, True)
                Do While Not rstKV.EOF
                    rstKVRec = New EposDatabase.cKitchenVideoRec
                    rstKVRec.InitFromDatabase(rstKV)
                    If Not rstKVRec.DisableKPRedirect Then
                        objKPKVOptions.Add(rstKVRec)
                    End If
                    rstKV.MoveNext()
                Loop
                rstKV.Close()
                rstKV = Nothing
        End Select
        ' The "Local Receipt" option carries a record whose number is -1. OK and
        ' CreateRedirectFile read that number back, so the local choice is stored as -1, while
        ' "None" carries Nothing and is stored as 0.
        Dim rstPrinterRec As New EposDatabase.cPrintersRec
        rstPrinterRec.m_lPrinterNo = -1
        Dim rstLocalKVRec As New EposDatabase.cKitchenVideoRec
        rstLocalKVRec.m_lKVNo = -1
        If iMaxKitchen > 0 Then
            For i = 1 To iMaxKitchen
                Dim bFlag As Boolean = False
                If m_objKPFlags IsNot Nothing Then
                    bFlag = m_objKPFlags.GetFlag(CType(i, EposDatabase.FunctionFlags.cKPRedirect.Flags))
                End If
                If m_objKVFlags IsNot Nothing Then
                    bFlag = m_objKVFlags.GetFlag(CType(i, EposDatabase.FunctionFlags.cKVRedirect.Flags))
                End If
                ' A flagged slot gets no controls at all. OK and CreateRedirectFile then find no
                ' button for it and skip it.
                If (Not bFlag) Then
                    Dim bAdd As Boolean = False
                    ' On a rebuild the existing control is taken from the table, and bAdd stays
                    ' False. That only happens when both the label and the button already exist.
                    If m_arrAddedControls.ContainsKey("Label" & CStr(i)) Then
                        objLabel = CType(m_arrAddedControls.Item("Label" & CStr(i)), Label)
                    Else

                        bAdd = True
                        objLabel = New Label
                        objLabel.Name = "Label" & CStr(i)
                        m_arrAddedControls.Add(objLabel.Name, objLabel)
                    End If
                    If m_arrAddedControls.ContainsKey("Button" & CStr(i)) Then
                        objButton = CType(m_arrAddedControls.Item("Button" & CStr(i)), CustomControl.ButtonToggleControl)
                    Else

                        bAdd = True
                        objButton = New CustomControl.ButtonToggleControl
                        objButton.Name = "Button" & CStr(i)
                        m_arrAddedControls.Add(objButton.Name, objButton)
                    End If
                    objLabel.BackColor = Color.Transparent
                    objButton.BackColor = Color.Transparent
                    objLabel.TextAlign = ContentAlignment.MiddleCenter
                    objLabel.ForeColor = ForeColor
                    objButton.ForeColor = ForeColor
                    objLabel.Font = Font
                    objButton.Font = Font


                    Select Case m_eType
                        Case eKPKVType.eKP
                            objLabel.Text = "KP " & CStr(i)
                        Case eKPKVType.eKV
                            objLabel.Text = "KV " & CStr(i)

                    End Select
                    objLabel.Visible = True
                    objButton.Visible = True
                    ' Controls are renamed after they are stored, so the table keeps its
                    ' creation-name keys, while SizeControls, OK and CreateRedirectFile look them
                    ' up in Controls by these new names.
                    objLabel.Name = "lblKP" & CStr(i)
                    objButton.Name = "btnControl" & CStr(i)
                    ' Clearing the existing buttons first stops a rebuild from appending a second
                    ' copy of the option list.
                    objButton.Cols = 0
                    objButton.ClearButtons()
                    Select Case m_eType
                        Case eKPKVType.eKP
                            objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
                            objItem.m_szDescription = "None"
                            objItem.m_objItemData = Nothing

                            ' A mapping of 0 preselects "None", a mapping of -1 preselects "Local
                            ' Receipt", and any other value preselects the target record with that
                            ' number. Example: a mapping of 4 for slot 2 selects printer 4, if
                            ' printer 4 is not excluded.
                            If m_rstKPKVOptions.Mapping(cKPKVOptions.ePrinterRecType.ePrinter, i) = 0 Then
                                objItem.m_bSelected = True
                            End If
                            objButton.AddButton(objItem)
                            objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
                            objItem.m_szDescription = "Local Receipt"
                            objItem.m_objItemData = rstPrinterRec
                            If m_rstKPKVOptions.Mapping(cKPKVOptions.ePrinterRecType.ePrinter, i) = rstPrinterRec.m_lPrinterNo Then
                                objItem.m_bSelected = True
                            End If
                            objButton.AddButton(objItem)

                            For Each rstPrinter In objKPKVOptions
                                objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
                                objItem.m_szDescription = rstPrinter.Description
                                objItem.m_objItemData = rstPrinter
                                If m_rstKPKVOptions.Mapping(cKPKVOptions.ePrinterRecType.ePrinter, i) = rstPrinter.m_lPrinterNo Then
                                    objItem.m_bSelected = True
                                End If
                                objButton.AddButton(objItem)
                            Next
                        ' Same option list as for KP, built from kitchen video records and KV
                        ' mappings.
                        Case eKPKVType.eKV
                            objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
                            objItem.m_szDescription = "None"
                            objItem.m_objItemData = Nothing

                            If m_rstKPKVOptions.Mapping(cKPKVOptions.ePrinterRecType.eKitchenVideo, i) = 0 Then
                                objItem.m_bSelected = True
                            End If
                            objButton.AddButton(objItem)
                            objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
                            objItem.m_szDescription = "Local Receipt"
                            objItem.m_objItemData = rstLocalKVRec
                            If m_rstKPKVOptions.Mapping(cKPKVOptions.ePrinterRecType.eKitchenVideo, i) = rstLocalKVRec.m_lKVNo Then
                                objItem.m_bSelected = True
                            End If
                            objButton.AddButton(objItem)

                            For Each rstKVRec In objKPKVOptions
                                objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
                                objItem.m_szDescription = rstKVRec.Description
                                objItem.m_objItemData = rstKVRec
                                If m_rstKPKVOptions.Mapping(cKPKVOptions.ePrinterRecType.eKitchenVideo, i) = rstKVRec.m_lKVNo Then
                                    objItem.m_bSelected = True
                                End If
                                objButton.AddButton(objItem)
                            Next
                    End Select

                    ' New controls are added to the form only once. Reused controls already belong
                    ' to it and only need repainting.
                    If bAdd Then
                        Controls.Add(objLabel)
                        Controls.Add(objButton)
                    Else
                        objLabel.Invalidate()
                        objButton.Invalidate()
                    End If
                End If
            Next
        End If

    End Sub

    ''//---------------------------------------------------------------------------------
    Private Sub frmKPRedirect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Layout waits for Load so that the client size and the Graphics object reflect the shown
        ' form. Resize repeats the layout later.
        SizeControls()
    End Sub

    ''//---------------------------------------------------------------------------------
    Private Sub frmKPRedirect_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    ''//---------------------------------------------------------------------------------
    Private Sub frmKPRedirect_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeleteButtonPressed
        ' The active state is checked again, because the button may have been pressed after a
        ' reset has already happened.
        Dim bDelete As Boolean = False
        Select Case m_eType
            Case eKPKVType.eKP
                bDelete = cKPKVOptions.RedirectActive(cKPKVOptions.ePrinterRecType.ePrinter)
            Case eKPKVType.eKV
                bDelete = cKPKVOptions.RedirectActive(cKPKVOptions.ePrinterRecType.eKitchenVideo)
        End Select
        If bDelete Then
            Dim frmMsg As New frmMsgBox("Clear", "Clear Redirections")
            frmMsg.initYesNo()
            frmMsg.ShowDialog(Me)
            ' The first button of the yes/no box is taken as confirmation. Any other answer leaves
            ' the redirect untouched.
            If frmMsg.ButtonSelected = eButtonSelected.eButton1 Then
                Select Case m_eType
                    Case eKPKVType.eKP
                        cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.ePrinter)
                    Case eKPKVType.eKV
                        cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.eKitchenVideo)
                End Select
                ' After the redirector is deleted, the controls are rebuilt from the existing ones
                ' so that each toggle's preselection comes from Mapping again. Then the Reset
                ' button is hidden, since no redirect is active.
                ConstructControls()
                Invalidate()
                WantDeleteButton = False
            End If
            frmMsg.Dispose()
            frmMsg = Nothing
        End If
    End Sub

    ''//---------------------------------------------------------------------------------
    Private Sub frmKPRedirect_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        ' Checks whether any visible slot differs from its default. Only then is a redirect file
        ' worth writing; otherwise the redirector is removed so the defaults apply.
        Dim i As Integer
        Dim objButton As CustomControl.ButtonToggleControl
        Dim objItem As CustomControl.ButtonToggleControl.cButtonToggleItem

        Dim iMaxKitchen As Integer = 0
        Dim iSetKitchenNo As Integer
        Dim iDefaultKitchNo As Integer
        Dim bChanged As Boolean = False
        Select Case m_eType
            Case eKPKVType.eKP
                iMaxKitchen = m_rstKPKVOptions.MaxKP
            Case eKPKVType.eKV
                iMaxKitchen = m_rstKPKVOptions.MaxKV
        End Select
        For i = 1 To iMaxKitchen
            Dim bFlag As Boolean = False
            If m_objKPFlags IsNot Nothing Then
                bFlag = m_objKPFlags.GetFlag(CType(i, EposDatabase.FunctionFlags.cKPRedirect.Flags))
            End If
            If m_objKVFlags IsNot Nothing Then
                bFlag = m_objKVFlags.GetFlag(CType(i, EposDatabase.FunctionFlags.cKVRedirect.Flags))
            End If
            If (Not bFlag) Then


                If Controls.ContainsKey("btnControl" & CStr(i)) Then
                    objButton = CType(Controls.Item("btnControl" & CStr(i)), CustomControl.ButtonToggleControl)
                Else
                    objButton = Nothing
                End If
                If objButton IsNot Nothing Then
                    objItem = objButton.SelectedItem
                Else
                    objItem = Nothing
                End If

                Select Case m_eType
                    Case eKPKVType.eKP
                        ' "None" carries no record and counts as 0. Any other item carries a
                        ' printer record whose number, including -1 for the local receipt, is
                        ' compared with the default.
                        If objItem IsNot Nothing Then
                            If objItem.m_objItemData Is Nothing Then
                                iSetKitchenNo = 0
                            Else
                                iSetKitchenNo = CInt(CType(objItem.m_objItemData, EposDatabase.cPrintersRec).m_lPrinterNo)
                            End If
                        End If
                        iDefaultKitchNo = m_rstKPKVOptions.DefaultMapping(cKPKVOptions.ePrinterRecType.ePrinter, i)
                    Case eKPKVType.eKV
                        If objItem IsNot Nothing Then
                            If objItem.m_objItemData Is Nothing Then
                                iSetKitchenNo = 0
                            Else
                                iSetKitchenNo = CInt(CType(objItem.m_objItemData, EposDatabase.cKitchenVideoRec).m_lKVNo)
                            End If
                        End If
                        iDefaultKitchNo = m_rstKPKVOptions.DefaultMapping(cKPKVOptions.ePrinterRecType.eKitchenVideo, i)
                End Select
                ' One difference is enough to make a file necessary, so the scan stops there.
                ' Example: defaults 1, 2, 3 with slot 2 set to "Local Receipt" gives -1, which is
                ' not 2, so bChanged is set.
                If iDefaultKitchNo <> iSetKitchenNo Then
                    bChanged = True
                    Exit For
                End If
            End If
        Next i
        ' A changed selection writes a fresh file. If every slot matches its default, the
        ' redirector is deleted instead, so no file is needed.
        If bChanged Then
            CreateRedirectFile()
        Else
            Select Case m_eType
                Case eKPKVType.eKP
                    cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.ePrinter)
                Case eKPKVType.eKV
                    cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.eKitchenVideo)
            End Select


        End If
        ' The form closes with OK whether it wrote a file or deleted the redirector.
        CloseForm(Windows.Forms.DialogResult.OK)

    End Sub

    ''//---------------------------------------------------------------------------------
    Private Sub CreateRedirectFile()
        ' Writes the redirect file: the existing redirector is removed, then one "slot,target"
        ' line is written for each slot that has a toggle with a selection.
        Dim objStreamWriter As System.IO.StreamWriter = Nothing
        Dim i As Integer
        Dim objButton As CustomControl.ButtonToggleControl
        Dim objItem As CustomControl.ButtonToggleControl.cButtonToggleItem
        Dim iKPKVNo As Integer
        Dim iMaxKPKV As Integer = 0
        Dim szFileName As String = String.Empty
        Select Case m_eType
            Case eKPKVType.eKP
                iMaxKPKV = m_rstKPKVOptions.MaxKP
                ' The old redirector is deleted before the new file is written, so the result
                ' reflects only the current selections.
                cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.ePrinter)
                szFileName = gblOptions.szAppPath & "KPRedirect.txt"
            Case eKPKVType.eKV
                iMaxKPKV = m_rstKPKVOptions.MaxKV
                cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.eKitchenVideo)
                szFileName = gblOptions.szAppPath & "KVRedirect.txt"
        End Select
        If iMaxKPKV > 0 Then
            ' Nothing is written if the writer cannot be opened.
            objStreamWriter = cUtilities.OpenStreamWriter(szFileName, False, False)
            If Not objStreamWriter Is Nothing Then
                For i = 1 To iMaxKPKV
                    If Controls.ContainsKey("btnControl" & CStr(i)) Then
                        objButton = CType(Controls.Item("btnControl" & CStr(i)), CustomControl.ButtonToggleControl)
                    Else
                        objButton = Nothing
                    End If
                    If objButton IsNot Nothing Then
                        objItem = objButton.SelectedItem
                    Else
                        objItem = Nothing
                    End If
                    ' Hidden slots have no button, and a toggle with no selection yields no item,
                    ' so both are left out of the file. Example: slots 1 and 3 on printers 1 and 3
                    ' and slot 2 on "Local Receipt" write "1,1", "2,-1" and "3,3".
                    If objItem IsNot Nothing Then
                        Select Case m_eType
                            Case eKPKVType.eKP
                                If objItem IsNot Nothing Then
                                    If objItem.m_objItemData Is Nothing Then
                                        iKPKVNo = 0
                                    Else
                                        iKPKVNo = CInt(CType(objItem.m_objItemData, EposDatabase.cPrintersRec).m_lPrinterNo)
                                    End If
                                End If
                            Case eKPKVType.eKV
                                If objItem IsNot Nothing Then
                                    If objItem.m_objItemData Is Nothing Then
                                        iKPKVNo = 0
                                    Else
                                        iKPKVNo = CInt(CType(objItem.m_objItemData, EposDatabase.cKitchenVideoRec).m_lKVNo)
                                    End If
                                End If
                        End Select
                        ' Each line holds the slot number and the target number: 0 for "None", -1
                        ' for "Local Receipt", otherwise the printer or KV number.
                        cUtilities.WriteLine(objStreamWriter, CStr(i) & "," & CStr(iKPKVNo))
                    End If
                Next i
                ' Closing the writer is done here, inside the check that it opened, so it only
                ' runs for a writer that was actually created.
                cUtilities.CloseStreamWriter(objStreamWriter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Layout is redone on every resize. Before the controls exist the lookups in SizeControls find
    ''' nothing, so it moves nothing.
    ''' </summary>
    Private Sub frmKPRedirect_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        SizeControls()
    End Sub
End Class
