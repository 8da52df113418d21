' Runs end-of-day steps for the EPOS engine: an automatic batch report, the cash declaration
' dialog, and a check for engineer clerks requesting Z clears. RunEODBatchReport loads the batch
' report header chosen by a global option, adjusts it for an unattended on-screen run and passes
' it to RunBatchReport. ShowCashDec_Function reads drawer and weighment flags from the cash dec
' function record and refuses to continue while tracks are open. Otherwise it may skip the dialog
' when no declaration is needed, or open the drawer and show frmCashDec modally. EngineerZWarning
' tells the caller whether an engineer clerk's batch report would have Z cleared.
Imports EposDatabase.Conversions
Imports CustomControl
Imports System.Drawing.Printing
Imports EposDatabase
Imports SingleInstancing
Imports PosLink.cCommsPortFactory.TraceManager
Imports System.IO.Ports
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports EposDatabase.cXeroTenant
Imports Newtonsoft.Json
Imports EposDatabase.cStockNewLineAitemRec
Imports EposDatabase.cButtonRec
Imports EposDatabase.cFunctionsRec
Imports EposDatabase.FunctionFlags
Imports PosLink.cCommsPortFactory
Partial Public Class cEposEngine
    Inherits cEngineBase


    Private Sub RunEODBatchReport(ByRef objReportViewer As ReportView, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByVal objThisECR As EposDatabase.cECRRec)
        ' An option value of zero or less turns the end-of-day report off.
        If cGlobalOptions.GetOption.m_lBatchReportToRunAtEOD > 0 Then
            Dim objBatchReportsHead As New cBatchReportsHead
            Dim objBatchReportsHeadRec As cBatchReportsHeadRec = Nothing

            ' Only the first matching row is read; if Open fails or returns no rows, the header
            ' record stays Nothing and no report runs.
            If objBatchReportsHead.Open("Select * From " & objBatchReportsHead.TableName & " Where ReportNo=" & cGlobalOptions.GetOption.m_lBatchReportToRunAtEOD, False) AndAlso Not objBatchReportsHead.EOF Then
                objBatchReportsHeadRec = New cBatchReportsHeadRec
                objBatchReportsHeadRec.InitFromDatabase(objBatchReportsHead)
                ' A CashDec view type becomes Screen, and the settings below force a
                ' single-terminal, unconsolidated report without cash declaration.
                If objBatchReportsHeadRec.m_eViewType = cBatchReportsHead.eNumViewTypes.CashDec Then objBatchReportsHeadRec.m_eViewType = cBatchReportsHead.eNumViewTypes.Screen
                objBatchReportsHeadRec.m_bNoTerminalSelection = True
                objBatchReportsHeadRec.m_bConsolidate = False
                objBatchReportsHeadRec.m_bCashdec = False
            End If
            ' Close runs whether or not the query succeeded.
            objBatchReportsHead.Close()
            If objBatchReportsHeadRec IsNot Nothing Then
                RunBatchReport(Nothing, objBatchReportsHeadRec, True, Nothing, objCurrentClerk, objReportViewer, objKeyEventArgs, objRearDisplay, objThisECR)
            End If
        End If
    End Sub

    Private Function ShowCashDec_Function(ByVal bSendStockNetFileDirect As Boolean,
                                          ByVal bOnlyShowIfRequired As Boolean,
                                          ByVal bCompulsoryValues As Boolean,
                                          ByVal objRec As EposDatabase.cFunctionsRec,
                                          ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                          ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                          ByRef objRearDisplay As EposDatabase.cRearDisplay,
                                          ByVal objThisECR As EposDatabase.cECRRec,
                                          ByVal bUnattended As Boolean) As System.Windows.Forms.DialogResult

        ' Support end of day float
        Dim bRequestFloatCashed As Boolean = cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.optCashDec_EODFloatCash)
        Dim objReportTotals As New EposDatabase.cReportTotals
        ' Without a function record, the drawer value stays 0 and both flags stay False.
        Dim eOpensDrawer As EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags = 0
        Dim bReportWeighments As Boolean
        Dim bAllowToEndFloat As Boolean

        Dim iNoOfOpenTracks As Integer = 0


        ' Callers may pass Nothing, in which case the cash dec function record is looked up by its
        ' function type.
        If objRec Is Nothing Then
            ' Get the function record.
            objRec = (New EposDatabase.cFunctions).FindFunctionByType(EposDatabase.cFunctions.FunctionKey.entCashDec)
        End If
        If objRec IsNot Nothing Then
            Dim objFlags As New FunctionFlags.cCashDec(objRec)
            eOpensDrawer = objFlags.m_iOpensDrawer
            bReportWeighments = objFlags.GetFlag(FunctionFlags.cCashDec.Flags.ReportWeighments)
            bAllowToEndFloat = objFlags.GetFlag(FunctionFlags.cCashDec.Flags.AllowToEndFloat)
        End If
        ' Open tracks are only checked when the ReportWeighments flag is set.
        If bReportWeighments Then

            Dim curTrackMaster As New cTracking
            Dim trackCol As Collection = curTrackMaster.GetAllOpenTracks(mainModule.gblOptions.cThisECR)

            iNoOfOpenTracks = trackCol.Count
            If iNoOfOpenTracks > 0 Then
                Dim objTrack As cTrackMasterRec
                Dim sString As String = String.Empty
                ' Builds a comma-separated list of track types, e.g. two tracks give "A, B".
                For Each objTrack In trackCol
                    If sString.Length > 0 Then
                        sString &= ", "
                    End If
                    sString &= objTrack.TypeString
                Next

                SafeShowMsgBox(cUsrTxt.Txt("Error"), (trackCol.Count) & " " & cUsrTxt.Txt("Open Tracks") & vbNewLine & _
                   sString, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)


            End If

            ' The tracking connection is released whether or not any tracks were open.
            curTrackMaster.Disconnect()
            ' Cancel is the final result when tracks are open, because the block below is skipped;
            ' with no open tracks it is replaced later.
            ShowCashDec_Function = Windows.Forms.DialogResult.Cancel
        End If

        ' Stays 0 when weighments are not reported, so the declaration path always runs in that
        ' case.
        If iNoOfOpenTracks <= 0 Then


            If bOnlyShowIfRequired Then
                Dim dCashExp As Double = 0
                Dim dCashInRet As Double = 0
                ' Returning OK here ends the call before weighments are cleared or the drawer is
                ' opened.
                If Not objReportTotals.CashDecRequired(dCashExp, dCashInRet) Then
                    'Cash dec not required.
                    Return Windows.Forms.DialogResult.OK
                End If
            End If

            'Clear Weighments
            'Clear weighments extract
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.optCashBalanceResetsWeighments) Then
                ' Weighment totals are deleted before the dialog is shown, so they stay cleared
                ' even if the declaration is cancelled.
                objReportTotals.DeleteSales(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.StockWeighReport, -1, -1, -1)
                objReportTotals.DeleteSales(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.Weighing, -1, -1, -1)
            End If


            'This must get done after the call to CashDecRequired()
            'Opens drawer straight away
            OpenDrawerFromFunction(eOpensDrawer, objCurrentClerk, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
            Dim objCashDec As New frmCashDec(bRequestFloatCashed, _
            bSendStockNetFileDirect, bCompulsoryValues, objCurrentClerk, GetCurrentSession, bAllowToEndFloat)

            ' Shown modally over the base form; DialogResult is read before Dispose.
            objCashDec.ShowDialog(m_ObjBaseForm)
            ShowCashDec_Function = objCashDec.DialogResult
            objCashDec.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Returns True only for an engineer clerk whose report has a Z clear level or resets all
    ''' reports; a Nothing clerk or report gives False. bDontShowWarning lets callers test without a
    ''' popup.
    ''' </summary>
    Private Function EngineerZWarning(ByRef objClerk As EposDatabase.cClerkRec, ByVal objBatchReportsHeadRec As EposDatabase.cBatchReportsHeadRec,
                                      ByVal bDontShowWarning As Boolean) As Boolean
        Dim bEngineerZWarning As Boolean = False

        If objClerk IsNot Nothing AndAlso objBatchReportsHeadRec IsNot Nothing AndAlso objClerk.EngineerClerk Then

            If objBatchReportsHeadRec.m_bZClearLevel Then
                bEngineerZWarning = True
            End If

            If objBatchReportsHeadRec.ZResetAllReports Then
                bEngineerZWarning = True
            End If

            If bEngineerZWarning AndAlso Not bDontShowWarning Then
                SafeShowMsgBox("Warning", "Engineer Clerk Will Not Z Clear Batch Reports", 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
        End If
        Return bEngineerZWarning
    End Function

End Class
