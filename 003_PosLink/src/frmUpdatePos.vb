''' <summary>
''' Updates the till software to a chosen version: asks, then fetches that version's files from the
''' update server and puts the updater in place; the engine starts it once the form closes.
''' </summary>
Public Class frmUpdatePos
    Inherits frmPopupBase

    Public Enum eNumUpdateMethod
        eShowQuestions
        eUpdateThisTerminalWithInterface
        eUpdateAllTerminalsWithInterface
    End Enum

    Private ReadOnly m_szUpdateToVersion As String
    Private ReadOnly m_bGetFonts As Boolean
    Private ReadOnly m_bBeta As Boolean
    Private m_bDoTheUpdate As Boolean
    Private m_szTillsDone As String = String.Empty
    Private m_szProgUpdateFileName As String = String.Empty
    Private ReadOnly m_lblStatus As New Label
    Private ReadOnly m_objProgress As New ProgressBar

    ''' <summary>
    ''' bGetFonts: the fonts are fetched with the files. bRepatch: the same version is put on again.
    ''' </summary>
    Public Sub New(ByVal szUpdateToVersion As String, ByVal bGetFonts As Boolean, ByVal eUpdateMethod As eNumUpdateMethod, ByVal bBeta As Boolean, ByVal eFrameWork As cECRRec.SoftwareFrameWorkTypes, ByVal bRepatch As Boolean)
        m_szUpdateToVersion = szUpdateToVersion
        m_bGetFonts = bGetFonts
        m_bBeta = bBeta
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "Update PosLink To " & szUpdateToVersion & " " & eFrameWork.ToString() & " " & eUpdateMethod.ToString() & If(bBeta, " Beta", String.Empty))

        m_lblStatus.SetBounds(20, Height - 110, Width - 40, 24)
        m_objProgress.SetBounds(20, Height - 80, Width - 40, 20)
        Controls.Add(m_lblStatus)
        Controls.Add(m_objProgress)
        Title = cUsrTxt.Txt(If(bRepatch, "Repatch PosLink", "Update PosLink"))
        Prompt = cUsrTxt.Txt("Update To Version") & " " & szUpdateToVersion & " ?"
        WantOKButton = True
        WantExitButton = True
    End Sub

    ''' <summary>True once the files are fetched and the updater is in place.</summary>
    Public ReadOnly Property DoTheUpdate() As Boolean
        Get
            Return m_bDoTheUpdate
        End Get
    End Property

    ''' <summary>The tills updated (this one's number once its update is in place).</summary>
    Public ReadOnly Property TillsDone() As String
        Get
            Return m_szTillsDone
        End Get
    End Property

    ''' <summary>The updater the engine starts, empty when there is none.</summary>
    Public ReadOnly Property ProgUpdateFileName() As String
        Get
            Return m_szProgUpdateFileName
        End Get
    End Property

    Private Sub frmUpdatePos_OnOKPressed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnOKPressed
        WantOKButton = False
        WantExitButton = False
        Dim objThread As New Threading.Thread(AddressOf FetchUpdate)
        objThread.Name = "UpdatePos"
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    Private Sub frmUpdatePos_OnCancelPressed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Reads the version's command list, fetches its files and copies the updater in place, through
    ''' the update server's proxy settings; a failure is shown and leaves DoTheUpdate False.
    ''' </summary>
    Private Sub FetchUpdate()
        Dim objProxy As cInterfaces.cProxyInterface = DirectCast(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePosUpdate), cInterfaces.cProxyInterface)
        Dim objUpdate As New cCheckForUpdates(gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eUseServerInstallLocations), objProxy.Address, objProxy.UserName, objProxy.Password, objProxy.Domain, objProxy.Port,
                                              gblOptions.szVersionString, objProxy.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eEnableProxy), objProxy.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eEnableProxyBypass),
                                              objProxy.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eUseProxyProfile), False)
        Dim szError As String = String.Empty
        Dim objList As cCheckForUpdates.cGetFileResult = objUpdate.GetCommandList(gblOptions.szAppPath, m_lblStatus, m_szUpdateToVersion, gblOptions.szPosUpdatesDomain, m_bBeta)
        If objList.m_eStatus <> cCheckForUpdates.cGetFileResult.eStatus.eOK Then
            szError = objList.m_szError
        ElseIf Not objUpdate.GetFiles(gblOptions.szAppPath, m_lblStatus, m_bGetFonts, m_szUpdateToVersion, m_objProgress, gblOptions.szPosUpdatesDomain, m_bBeta) Then
            szError = cUsrTxt.Txt("Failed To Get Update Files")
        Else
            m_szProgUpdateFileName = objUpdate.CopyProgUpdate(gblOptions.szAppPath, szError)
        End If

        If m_szProgUpdateFileName.Length > 0 Then
            m_bDoTheUpdate = True
            m_szTillsDone = CStr(gblOptions.cThisECR.EcrNo)
            CloseForm(DialogResult.OK)
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "Update PosLink Failed: " & szError, cLog.SeverityLevel.Severe)
            Title = cUsrTxt.Txt("Update Failed")
            Prompt = szError
            Invoke(Sub() WantExitButton = True)
        End If
    End Sub
End Class
