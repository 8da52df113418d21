' Holds engine-wide state shared by the point-of-sale screens: one last-exception text per
' service, the current screen mode, the keypad and keyboard controls, the base form, a lazily
' created session and several helper connections. The base form m_ObjBaseForm must be set before
' SafeShowMsgBox or InvokeRequired do anything; SafeShowMsgBox uses InvokeRequired to decide
' whether to re-enter itself on the form's thread. ResetKeyPad leads to ResetKeypadValue, whose
' work depends on CurrentMode. CanRunDotNet4 downloads and runs a probe program and judges the
' result by a marker file. Handled exceptions in these helpers are passed to DoAssert, which
' writes them to the program log.
Option Explicit On
Option Strict On

Imports EposDatabase
Public Class cEngineBase

    ''' <summary>
    ''' Each string holds one service's last exception text; starting as String.Empty means Length
    ''' can be read without a null check.
    ''' </summary>
    Public m_szLastLoyalty_ServiceException As String = String.Empty
    Public m_szLastCashLess_ServiceException As String = String.Empty
    Public m_szWebOrders_ServiceException As String = String.Empty
    Public m_szLastPlayLink_ServiceException As String = String.Empty
    Public m_szLastFileImport_ServiceException As String = String.Empty
    Public m_szLastEposDataImport_ServiceException As String = String.Empty
    Public m_szLastNonRoomsPosting_ServiceException As String = String.Empty
    Public m_szLastPosTabRequests_ServiceException As String = String.Empty
    Public m_szLastLedger_ServiceException As String = String.Empty
    Public m_szLastLiveStore_ServiceException As String = String.Empty
    ''' <summary>
    ''' Created at construction; the OnLineUpdateRequest property recreates it if it has been set to
    ''' Nothing.
    ''' </summary>
    Public m_objOnLineUpdateRequest As New cOnlineUpdate
    ''' <summary>
    ''' Created on first read of GetCurrentSession, using the application path.
    ''' </summary>
    Public m_objSession As EposDatabase.cSession = Nothing
    Public m_objPosError As New EposDatabase.cPosError
    ''' <summary>
    ''' Signature matches SafeShowMsgBox parameter for parameter, so Invoke can pass the same eight
    ''' arguments back in order.
    ''' </summary>
    Private Delegate Function DelegateShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal szButton1Txt As String, ByVal szButton2Txt As String, ByVal szButton3Txt As String, ByVal szButton4Txt As String, ByVal eDefaultButton As frmPopupBase.eButtonSelected) As frmPopupBase.eButtonSelected

    Public WithEvents m_objFiscalEngine As cFiscalEngine = Nothing
    Public WithEvents m_objAcrelecKiosk As New cAcrelecKiosk()
    Public m_bInstallingBioMetrics As Boolean = False

    ''' <summary>
    ''' One connection per eVersion value, both built when the engine is constructed.
    ''' </summary>
    Public WithEvents m_objStockNetConnectionV1 As New cStockNetConnection(cStockNetConnection.eVersion.eV1)
    Public WithEvents m_objStockNetConnectionV2 As New cStockNetConnection(cStockNetConnection.eVersion.eV2)

    Public m_eCurrentMode As EngineEnums.eMode
    Public m_objMenuPad As CustomControl.Keypad = Nothing
    Public WithEvents m_objMainKeyboard As CustomControl.KeyboardControl

    ''' <summary>
    ''' True in both table plan modes, whether signed on or signed off.
    ''' </summary>
    Public ReadOnly Property TablePlanMode() As Boolean
        Get
            Select Case CurrentMode
                Case EngineEnums.eMode.eTablePlan, EngineEnums.eMode.eTablePlanSignedOff
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property InstallingBioMetrics() As Boolean
        Get
            Return m_bInstallingBioMetrics
        End Get
    End Property

    ''' <summary>
    ''' Returns False when there is no ECR record or the probe never produces DotNet4Enabled.txt.
    ''' gblOptions.bDotNet4Compatable is set only when the marker appears during this call; an
    ''' existing marker returns True without touching that flag.
    ''' </summary>
    Public Function CanRunDotNet4() As Boolean
        Dim bEnabled As Boolean = False
        If gblOptions.cThisECR Is Nothing = False Then
            If System.IO.File.Exists(gblOptions.szAppPath & "TestDotNet4.exe") = False Then
                'get the file to see if we can run dotnet4
                Dim objInterFaces As New EposDatabase.cInterfaces
                Dim objProxy As EposDatabase.cInterfaces.cProxyInterface
                objProxy = DirectCast(objInterFaces.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePosUpdate), EposDatabase.cInterfaces.cProxyInterface)
                Dim objUpdate As New cCheckForUpdates(gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.eUseServerInstallLocations),
                                                      objProxy.Address,
                                                      objProxy.UserName,
                                                      objProxy.Password,
                                                      objProxy.Domain,
                                                      objProxy.Port,
                                                      gblOptions.szVersionString,
                                                      objProxy.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eEnableProxy),
                                                      objProxy.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eEnableProxyBypass),
                                                      objProxy.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUseProxyProfile),
                                                      False)

                ' Declared empty, so the next line always falls back to the application path.
                Dim szDestFolderToUse As String = String.Empty

                If szDestFolderToUse.Length = 0 Then szDestFolderToUse = gblOptions.szAppPath
                ' The trailing backslash lets the destination folder be joined directly to a file
                ' name.
                If szDestFolderToUse.EndsWith("\") = False Then
                    szDestFolderToUse &= "\"
                End If

                ' Whether the download worked is judged by the File.Exists test below, not by
                ' anything returned here.
                objUpdate.GetFile("TestDotNet4.exe", "", szDestFolderToUse, Nothing, "TestDotNet4.exe", String.Empty, Nothing, gblOptions.szPosUpdatesDomain, 0, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)

            End If

            If System.IO.File.Exists(gblOptions.szAppPath & "TestDotNet4.exe") Then
                If System.IO.File.Exists(gblOptions.szAppPath & "DotNet4Enabled.txt") = False Then
                    Dim objRun As New cRunProgram
                    objRun.RunProgram(gblOptions.szAppPath, gblOptions.szAppPath & "TestDotNet4.exe", "", Nothing, cRunProgram.eWindowStyle.Hidden, String.Empty, False, False)
                    ' Waits a single 600 ms. If the probe writes its marker later, this call
                    ' returns False, and a later call finds the marker and returns True through
                    ' the Else branch.
                    If Not System.IO.File.Exists(gblOptions.szAppPath & "DotNet4Enabled.txt") Then
                        Threading.Thread.Sleep(600)
                    End If
                    ' The probe is killed whether or not it has finished, so it does not stay
                    ' running hidden.
                    objRun.KillRunningProcess("TestDotNet4")
                    If System.IO.File.Exists(gblOptions.szAppPath & "DotNet4Enabled.txt") Then
                        gblOptions.bDotNet4Compatable = True
                        bEnabled = True
                    End If
                Else
                    bEnabled = True
                End If
            End If
        End If
        Return bEnabled
    End Function

    ''' <summary>
    ''' The session is created even when basket tracking is off; in that case the result is always
    ''' 0.
    ''' </summary>
    Public ReadOnly Property GetCurrentSession As Integer
        Get
            If m_objSession Is Nothing Then m_objSession = New EposDatabase.cSession(gblOptions.szAppPath)

            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eManuGroupBasketTracking) Then
                Return m_objSession.CurrentSession()
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' False when there is no base form or when reading the form's flag throws, so callers then
    ''' take the same-thread path.
    ''' </summary>
    Public ReadOnly Property InvokeRequired() As Boolean
        Get
            Dim bRet As Boolean = False
            If m_ObjBaseForm Is Nothing = False Then
                Try
                    bRet = m_ObjBaseForm.InvokeRequired
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Clears the quantity text. In menu mode, and only when a main menu keyboard is configured
    ''' (MainMenuKeyboard &gt; 0), it also blanks function key 22 on the main keyboard.
    ''' </summary>
    Public Sub ResetKeypadValue()
        If Me.m_ObjKeyPad Is Nothing = False Then m_ObjKeyPad.QtyText = String.Empty

        If m_objMainKeyboard Is Nothing = False Then
            If CurrentMode() = PosLink.EngineEnums.eMode.eMenu Then
                If gblOptions.cThisECR.MainMenuKeyboard > 0 Then
                    m_objMainKeyboard.SetKeyText(CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction, 22, String.Empty)
                End If
            End If
        End If
    End Sub
    Public ReadOnly Property OnLineUpdateRequest() As cOnlineUpdate
        Get
            If m_objOnLineUpdateRequest Is Nothing Then m_objOnLineUpdateRequest = New cOnlineUpdate
            Return m_objOnLineUpdateRequest
        End Get
    End Property

    Public m_ObjKeyPad As CustomControl.KeyboardControl
    Public m_ObjBaseForm As PosLink.frmBase
    ''' <summary>
    ''' The setter writes only on a change and raises nothing, so it behaves like a plain
    ''' assignment.
    ''' </summary>
    Public Property CurrentMode() As EngineEnums.eMode
        Get
            Return m_eCurrentMode
        End Get
        Set(ByVal value As EngineEnums.eMode)
            If m_eCurrentMode <> value Then m_eCurrentMode = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is reset for unattended use. The main keyboard is also left alone when m_ObjKeyPad
    ''' is Nothing, even though ResetKeypadValue checks it separately.
    ''' </summary>
    Public Sub ResetKeyPad(ByVal bUnattended As Boolean)
        If bUnattended = False Then If m_ObjKeyPad Is Nothing = False Then ResetKeypadValue()
    End Sub

    ''' <summary>
    ''' With no base form, the enum's zero value is returned. Off the UI thread, it wraps itself in
    ''' a delegate and Invoke reruns it on the form's thread, where it takes the direct branch. An
    ''' Invoke exception is logged and the zero value is returned.
    ''' </summary>
    Public Function SafeShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, Optional ByVal szButton1Txt As String = "", Optional ByVal szButton2Txt As String = "", Optional ByVal szButton3Txt As String = "", Optional ByVal szButton4Txt As String = "", Optional ByVal eDefaultButton As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1) As frmPopupBase.eButtonSelected
        Dim eRet As frmPopupBase.eButtonSelected
        If Me.m_ObjBaseForm Is Nothing = False Then
            If Me.InvokeRequired() Then
                Dim d As New DelegateShowMsgBox(AddressOf Me.SafeShowMsgBox)
                Try
                    eRet = CType(Me.m_ObjBaseForm.Invoke(d, New Object() {szTitle, szMessage, iTimeOut, szButton1Txt, szButton2Txt, szButton3Txt, szButton4Txt, eDefaultButton}), frmPopupBase.eButtonSelected)
                Catch ex As Exception
                    DoAssert(ex)
                End Try
                Return eRet
            Else
                ' An empty button text keeps that button's default caption; buttons are numbered 1
                ' to 4.
                Dim objMsgBox As New frmMsgBox(szTitle, szMessage)
                If szButton1Txt.Length > 0 Then objMsgBox.ButtonText(1, szButton1Txt)
                If szButton2Txt.Length > 0 Then objMsgBox.ButtonText(2, szButton2Txt)
                If szButton3Txt.Length > 0 Then objMsgBox.ButtonText(3, szButton3Txt)
                If szButton4Txt.Length > 0 Then objMsgBox.ButtonText(4, szButton4Txt)
                ' The timeout and default button go to the popup's auto-close setting.
                objMsgBox.SetAutoCloseTimeOut(iTimeOut, eDefaultButton)
                objMsgBox.TopMost = True
                objMsgBox.StartPosition = Windows.Forms.FormStartPosition.CenterParent

                ' Modal, with the base form as owner, so CenterParent centres it on that form.
                objMsgBox.ShowDialog(Me.m_ObjBaseForm)

                ' The selection must be read before Dispose.
                eRet = objMsgBox.ButtonSelected
                objMsgBox.Dispose()
                objMsgBox = Nothing
                Return eRet
            End If
        End If
        Return eRet
    End Function

    ''' <summary>
    ''' nCount is set to the stream length and an array of exactly that many bytes is read from the
    ''' current position. For example, a length of 10 gives ReDim (9), which is 10 elements. An
    ''' empty file leaves arrBuff and bReadOK as the caller passed them. The length must fit in an
    ''' Integer.
    ''' </summary>
    Public Sub ReadInBuffer(ByRef fs As System.IO.FileStream, ByRef arrBuff() As Byte, ByRef nCount As Long, ByRef bReadOK As Boolean)
        nCount = fs.Length
        If nCount > 0 Then
            ReDim arrBuff(CType((nCount) - CType(1, Long), Integer))
            Try
                fs.Read(arrBuff, 0, CType(nCount, Integer))
                bReadOK = True
            Catch ex As Exception
                DoAssert(ex)
                bReadOK = False
            End Try
        End If
    End Sub

    Sub New()

    End Sub

    ''' <summary>
    ''' Shared, so it needs no engine instance. The stack trace is built with file information, each
    ''' frame is formatted by StackFrameToString, and the text is logged as a program entry at the
    ''' informational level prefixed "Handled Exception:".
    ''' </summary>
    Public Shared Sub DoAssert(ByVal ex As Exception)
        Dim objStr As New System.Text.StringBuilder


        Dim stackTrace As New System.Diagnostics.StackTrace(ex, True)


        objStr.Append(Environment.NewLine)

        objStr.Append("---- Stack Trace ----")
        objStr.Append(Environment.NewLine)
        For i As Integer = 0 To stackTrace.FrameCount - 1
            Dim sf As System.Diagnostics.StackFrame = stackTrace.GetFrame(i)
            objStr.Append(EposDatabase.UnhandledExceptionManager.StackFrameToString(sf))
        Next
        objStr.Append(Environment.NewLine)

        'log to the database interactions log
        EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.elcProgram, "Handled Exception: " & ex.Message & " " & objStr.ToString, EposDatabase.cLog.SeverityLevel._4_JustInformation)

    End Sub

End Class
