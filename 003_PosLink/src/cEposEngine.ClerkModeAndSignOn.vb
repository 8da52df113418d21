' Decides whether a clerk may sign on or off in the engine's current state, and lets the user pick
' one bill when a table holds several. It also writes the clerk's name or the running total to the
' rear display at sign-on, and shows the new-orders and barcode-not-found message boxes. The two
' message-box methods check InvokeRequired and re-run on the UI thread through
' m_ObjBaseForm.Invoke. m_ObjBaseForm is also the owner of every dialog shown here. LoadComplete
' ends the start-up phase by taking the stock count-down flag and clearing m_bLoading.
Option Strict On

Imports EposDatabase
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cUtilities


Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Constants"
#End Region

#Region "Member Variables"

#End Region

#Region "Properties"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Starts from True, and each blocking condition below only sets False, never back to True, so
    ''' the checks can run in any order. eProgramMode and eTableManagementMode do not block by mode
    ''' alone, but an open program or split-bill form still blocks further down.
    ''' </summary>
    Public Function CanClerkOnOffMode(ByVal bCheckInKeyCount As Boolean) As Boolean
        Dim bRes As Boolean = True


        Select Case CurrentMode
            Case EngineEnums.eMode.eCondmentMode
                bRes = False
            Case EngineEnums.eMode.ePluOptions
                bRes = False
            Case EngineEnums.eMode.ePaymentScreen
                bRes = False
            Case EngineEnums.eMode.eSplitBill
                bRes = False
            Case EngineEnums.eMode.eProgramMode

            Case EngineEnums.eMode.eTableManagementMode

        End Select

        ' With bCheckInKeyCount True and one key still being handled (m_lHandleKeyCount = 1), sign
        ' on/off is refused.
        If bCheckInKeyCount AndAlso m_lHandleKeyCount > 0 Then
            bRes = False
        End If

        ' A non-empty MainPluKey means a condiment is still being attached to a main PLU, so
        ' switching clerk is refused.
        If gblOptions.objCurrentTransaction IsNot Nothing AndAlso gblOptions.objCurrentTransaction.ActiveCondiment.MainPluKey <> String.Empty Then
            bRes = False
        End If
        If ProcessingPaymentCount > 0 Then
            bRes = False
        End If
        If m_objCurrentProgForm IsNot Nothing Then
            bRes = False
        End If
        If m_objCurrentSplitBillForm IsNot Nothing Then
            bRes = False
        End If
        Return bRes
    End Function

    ''' <summary>
    ''' Returns the chosen status entry, or Nothing when the list is cancelled or no entry has a
    ''' file name. Only entries with a non-empty FileName are ever returned.
    ''' </summary>
    Private Function GetTableSelection(ByVal objTableSelected As CustomControl.TablePlanDetRec) As CustomControl.cTablePlanStatusInfo
        Dim objBill As CustomControl.cTablePlanStatusInfo = Nothing
        Dim objTableBill As CustomControl.cTablePlanStatusInfo
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

        ' Count includes entries with an empty FileName. So two entries with only one file name
        ' still open the list, which then offers a single row.
        If objTableSelected.StatusInfo.Count > 1 Then
            Dim frmList As New frmListSelection


            frmList.Title = cUsrTxt.Txt("Select A Bill")
            frmList.AddCol(1, "XXXXXXXX", cUsrTxt.Txt("Bill No"))
            frmList.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Description"))
            frmList.ShowHeaders = True

            For Each objTableBill In objTableSelected.StatusInfo
                If objTableBill.FileName.Length > 0 Then
                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, objTableBill.m_lBillNo)
                    objItem.SetItem(2, 1, objTableBill.BillStatusDesc)
                    ' The entry itself is stored on the row so that SelectedItem can be cast
                    ' straight back to it below.
                    objItem.ItemData = objTableBill
                    frmList.AddItem(objItem)
                End If
            Next

            frmList.ShowDialog(m_ObjBaseForm)
            ' Any result other than OK leaves objBill as Nothing.
            If frmList.DialogResult = DialogResult.OK Then
                objBill = CType(frmList.SelectedItem, CustomControl.cTablePlanStatusInfo)
            End If
            frmList.Dispose()
            frmList = Nothing
        Else
            ' With zero or one entry, no dialog is shown: the first entry with a file name is
            ' taken, or Nothing if there is none.
            For Each objTableBill In objTableSelected.StatusInfo
                If objTableBill.FileName.Length > 0 Then
                    objBill = objTableBill
                    Exit For
                End If
            Next
        End If

        Return objBill
    End Function

    ''' <summary>
    ''' Does nothing unless there is a display to write to and both the clerk and the transaction
    ''' are given. When both the display object and the rear form exist, both are written.
    ''' </summary>
    Public Sub RearMessageSignOn(ByVal objClerkRec As cClerkRec,
                                 ByRef objTrans As cTransaction, ByRef objRearDisplay As cRearDisplay)
        Dim szLine1 As String = String.Empty

        ' Display YOUR SERVER IS... on clerk sign on
        If objRearDisplay IsNot Nothing OrElse m_objRearForm IsNot Nothing Then
            szLine1 = String.Empty


            If objClerkRec IsNot Nothing AndAlso objTrans IsNot Nothing Then
                If Not objClerkRec.m_bNoClerkOnDisplay Then
                    szLine1 = objClerkRec.Description
                End If
                ' Engineer clerks get the logged-off message instead of a greeting. szLine1 set
                ' just above is then unused.
                If objClerkRec.EngineerClerk Then
                    Me.ShowLoggedOffMessage(objRearDisplay)
                    Return
                End If

                ' The total is rounded to 2 places before the zero test. A total of 0.004 counts
                ' as an empty sale and gets the greeting, while 0.01 shows TOTAL with the amount.
                If System.Math.Round(objTrans.SaleTotal(False, False), 2) = 0 Then
                    If szLine1.Length > 0 Then
                        AddDisplayLines(cGlobalOptions.GetOption.YourServerIsTextLine1, cGlobalOptions.GetOption.YourServerIsTextLine2 + szLine1, objRearDisplay)
                    Else
                        ' Reached when the clerk's name is hidden: both lines are empty, so no
                        ' greeting text is shown.
                        AddDisplayLines(String.Empty, szLine1, objRearDisplay)
                    End If
                Else
                    If objRearDisplay IsNot Nothing Then
                        Dim objRearLines As New cRearDisplayLines
                        objRearLines.AddLine1WithValue(szLine1, String.Empty, 0, 0, False, False)
                        objRearLines.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", CurrencySymbolFormatted, 1, objTrans.SaleTotal(False, False), True, False)
                        objRearDisplay.AddDisplayLines(objRearLines)
                    End If

                    If m_objRearForm IsNot Nothing Then
                        m_objRearForm.AddLine1WithValue(szLine1, String.Empty, 0, 0, False, CustomControl.frmRearScreen.eLineType.eNormal)
                        ' The rear form takes the amount as a Double, hence the conversion of the
                        ' same total.
                        m_objRearForm.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", CurrencySymbolFormatted, 1, System.Convert.ToDouble(objTrans.SaleTotal(False, False)), True, CustomControl.frmRearScreen.eLineType.eNormal)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the default enum value when there is no base form, or when the cross-thread Invoke
    ''' throws. The exception goes to DoAssert.
    ''' </summary>
    Private Function SafeShowNewOrdersArrive(ByVal szTitle As String, ByVal szMessage As String) As frmPopupBase.eButtonSelected
        Dim eResult As frmPopupBase.eButtonSelected = Nothing
        Dim objMsgBox As frmMsgBox
        If m_ObjBaseForm IsNot Nothing Then

            If InvokeRequired Then
                ' Calls itself through the delegate so the dialog is built on the thread that owns
                ' m_ObjBaseForm.
                Dim d As New DelegateShowNewOrdersArrive(AddressOf SafeShowNewOrdersArrive)
                Try
                    eResult = CType(m_ObjBaseForm.Invoke(d, New Object() {szTitle, szMessage}), frmPopupBase.eButtonSelected)
                Catch ex As Exception
                    cEngineBase.DoAssert(ex)
                End Try

                Return eResult
            Else
                objMsgBox = New frmMsgBox(szTitle, szMessage)
                objMsgBox.ButtonText(1, cUsrTxt.Txt("OK"))
                ' On timeout the box closes as if button 1 (OK) were pressed, so an unattended
                ' alert does not stay open.
                objMsgBox.SetAutoCloseTimeOut(60, frmPopupBase.eButtonSelected.eButton1)
                objMsgBox.TopMost = True

                ' The alert sound plays only when OrdersAlert.wav exists in the application
                ' folder.
                If cUtilities.FileExists(gblOptions.szAppPath & "OrdersAlert.wav") Then
                    objMsgBox.PlayAlert(gblOptions.szAppPath & "OrdersAlert.wav", True, 0)
                End If

                objMsgBox.StartPosition = FormStartPosition.CenterParent
                objMsgBox.ShowDialog(m_ObjBaseForm)
                eResult = objMsgBox.ButtonSelected
                objMsgBox.Dispose()
                objMsgBox = Nothing
                Return eResult
            End If

        End If

        Return eResult
    End Function

    ''' <summary>
    ''' When called off the UI thread, the result falls back to eButton2 if Invoke throws or returns
    ''' anything other than an eButtonSelected value.
    ''' </summary>
    Private Function ShowBarCodeNotFound(ByVal szMessage As String) As frmPopupBase.eButtonSelected
        Dim eResultItem As Object
        Dim szButton3 As String


        If InvokeRequired Then
            eResultItem = Nothing

            Dim eResult As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton2

            Try
                eResultItem = m_ObjBaseForm.Invoke(InvokeShowBarCodeNotFound, New Object() {szMessage})
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
            End Try

            If eResultItem IsNot Nothing AndAlso TypeOf eResultItem Is frmPopupBase.eButtonSelected Then
                eResult = CType(eResultItem, frmPopupBase.eButtonSelected)
            End If

            Return eResult
        Else
            szButton3 = String.Empty

            ' The third button is offered only when the barcode-add flag is on. Otherwise its text
            ' stays empty.
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowBarcodeAdd) = True Then
                szButton3 = cUsrTxt.Txt("Add New")
            End If

            ' Times out after 30 with button 1 (OK) as the default answer.
            Return SafeShowMsgBox(cUsrTxt.Txt("Error"), szMessage, 30, cUsrTxt.Txt("OK"), szButton3, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
        End If
    End Function

    ''' <summary>
    ''' Returns 0 unless the terminal's PosMode is 2 (kiosk). In kiosk mode it returns the
    ''' configured start keyboard when there is no transaction, or when the transaction has not yet
    ''' passed the kiosk start. For example, in kiosk mode with PastKioskStart True the result is 0.
    ''' </summary>
    Private Function KioskHomeKeyboard(ByRef objTrans As cTransaction) As Integer
        Dim iOption As Integer

        iOption = 0
        If gblOptions.cThisECR.PosMode = 2 Then 'kiosk
            If objTrans Is Nothing Then
                iOption = cGlobalOptions.GetOption.KioskStartKeyboard
            Else
                If Not objTrans.PastKioskStart Then
                    iOption = cGlobalOptions.GetOption.KioskStartKeyboard
                End If
            End If
        End If
        Return iOption
    End Function

    ''' <summary>
    ''' True until the start-up load has completed (LoadComplete), while nothing may free memory
    ''' behind it; the terminal's settings taken up then are taken up as at boot.
    ''' </summary>
    Private m_bLoading As Boolean = True

    ''' <summary>
    ''' The Stock_CountDown flag is read once here, before loading is marked done. Later changes to
    ''' that flag are not picked up by this method.
    ''' </summary>
    Public Sub LoadComplete()
        m_bAdvancedStockCountDown = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Stock_CountDown)
        m_bLoading = False
    End Sub


#End Region
End Class
