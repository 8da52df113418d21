''' <summary>
''' Installs a piece of third-party software the till needs (remote access, card-terminal services):
''' its file is fetched from the update server into the till's folder and, unless only the file is
''' wanted, run as an installer and waited for; the till restarts afterwards when asked to.
''' </summary>
Public Class frmInstallSoftware
    Inherits frmPopupBase

    Public Enum eInstallType
        eAccessTeamviewer
        eWorldPayFixedPed
        eWorldPayAtTable
        ePayScenceV1
        eGuardianService
    End Enum

    Private ReadOnly m_eInstallType As eInstallType
    Private ReadOnly m_bReboot As Boolean
    Private ReadOnly m_bFileOnly As Boolean
    Private ReadOnly m_lblStatus As New Label
    Private ReadOnly m_objProgress As New ProgressBar

    ''' <summary>
    ''' bReboot: the till restarts once the install ends. bFileOnly: the file is fetched, not run.
    ''' </summary>
    Public Sub New(ByVal eType As eInstallType, ByVal bReboot As Boolean, ByVal bFileOnly As Boolean)
        m_eInstallType = eType
        m_bReboot = bReboot
        m_bFileOnly = bFileOnly

        m_lblStatus.SetBounds(20, Height - 110, Width - 40, 24)
        m_objProgress.SetBounds(20, Height - 80, Width - 40, 20)
        Controls.Add(m_lblStatus)
        Controls.Add(m_objProgress)
        Title = cUsrTxt.Txt("Install Software")
        Prompt = cUsrTxt.Txt("Install") & " " & FileName & " ?"
        WantOKButton = True
        WantExitButton = True
    End Sub

    ''' <summary>
    ''' The file on the update server for the install: the remote access program, else the install
    ''' kind's name (WorldPayFixedPed.exe for eWorldPayFixedPed).
    ''' </summary>
    Private ReadOnly Property FileName() As String
        Get
            If m_eInstallType = eInstallType.eAccessTeamviewer Then Return "teamviewerqs.exe"
            Return m_eInstallType.ToString().Substring(1) & ".exe"
        End Get
    End Property

    Private Sub frmInstallSoftware_OnOKPressed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnOKPressed
        WantOKButton = False
        WantExitButton = False
        Dim objThread As New Threading.Thread(AddressOf Install)
        objThread.Name = "InstallSoftware"
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    Private Sub frmInstallSoftware_OnCancelPressed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Fetches the file through the update server's proxy settings, runs it (waiting up to 30
    ''' minutes) unless only the file is wanted, then closes with OK; a failure is shown.
    ''' </summary>
    Private Sub Install()
        Dim objProxy As cInterfaces.cProxyInterface = DirectCast(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePosUpdate), cInterfaces.cProxyInterface)
        Dim objUpdate As New cCheckForUpdates(gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eUseServerInstallLocations), objProxy.Address, objProxy.UserName, objProxy.Password, objProxy.Domain, objProxy.Port,
                                              gblOptions.szVersionString, objProxy.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eEnableProxy), objProxy.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eEnableProxyBypass),
                                              objProxy.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eUseProxyProfile), False)
        Dim objFile As cCheckForUpdates.cGetFileResult = objUpdate.GetFile(FileName, String.Empty, gblOptions.szAppPath, m_lblStatus, FileName, String.Empty, m_objProgress, gblOptions.szPosUpdatesDomain, 0, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)
        Dim szError As String = objFile.m_szError
        If objFile.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eOK AndAlso Not m_bFileOnly Then
            Dim objRun As New cRunProgram
            Dim objResult As cRunProgram.cRunProgramResult = objRun.RunProgram(gblOptions.szAppPath, gblOptions.szAppPath & FileName, String.Empty, Nothing, cRunProgram.eWindowStyle.Normal, gblOptions.szAppPath, False, False)
            If objResult.m_bOK Then
                objRun.WaitForClose(30)
            Else
                szError = objResult.m_szError
            End If
        End If

        If szError.Length = 0 Then
            CloseForm(DialogResult.OK)
            If m_bReboot AndAlso Not m_bFileOnly Then cEposEngine.RebootPos()
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "Install " & FileName & " Failed: " & szError, cLog.SeverityLevel.Severe)
            Title = cUsrTxt.Txt("Install Failed")
            Prompt = szError
            Invoke(Sub() WantExitButton = True)
        End If
    End Sub
End Class
