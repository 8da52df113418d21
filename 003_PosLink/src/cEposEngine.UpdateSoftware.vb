' Runs a software update of this till and reports the outcome as a KEYRETURN_STRUCT. On an
' operating system version below 10 it first falls back from .NET Core to .NET Framework. Unless
' repatching, it can warn about open tracks. It then uses frmUpdatePos to decide whether to update
' and to get the update file name and the tills done. Finally it closes the clerk session and
' hands that file to cCheckForUpdates.LoadProgupdate, returning AppKill when the load succeeds.
Imports PosLink.cEngineBase
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase
    Private Const DATADUMPCHECK_SECONDS As Integer = 10

    Private Function UpdateSoftware( _
                      ByRef objJournal As CustomControl.CustomJournal, _
                      ByVal eUpdateMethod As frmUpdatePos.eNumUpdateMethod, _
                      ByVal bCheckForOpenTracks As Boolean, _
                      ByVal szUpdateToVersion As String, _
                      ByRef objRearForm As CustomControl.frmRearScreen, _
                      ByVal bUnattended As Boolean, _
                      ByVal bRepatch As Boolean, _
                      ByRef objRearDisplay As cRearDisplay, _
                      ByRef objSalesBroadcast As cSalesBroadcast, _
                      ByRef objCCTVDevice As cCCTVDevice, _
                      ByRef objCurrentClerk As cClerkRec, _
                      ByRef objTrans As cTransaction, _
                      ByVal bBeta As Boolean, _
                      ByVal objThisEcr As cECRRec, _
                      ByVal eFrameWork As cECRRec.SoftwareFrameWorkTypes) As KEYRETURN_STRUCT

        Dim KeyRet As New KEYRETURN_STRUCT
        ' The result starts as ResultOK, so declining in the update form or getting no update file
        ' still returns ResultOK.
        KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
        KeyRet.szText = String.Empty

        'Check to see if the OS supports .Net Core
        If cUtilities.OSVersionNo() < 10 Then
            ' Only the framework value passed on to frmUpdatePos changes here, and the log records
            ' the OS version that forced the fallback.
            If eFrameWork = cECRRec.SoftwareFrameWorkTypes.Core Then
                eFrameWork = cECRRec.SoftwareFrameWorkTypes.NetFramework
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eTypeError, "Cannot Use .Net Core as OS Version is " & cUtilities.OSVersionNo(), cLog.SeverityLevel.seTrace)
            End If
        End If


        Dim bShowsQuestions As Boolean = False
        ' Only the three interface methods show dialogs; every other method runs with no
        ' open-track prompt and no visible update form.
        Select Case eUpdateMethod
            Case frmUpdatePos.eNumUpdateMethod.eShowQuestions
                bShowsQuestions = True
            Case frmUpdatePos.eNumUpdateMethod.eUpdateAllTerminalsWithInterface
                bShowsQuestions = True
            Case frmUpdatePos.eNumUpdateMethod.eUpdateThisTerminalWithInterface
                bShowsQuestions = True
            Case Else
                bShowsQuestions = False
        End Select

        If bRepatch = False Then
            If bCheckForOpenTracks = True Then
                Dim objTracking As New cTracking
                ' Open tracks are looked up for this ECR only and are never checked on a repatch.
                Dim objTracks As Collection = objTracking.GetAllOpenTracks(gblOptions.cThisECR)

                Dim bContinue As Boolean = False
                If objTracks.Count > 0 Then
                    Dim objTrack As cTrackMasterRec
                    Dim szTracks As String = String.Empty
                    ' Builds a comma-separated list for the warning, such as "A, B" for two
                    ' tracks.
                    For Each objTrack In objTracks
                        If szTracks.Length > 0 Then szTracks &= ", "
                        szTracks = szTracks & objTrack.TypeString
                    Next

                    If bShowsQuestions Then
                        ' Cancel is passed as the selected button, and only pressing Continue lets
                        ' the update go ahead past open tracks.
                        If SafeShowMsgBox(cUsrTxt.Txt("Warning"), cUsrTxt.Txt("#1 Open Tracks", objTracks.Count) & vbCrLf & cUsrTxt.Txt("It Is Advised That All Tracks Should Be Cleared Before Upgrading") & vbCrLf & szTracks, 30, cUsrTxt.Txt("Continue"), cUsrTxt.Txt("Cancel"), "", "", frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                            bContinue = True
                        End If
                    Else
                        ' Without dialogs, open tracks are noted but never block the update.
                        bContinue = True
                    End If
                Else
                    bContinue = True
                End If

                If bContinue = False Then
                    ' Stopping here returns ResultError and leaves the function bar page as it is.
                    KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyRet.bResetFunctionBarPage = False
                    Return KeyRet
                End If

            End If
        Else
            ' Repatch - dont check for tracks
        End If


        ' The form is built even when it is not shown, because its DoTheUpdate, TillsDone and
        ' ProgUpdateFileName properties decide what happens next.
        Dim objForm As New frmUpdatePos(szUpdateToVersion, True, eUpdateMethod, bBeta, eFrameWork, bRepatch)
        Dim szTillsDone As String = String.Empty
        Dim szProgUpdateFileName As String = String.Empty
        If bShowsQuestions = True Then
            objForm.AutoCloseTimeOut = 0
            objForm.BringToFront()
            objForm.ShowDialog(m_ObjBaseForm)
        End If


        ' These values are copied out before Dispose, since the form is not used after that.
        Dim bDoUpdate As Boolean = objForm.DoTheUpdate
        szTillsDone = objForm.TillsDone
        szProgUpdateFileName = objForm.ProgUpdateFileName

        objForm.Dispose()
        objForm = Nothing

        If bDoUpdate = True Then
            ' An empty update file name means there is nothing to load, so the till stays logged
            ' on.
            If szProgUpdateFileName.Length > 0 Then

                If bRepatch Then
                    Dim objFileImport As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                    Try
                        ' The Finally block disposes the import request even if unflagging the
                        ' repatch for the tills done throws.
                        objFileImport.UnflagRepatch(szTillsDone)
                    Finally
                        objFileImport.Dispose()
                    End Try
                End If

                Try
                    ' The session is closed before the update loads, and any exception is only
                    ' asserted so that loading still goes ahead.
                    LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eClose, False, False, False, False, True, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "UpdateSoftware", objThisEcr, False)
                Catch ex As Exception
                    DoAssert(ex)
                End Try

                Dim szFileName As String = String.Empty
                If cCheckForUpdates.LoadProgupdate(gblOptions.szAppPath, False, cCheckForUpdates.eNumSoftware.ePosLink, szFileName, szProgUpdateFileName, gblOptions.bWindowMode) Then
                    ' AppKill is returned only when LoadProgupdate returns True; otherwise the
                    ' result stays ResultOK.
                    KeyRet.iRetCode = EngineEnums.eNumRetCode.AppKill
                End If
            End If
        End If

        Return KeyRet
    End Function

End Class
