' Checks an update server for a point-of-sale application, downloads the files it lists, and then
' hands over to an updater executable. GetCommandList fetches CurrentVersion.txt, and
' InitCurrentVersionFile parses each line into a cServerFileInfo kept in m_arrFilesOnServer.
' GetFiles walks that list, decides per entry whether to download and where, and calls GetFile,
' which either goes through the file-import service or makes direct HTTPS requests using optional
' proxy settings from cProxyDetails. Downloads land in a staging ProgUpdateFiles folder or in the
' app, image and font folders, and CopyProgUpdate followed by LoadProgupdate move the updater out
' of staging and start it. Progress and status are reported through the class events and, when
' given, through a label and progress bar updated on their owning thread.
Imports System.IO
Imports System.Net
Imports System.Net.Configuration
Imports System.Reflection
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports EposWebComms
Imports System.Threading
Imports EposDatabase

''' <summary>
''' Holds per-run state: the parsed file list, the fonts got in the last download run, the optional
''' proxy settings and the identity values passed to the file-import service. GetCommandList must
''' run before GetFiles and CopyProgUpdate, because both of those only read m_arrFilesOnServer.
''' </summary>
Public Class cCheckForUpdatesV2

#Region "ExportedEvents"
    ''' <summary>
    ''' OnProgressStart carries the entry count in Max, while the increment and complete events
    ''' carry zero, so a listener has to count increments itself to show a position.
    ''' </summary>
    Public Event OnProgressStart(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)
    Public Event OnProgressIncrement(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)
    Public Event OnProgressComplete(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)

    ''' <summary>
    ''' OnGetFile fires before each download, or with Skipping true for an entry left as it is;
    ''' OnGetFileComplete reports the outcome per entry through Success.
    ''' </summary>
    Public Event OnGetFile(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)
    Public Event OnGetFileComplete(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)
    ''' <summary>
    ''' Free-text status for the user, raised around the command list, the framework install and
    ''' their failure paths.
    ''' </summary>
    Public Event OnCheckUpdateMessage(ByVal sender As Object, ByVal e As CheckForUpdatesMessageEventArgs)
#End Region 'ExportedEvents

#Region "Properties"
    Public ReadOnly Property FrameWork() As cECRRec.SoftwareFrameWorkTypes
        Get
            Return (m_eFrameWork)
        End Get
    End Property

    ''' <summary>
    ''' True when the last GetFiles run recorded at least one downloaded font; GetFiles and
    ''' GetCommandList both clear that list when they start.
    ''' </summary>
    Public ReadOnly Property AnyFontsDownloaded() As Boolean
        Get
            If (m_arrGotFonts.Count > 0) Then
                Return (True)
            Else
                Return (False)
            End If
        End Get
    End Property
#End Region 'Properties

#Region "EnumsDeclarations"
    ''' <summary>
    ''' Selects the platform folder segment of update URLs; GetPlatform only ever returns eWin32 or
    ''' eNetCore.
    ''' </summary>
    Private Enum eSoftwareType
        eUNKNOWN
        eWin32
        ePocketPC
        eWinCe
        eNetCore
    End Enum

    ''' <summary>
    ''' Chooses the command-line switch LoadProgupdate appends when starting the updater.
    ''' </summary>
    Public Enum eNumSoftware
        ePosLink
        eKV
        eClockOnClockOff
    End Enum
#End Region 'EnumsDeclarations

#Region "InnerClassesDeclarations"
    ''' <summary>
    ''' Immutable proxy configuration given to the constructor; SetProxy turns it into the WebProxy
    ''' and credentials that GetFile applies to direct HTTPS requests.
    ''' </summary>
    Private Class cProxyDetails

#Region "ReadOnlys"
        Private ReadOnly m_szProxyServer As String
        Private ReadOnly m_szProxyUser As String
        Private ReadOnly m_szProxyPass As String
        Private ReadOnly m_szProxyDomain As String
        Private ReadOnly m_iProxyPort As Integer

        ''' <summary>
        ''' When no user or password is given, this decides whether the proxy falls back to the
        ''' logged-on user's credentials.
        ''' </summary>
        Private ReadOnly m_bUseDefaultCredentials As Boolean

        Private ReadOnly m_bByPassOnLocal As Boolean

        ''' <summary>
        ''' Selects a Basic-only CredentialCache instead of a plain NetworkCredential when
        ''' credentials are present.
        ''' </summary>
        Private ReadOnly m_bUseBasicAuth As Boolean
#End Region 'ReadOnlys

#Region "Properties"
        Public ReadOnly Property ByPassOnLocal() As Boolean
            Get
                Return (m_bByPassOnLocal)
            End Get
        End Property

        Public ReadOnly Property UseBasicAuth() As Boolean
            Get
                Return (m_bUseBasicAuth)
            End Get
        End Property

        Public ReadOnly Property UseDefaultCredentials() As Boolean
            Get
                Return (m_bUseDefaultCredentials)
            End Get
        End Property

        ''' <summary>
        ''' The string getters map a Nothing field to an empty string, so callers can test Length
        ''' without a null check.
        ''' </summary>
        Public ReadOnly Property ProxyServer() As String
            Get
                If (m_szProxyServer Is Nothing) Then
                    Return (String.Empty)
                Else
                    Return (m_szProxyServer)
                End If
            End Get
        End Property

        Public ReadOnly Property ProxyUser() As String
            Get
                If (m_szProxyUser Is Nothing) Then
                    Return (String.Empty)
                Else
                    Return (m_szProxyUser)
                End If
            End Get
        End Property

        ''' <summary>
        ''' A proxy counts as configured only when a server name is set; a user or password on its
        ''' own does not enable it, though SetProxy still builds credentials from them.
        ''' </summary>
        Public ReadOnly Property UseProxy() As Boolean
            Get
                If (ProxyServer.Length > 0) Then
                    Return (True)
                Else
                    Return (False)
                End If
            End Get
        End Property

        Public ReadOnly Property ProxyPass() As String
            Get
                If (m_szProxyPass Is Nothing) Then
                    Return (String.Empty)
                Else
                    Return (m_szProxyPass)
                End If
            End Get
        End Property

        Public ReadOnly Property ProxyDomain() As String
            Get
                If (m_szProxyDomain Is Nothing) Then
                    Return (String.Empty)
                Else
                    Return (m_szProxyDomain)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Never returns less than 1: zero or negative ports become 80, so a server value that
        ''' begins with http always gets an explicit port appended.
        ''' </summary>
        Public ReadOnly Property ProxyPort() As Integer
            Get
                If (m_iProxyPort < 1) Then
                    Return (80)
                Else
                    Return (m_iProxyPort)
                End If
            End Get
        End Property
#End Region 'Properties

#Region "FUNCTIONS"

        ''' <summary>
        ''' Fills objWebProxy and objCreds, both passed ByRef, from the stored settings. objCreds is
        ''' only assigned on the no-server path; on the server path credentials are attached to the
        ''' proxy itself.
        ''' </summary>
        Public Sub SetProxy(ByRef objWebProxy As WebProxy, ByRef objCreds As NetworkCredential)
            Dim objThisProxy As WebProxy = Nothing
            ' With no server, objWebProxy is returned as Nothing so the request keeps its default
            ' proxy, and credentials are built only when both the user and the password are
            ' present.
            If (Me.ProxyServer.Length = 0) Then  'try default proxy
                objWebProxy = Nothing
                If (Me.ProxyUser.Length > 0) And (Me.ProxyPass.Length > 0) Then
                    Try
                        objCreds = New NetworkCredential(Me.ProxyUser, Me.ProxyPass, Me.ProxyDomain)
                    Catch ex As Exception

                    End Try
                End If
            Else
                Dim objURI As Uri = Nothing
                Try
                    ' A server written as a URL gets a colon and the port appended and is parsed
                    ' as a Uri, so a stored port of 0 ends up as :80; a bare host name goes to the
                    ' host-and-port constructor instead.
                    If Me.ProxyServer.ToLower.StartsWith("http") = True Then
                        Dim szProxy As String = String.Empty
                        If Me.ProxyPort > 0 Then
                            szProxy = Me.ProxyServer & ":" & Me.ProxyPort
                        Else
                            szProxy = Me.ProxyServer
                        End If
                        Try
                            objURI = New Uri(szProxy)
                        Catch ex As Exception
                            objURI = Nothing
                        End Try
                        If (objURI Is Nothing) = False Then
                            Try
                                objThisProxy = New WebProxy(objURI)
                            Catch ex As Exception
                                objThisProxy = Nothing
                            End Try
                        End If
                    ElseIf (Me.ProxyPort > 0) Then
                        objThisProxy = New WebProxy(Me.ProxyServer, Me.ProxyPort)
                    Else
                        objThisProxy = New WebProxy(Me.ProxyServer)
                    End If
                    If (objThisProxy Is Nothing) = False Then
                        ' Here either a user or a password is enough to attach credentials, unlike
                        ' the no-server path above, which needs both.
                        If (Me.ProxyUser.Length > 0) Or (Me.ProxyPass.Length > 0) Then
                            ' Basic auth uses a CredentialCache keyed on the parsed Uri, or on the
                            ' proxy's own Address when the server was a bare host, so the
                            ' credential is offered only for the Basic scheme.
                            If Me.UseBasicAuth Then
                                Dim objCredsCache As New CredentialCache
                                Dim objNetCreds As NetworkCredential = Nothing
                                Try
                                    objNetCreds = New NetworkCredential(Me.ProxyUser, Me.ProxyPass, Me.ProxyDomain)
                                Catch ex As Exception

                                End Try
                                If objNetCreds Is Nothing = False Then
                                    objCredsCache.Add(If(objURI, objThisProxy.Address), "Basic", objNetCreds)
                                End If
                                objThisProxy.Credentials = objCredsCache
                            Else
                                Dim objNetCreds As New NetworkCredential
                                objNetCreds.UserName = Me.ProxyUser
                                objNetCreds.Password = Me.ProxyPass
                                objNetCreds.Domain = Me.ProxyDomain
                                objThisProxy.Credentials = objNetCreds
                            End If
                        Else
                            ' With no explicit credentials, the stored flag decides whether the
                            ' proxy may use the logged-on user's credentials.
                            objThisProxy.UseDefaultCredentials = Me.UseDefaultCredentials
                        End If
                        objThisProxy.BypassProxyOnLocal = Me.ByPassOnLocal
                    End If
                Catch ex As Exception
                    ' Any failure while building the proxy leaves objWebProxy as Nothing, so the
                    ' request goes ahead without an explicit proxy instead of failing.
                    objThisProxy = Nothing
                End Try
                objWebProxy = objThisProxy
            End If
        End Sub

        ''' <summary>
        ''' Values are stored as given; Nothing strings and ports below 1 are normalised later by
        ''' the property getters, not here.
        ''' </summary>
        Public Sub New(ByVal szProxyServer As String, ByVal szProxyUser As String, ByVal szProxyPass As String, ByVal szProxyDomain As String, ByVal iProxyPort As Integer, bUseDefaultCredentials As Boolean, bByPassOnLocal As Boolean, bUseBasicAuth As Boolean)
            m_szProxyServer = szProxyServer
            m_szProxyUser = szProxyUser
            m_szProxyPass = szProxyPass
            m_szProxyDomain = szProxyDomain
            m_iProxyPort = iProxyPort
            m_bUseDefaultCredentials = bUseDefaultCredentials
            m_bByPassOnLocal = bByPassOnLocal
            m_bUseBasicAuth = bUseBasicAuth
        End Sub
#End Region 'FUNCTIONS

    End Class

    ''' <summary>
    ''' Result of parsing one server directory listing in GetFilesOnServer. m_arrFiles stays Nothing
    ''' when no row was kept, and m_bError with m_szError is set only when the request itself did
    ''' not return OK.
    ''' </summary>
    Public Class cGetFilesResult

#Region "Vars"
        Public m_bError As Boolean
        Public m_szError As String
        Public m_arrFiles() As cServerListFileInfo
#End Region 'Vars

#Region "New"
        Public Sub New()
            m_szError = String.Empty
        End Sub
#End Region 'New

        ''' <summary>
        ''' One kept listing row: the bare file name, its size (above zero, since other rows are
        ''' dropped) and the date and time the listing showed.
        ''' </summary>
        Public Class cServerListFileInfo
            Public m_szFileName As String
            Public m_lSize As Long
            Public m_dtDateTime As Date

            Public Sub New()

            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Event data for the progress and per-file events; which constructor was used decides which
    ''' properties carry meaning.
    ''' </summary>
    Public Class CheckForUpdatesEventArgs
        Inherits EventArgs

#Region "Members"
        Private ReadOnly m_szFile As String
        Private ReadOnly m_bSuccess As Boolean

        ''' <summary>
        ''' True when GetFiles passed over an entry without downloading it.
        ''' </summary>
        Private ReadOnly m_bSkipping As Boolean
        ''' <summary>
        ''' Entry count for OnProgressStart; zero for the other progress events.
        ''' </summary>
        Private ReadOnly m_lMaxFiles As Long
#End Region 'Members

#Region "Properties"
        Public ReadOnly Property File() As String
            Get
                If (m_szFile Is Nothing) Then
                    Return (String.Empty)
                Else
                    Return (m_szFile)
                End If
            End Get
        End Property

        Public ReadOnly Property Success() As Boolean
            Get
                Return (m_bSuccess)
            End Get
        End Property

        Public ReadOnly Property Skipping() As Boolean
            Get
                Return m_bSkipping
            End Get
        End Property

        Public ReadOnly Property Max As Long
            Get
                Return m_lMaxFiles
            End Get
        End Property
#End Region 'Properties

#Region "New"
        ''' <summary>
        ''' Count-only form used by the progress events; File reads as empty and both flags are
        ''' False.
        ''' </summary>
        Public Sub New(lMaxFiles As Long)
            m_szFile = String.Empty
            m_lMaxFiles = lMaxFiles
        End Sub

        ''' <summary>
        ''' Per-file form. The first assignment is overwritten straight away, and a Nothing name
        ''' still reads back as empty through File.
        ''' </summary>
        Public Sub New(ByVal szFile As String, ByVal bSuccess As Boolean, bSkipping As Boolean)
            m_szFile = String.Empty
            m_szFile = szFile
            m_bSuccess = bSuccess
            m_bSkipping = bSkipping
        End Sub
#End Region 'New
    End Class

    Public Class CheckForUpdatesMessageEventArgs
        Inherits EventArgs

#Region "Members"
        Private ReadOnly m_szMessage As String
#End Region 'Members

#Region "Properties"
        Public ReadOnly Property Message() As String
            Get
                If (m_szMessage Is Nothing) Then
                    Return (String.Empty)
                Else
                    Return (m_szMessage)
                End If
            End Get
        End Property
#End Region 'Properties

#Region "New"
        ''' <summary>
        ''' A Nothing message still reads back as empty through Message.
        ''' </summary>
        Public Sub New(ByVal szMessage As String)
            m_szMessage = String.Empty
            m_szMessage = szMessage
        End Sub
#End Region 'New
    End Class
#End Region 'InnerClassesDeclarations

#Region "ReadOnlys"
    ''' <summary>
    ''' Entries parsed from CurrentVersion.txt. InitCurrentVersionFile appends without clearing, so
    ''' repeated command-list reads accumulate entries, and CopyProgUpdate removes the updater entry
    ''' once it has handled it.
    ''' </summary>
    Private ReadOnly m_arrFilesOnServer As New ArrayList
    ''' <summary>
    ''' Nothing when the caller chose to ignore proxy settings; GetFile then neither applies a proxy
    ''' nor switches on relaxed header parsing.
    ''' </summary>
    Private m_objProxyDetails As cProxyDetails = Nothing
    ''' <summary>
    ''' Version string passed to the web request helpers; never Nothing after construction.
    ''' </summary>
    Private ReadOnly m_szCurrentVer As String
    ''' <summary>
    ''' Full paths of fonts downloaded in the last GetFiles run, read later by InstallFonts on its
    ''' own thread.
    ''' </summary>
    Private ReadOnly m_arrGotFonts As New ArrayList

    ''' <summary>
    ''' Company, location, terminal record and app path are only passed through to the file-import
    ''' service and web request objects.
    ''' </summary>
    Private ReadOnly m_szCompanyCode As String
    Private ReadOnly m_szLocationCode As String
    Private ReadOnly m_objThisEcr As cECRRec
    Private ReadOnly m_szAppPath As String
    ''' <summary>
    ''' The framework type picks the staging folder, the platform URL segment and the .NET tag that
    ''' entries are filtered against.
    ''' </summary>
    Private ReadOnly m_eFrameWork As cECRRec.SoftwareFrameWorkTypes

#End Region 'ReadOnlys

#Region "Delegates"
    ''' <summary>
    ''' These delegates let ProgressBarValue and SetLabelText re-invoke themselves on the control's
    ''' owning thread.
    ''' </summary>
    Private Delegate Sub DelegateProgressBarValue(ByVal objProgressBar As ProgressBar, ByVal iVal As Integer)
    Private Delegate Sub DelegateSetLabelText(ByVal objLabel As Label, ByVal szText As String)
#End Region 'Delegates

#Region "Class"

    ''' <summary>
    ''' One line of CurrentVersion.txt: what to fetch, where it goes and the conditions for fetching
    ''' it.
    ''' </summary>
    Public Class cServerFileInfo
        ''' <summary>
        ''' Values follow declaration order, so the numeric first field of a line maps 0 to eUnknown
        ''' through 7 to eSubFolder; Decode rejects eUnknown entries.
        ''' </summary>
        Public Enum eFileType
            eUnknown
            ePosLinkAppUpdate
            ePosLinkFolderFile
            eTablePlanImages
            eKeyBoardImages
            ePluImages
            eFonts
            eSubFolder
        End Enum

        Public m_szFileName As String = String.Empty
        Public m_szNetVer As String = String.Empty
        ''' <summary>
        ''' When set, and the running version is at or past it, GetFiles looks in a folder named
        ''' after this version.
        ''' </summary>
        Public m_szApplyAfterVersion As String = String.Empty
        ''' <summary>
        ''' Fetch the file even when a local copy already exists.
        ''' </summary>
        Public m_bAlwaysDownLoad As Boolean
        ''' <summary>
        ''' Look under the version folder, or Beta plus the version, on the server first, with a
        ''' retry from the base folder if the file is not found there.
        ''' </summary>
        Public m_bInVersionFolder As Boolean
        Public m_eFileType As eFileType = eFileType.eUnknown
        Public m_bUseBaseFolderIfNotFound As Boolean
        ''' <summary>
        ''' For eSubFolder entries: empty means a folder named after the entry, a single backslash
        ''' means the staging root, and anything else is a path under the staging folder.
        ''' </summary>
        Public Property CopyToRootPath As String = ""

        ''' <summary>
        ''' Both getters return empty for Nothing or empty and otherwise the trimmed text, so a
        ''' field of spaces alone also reads as empty.
        ''' </summary>
        Public ReadOnly Property ApplyAfterVersion() As String
            Get
                If (m_szApplyAfterVersion Is Nothing) Then
                    Return (String.Empty)
                ElseIf (m_szApplyAfterVersion.Length = 0) Then
                    Return (String.Empty)
                Else
                    Return (Trim(m_szApplyAfterVersion))
                End If
            End Get
        End Property

        Public ReadOnly Property DotNetVer() As String
            Get
                If (m_szNetVer Is Nothing) Then
                    Return (String.Empty)
                ElseIf (m_szNetVer.Length = 0) Then
                    Return (String.Empty)
                Else
                    Return (Trim(m_szNetVer))
                End If
            End Get
        End Property

        ''' <summary>
        ''' A field starting with // marks a commented-out entry, and any non-numeric text makes
        ''' CInt throw; both give eUnknown, which makes Decode reject the line.
        ''' </summary>
        Private Shared Function FileTypeFromCommand(ByVal szCommand As String) As eFileType
            If (szCommand Is Nothing = False) Then
                If (szCommand.Length > 1) Then
                    If (Mid(szCommand, 1, 2) = "//") Then
                        Return (eFileType.eUnknown)
                    End If
                End If
                Try
                    Return (CType(CInt(szCommand), eFileType))
                Catch ex As Exception
                    Return (eFileType.eUnknown)
                End Try
            Else
                Return (eFileType.eUnknown)
            End If
        End Function

        ''' <summary>
        ''' Assigns fields by position, so a line with fewer than eight fields leaves the later
        ''' members at their defaults, and extra fields are ignored. A Nothing element is skipped
        ''' but still advances the position. For example, 1,App.exe,1,1,0,net20 gives an app update
        ''' that is always downloaded, looked for in the version folder first, and filtered to net20
        ''' builds. Returns False when the type is eUnknown or the name is empty.
        ''' </summary>
        Public Function Decode(ByVal arrBits() As String) As Boolean
            Dim szTemp As String
            Dim iBitNo As Integer = 0
            If (arrBits Is Nothing = False) Then
                For Each szTemp In arrBits
                    If szTemp Is Nothing = False Then
                        Select Case iBitNo
                            Case 0 : m_eFileType = FileTypeFromCommand(szTemp)
                            Case 1 : m_szFileName = szTemp
                            Case 2
                                ' A flag is true only for exactly 1; any other text, including 01
                                ' or a padded 1, counts as false.
                                If (szTemp = "1") Then
                                    m_bAlwaysDownLoad = True
                                Else
                                    m_bAlwaysDownLoad = False
                                End If
                            Case 3
                                If (szTemp = "1") Then
                                    m_bInVersionFolder = True
                                Else
                                    m_bInVersionFolder = False
                                End If
                            Case 4
                                If (szTemp = "1") Then
                                    m_bUseBaseFolderIfNotFound = True
                                Else
                                    m_bUseBaseFolderIfNotFound = False
                                End If
                            Case 5 : m_szNetVer = szTemp
                            Case 6 : m_szApplyAfterVersion = szTemp
                            Case 7 : CopyToRootPath = Trim(szTemp)
                        End Select
                    End If
                    iBitNo += 1
                Next
            End If
            If (m_eFileType = eFileType.eUnknown OrElse m_szFileName.Length = 0) Then
                Return (False)
            Else
                Return (True)
            End If
        End Function
    End Class
#End Region 'Class

#Region "Funtions"

    ''' <summary>
    ''' Runs szCmd through a temporary batch file whose output is redirected to a text file and
    ''' waits for it with the window hidden. Returns True if any non-empty output line starts with
    ''' szVersion, compared case-insensitively. Both files have relative names, so they resolve
    ''' against the current directory. The output file is removed at the start of the next call, not
    ''' at the end of this one.
    ''' </summary>
    Public Shared Function CheckNetCoreVersion(ByVal szCmd As String, ByVal szVersion As String) As Boolean
        Dim bRet As Boolean = False

        Dim szBatchFile As String = "RunNetCoreVer.Bat"
        Dim szOutputText As String = "NetCoreOutput.txt"

        ' Old output is deleted first, so a run that fails to start cannot match lines left by an
        ' earlier run.
        DeleteFile(szOutputText)
        DeleteFile(szBatchFile)

        Dim objFile As StreamWriter = cUtilities.OpenStreamWriter(szBatchFile, False, False)
        If objFile Is Nothing = False Then
            objFile.WriteLine(szCmd & " > " & szOutputText)
            cUtilities.CloseStreamWriter(objFile)
        End If

        Try
            ' Passing True for Wait blocks until the batch file exits. A failure to start is
            ' ignored and simply leaves no output file, which gives False.
            Shell(szBatchFile, vbHide, True)
        Catch ex As Exception

        End Try

        Dim lLines As Long = 0
        If cUtilities.FileExists(szOutputText) Then
            Dim objRead As StreamReader = cUtilities.OpenFileStreamReader(szOutputText)
            If objRead Is Nothing = False Then
                Dim szLine As String = String.Empty
                While szLine Is Nothing = False
                    szLine = objRead.ReadLine
                    If szLine Is Nothing = False Then
                        If szLine.Length > 0 Then
                            lLines += 1

                            ' This is a prefix match, so a szVersion of 8.0 matches lines
                            ' beginning 8.0.1 or 8.0.11 but not 18.0.1.
                            If szLine.ToLower.StartsWith(szVersion.ToLower) Then
                                bRet = True
                                Exit While
                            End If
                        End If
                    End If
                End While
                cUtilities.CloseStreamReader(objRead)
            End If
        End If
        DeleteFile(szBatchFile)
        Return bRet
    End Function

    ''' <summary>
    ''' Makes sure the framework installer exists in the FrameWork folder under the app path,
    ''' downloading it if it is missing. It then runs the installer with /passive /norestart and
    ''' waits for it. An existing file is reused without being downloaded again.
    ''' </summary>
    Public Function DownLoadFrameWork(ByVal szAppPath As String, ByVal szCabFile As String, ByVal szFrameWorkVer As String, ByVal szJalnoDexDomain As String, ByVal lblMessage As Label, ByVal ProgressBar1 As ProgressBar) As Boolean

        Dim objRet As cGetFileResult
        If cUtilities.FileExists(szAppPath & "FrameWork\" & szCabFile) = False Then
            ' No version folder and a bUseService of False, so GetFile requests it directly from
            ' PosLink, then the platform folder, then FrameWork; passing 0 keeps the default
            ' request timeout.
            objRet = GetFile(szCabFile, szAppPath & "FrameWork", lblMessage, String.Empty, "", ProgressBar1, szJalnoDexDomain, 0, False, "FrameWork")
        Else
            objRet = New cGetFileResult
            objRet.m_eStatus = cGetFileResult.eStatus.eOK
        End If
        If objRet.m_eStatus = cGetFileResult.eStatus.eOK Then
            RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Please Wait Installing .Net " & szFrameWorkVer & vbCrLf & "This may take a while"))
            Try
                ' Blocks until the installer exits. Only a failure to start it counts as failure
                ' here; the installer's own result is not checked.
                Shell(szAppPath & "FrameWork\" & szCabFile & " /passive /norestart", vbNormalFocus, True)
            Catch ex As Exception
                RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Failed To Install .Net " & szFrameWorkVer & vbCrLf & ex.Message))
                Return False
            End Try
            ' Sets the current directory back to the app folder after the install, so relative
            ' file names used later resolve against it.
            Directory.SetCurrentDirectory(szAppPath)
            RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs(szFrameWorkVer & vbCrLf & "Installed"))
            Return True
        Else
            RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Failed To Get .Net " & szFrameWorkVer & vbCrLf & objRet.m_szError))
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the live list rather than a copy, so changes a caller makes affect GetFiles and
    ''' CopyProgUpdate.
    ''' </summary>
    Public ReadOnly Property ServerFiles() As ArrayList
        Get
            Return (m_arrFilesOnServer)
        End Get
    End Property

    ''' <summary>
    ''' Saves the chosen update domain in Domain.txt under szAppPath, which must end with a
    ''' separator because the name is appended directly. An empty or Nothing domain deletes the file
    ''' instead, so PosUpdatesDomain then returns empty. Errors while writing or deleting are
    ''' ignored.
    ''' </summary>
    Public Shared Sub UpdatePosUpdatesDomain(ByVal szAppPath As String, ByVal szDomain As String)
        If szDomain Is Nothing Then szDomain = String.Empty
        If szDomain.Length = 0 Then
            If File.Exists(szAppPath & "Domain.txt") = True Then
                Try
                    File.Delete(szAppPath & "Domain.txt")
                Catch ex As Exception

                End Try
            End If
        Else
            Dim objWrite As StreamWriter = Nothing
            Try
                objWrite = New StreamWriter(szAppPath & "Domain.txt", False)
            Catch ex As Exception
                objWrite = Nothing
            End Try
            If (objWrite Is Nothing) = False Then
                Try
                    objWrite.WriteLine(szDomain)
                Catch ex As Exception

                End Try
                objWrite.Close()
                objWrite.Dispose()
                objWrite = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads only the first line of Domain.txt; a missing, unreadable or empty file gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function PosUpdatesDomain(ByVal szAppPath As String) As String
        Dim szRet As String = String.Empty
        If File.Exists(szAppPath & "Domain.txt") = True Then
            Dim objRead As StreamReader = Nothing
            Try
                objRead = New StreamReader(szAppPath & "Domain.txt", System.Text.Encoding.Default)
            Catch ex As Exception
                objRead = Nothing
            End Try
            If (objRead Is Nothing) = False Then
                Dim szLine As String = objRead.ReadLine
                If szLine Is Nothing = False Then
                    If szLine.Length > 0 Then
                        szRet = szLine
                    End If
                End If
                objRead.Close()
                objRead.Dispose()
                objRead = Nothing
            End If
        End If
        Return (szRet)
    End Function

    ''' <summary>
    ''' Looks for a subkey under the machine .NETFramework registry key whose name contains szVer;
    ''' an empty szVer means 2.0.50727. Because this is a plain substring test, 4.0 matches any
    ''' subkey name containing that text. Any failure to open or list the keys gives False.
    ''' </summary>
    Public Shared Function DoesFrameWorkExist(ByVal szVer As String) As Boolean
        Dim objKey As RegistryKey = Nothing
        Dim bRet As Boolean = False

        If szVer.Length = 0 Then szVer = "2.0.50727"

        Try
            objKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\.NETFramework")
        Catch ex As Exception
            objKey = Nothing
        End Try
        If objKey Is Nothing = False Then
            Dim arrKeys() As String
            Try
                arrKeys = objKey.GetSubKeyNames
            Catch ex As Exception
                arrKeys = Nothing
            End Try
            If arrKeys Is Nothing = False Then
                Dim szEntry As String
                For Each szEntry In arrKeys
                    If szEntry.IndexOf(szVer) > -1 Then
                        bRet = True
                        Exit For
                    End If
                Next
            End If
            objKey.Close()
            objKey = Nothing
        End If

        Return (bRet)

    End Function

    ''' <summary>
    ''' Staging folder for downloaded updates: netCore\ProgUpdateFiles\ for .NET 8 builds and
    ''' ProgUpdateFiles\ otherwise, both directly under szAppPath, which is expected to end with a
    ''' backslash.
    ''' </summary>
    Private Shared Function ProgUpdateFilesPath(ByVal eSoftwareFrameWork As cECRRec.SoftwareFrameWorkTypes, ByVal szAppPath As String) As String

        Dim szRet As String = ""

        Select Case eSoftwareFrameWork

            Case cECRRec.SoftwareFrameWorkTypes.eNet8_0_Core
                szRet = szAppPath & "netCore\ProgUpdateFiles\"
            Case Else
                szRet = szAppPath & "ProgUpdateFiles\"

        End Select

        Return szRet

    End Function

    ''' <summary>
    ''' Moves the staged updater into the app folder and returns its path, or returns empty with
    ''' szError set on failure. Any running process whose name contains progupdate is killed first
    ''' so the target is not in use. If the plain move fails, names with -1 to -10 appended are
    ''' tried; a locked Progupdate.exe can leave the copy as Progupdate-2.exe, and that path is
    ''' returned. The updater entry is then removed from the server list.
    ''' </summary>
    Public Function CopyProgUpdate(ByVal szAppPath As String, ByRef szError As String) As String

        Dim bFailedToMove As Boolean = False
        Dim szOrignalProgUpdate As String = String.Empty

        ' Only the first entry named PROGUPDATE.EXE, ignoring case, is handled. The loop exits
        ' right after Remove, so the enumeration never continues over the changed list.
        For Each objFile As cServerFileInfo In m_arrFilesOnServer
            If objFile.m_szFileName.ToUpper = "PROGUPDATE.EXE" Then
                Dim szFolder As String = ProgUpdateFilesPath(m_eFrameWork, szAppPath)
                If File.Exists(szFolder & objFile.m_szFileName) Then
                    Dim objProcess As Process
                    Dim szName As String = String.Empty
                    For Each objProcess In System.Diagnostics.Process.GetProcesses
                        Try
                            szName = objProcess.ProcessName
                        Catch ex As Exception
                            szName = String.Empty
                        End Try
                        If szName Is Nothing = False Then
                            If szName.Length > 0 Then
                                If szName.ToLower.Contains("progupdate") Then
                                    Try
                                        objProcess.Kill()
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        End If
                        ' Each process object from GetProcesses is disposed whether or not it was
                        ' killed.
                        objProcess.Dispose()
                    Next
                    If MoveFileEx(szFolder & objFile.m_szFileName, szAppPath & objFile.m_szFileName) = False Then
                        szError = "(1) Failed To Move File: " & szFolder & objFile.m_szFileName
                        bFailedToMove = True
                    End If
                    ' Each retry moves the same staging file, which is still there only while
                    ' earlier attempts have failed; the first success clears the error and stops
                    ' the loop.
                    If bFailedToMove Then
                        For iLoop As Integer = 1 To 10
                            Dim szFileNameWithOutExt As String = Path.GetFileNameWithoutExtension(objFile.m_szFileName)
                            szOrignalProgUpdate = szAppPath & szFileNameWithOutExt & "-" & iLoop & ".exe"

                            If MoveFileEx(szFolder & objFile.m_szFileName, szOrignalProgUpdate) = False Then
                                szError = "(" & iLoop & ") Failed To Move File: " & szFolder & objFile.m_szFileName
                                bFailedToMove = True
                            Else
                                szError = ""
                                bFailedToMove = False
                                Exit For
                            End If
                        Next
                    End If
                End If

                m_arrFilesOnServer.Remove(objFile)
                Exit For
            End If
        Next
        ' When there is no updater entry, or none was staged, this falls back to an existing
        ' Progupdate.exe in the app folder if there is one.
        Dim szRet As String = String.Empty
        If bFailedToMove = False Then
            If szOrignalProgUpdate.Length > 0 Then
                szRet = szOrignalProgUpdate
            Else
                szRet = szAppPath & "Progupdate.exe"
            End If
            If File.Exists(szRet) Then
                Return (szRet)
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Starts the updater at szFileName with a switch for the product, optionally after asking the
    ''' server app to close. Returns False with szError set when the file is missing, the server app
    ''' stays open, or both start methods fail.
    ''' </summary>
    Public Shared Function LoadProgupdate(ByVal szAppPath As String, ByVal bQuitServer As Boolean, ByVal eSoftware As eNumSoftware, ByRef szError As String, ByVal szFileName As String) As Boolean
        Dim iTry As Long = 0
        If File.Exists(szFileName) Then
            If bQuitServer Then
                iTry = 0
                ' Sends QUIT_APP every 200 ms while the server window is still found; after 21
                ' rounds, about four seconds, it gives up with an error.
                Do While cSendMessage.WindowOpen(cSendMessage.eApplication.ServerAPP, 2) = True
                    cSendMessage.SendMessage(cSendMessage.eApplication.ServerAPP, "QUIT_APP")
                    Thread.Sleep(200)
                    iTry += 1
                    If iTry > 20 Then
                        szError = "Cannot Exit PosLink Server"
                        Return False
                    End If
                Loop
            End If
            If File.Exists(szFileName) Then
                Dim szCom As String = String.Empty
                Select Case eSoftware
                    ' PosLink gets no switch; the other two append /KV or /CLOCKON to the command
                    ' line.
                    Case eNumSoftware.ePosLink : szCom = String.Empty
                    Case eNumSoftware.eKV : szCom = " /KV"
                    Case eNumSoftware.eClockOnClockOff : szCom = " /CLOCKON"
                End Select
                If szError Is Nothing = True Then szError = String.Empty
                szError = String.Empty

                Try
                    ' Shell does not wait. If it throws, Process.Start is tried with the switch as
                    ' a separate argument, and that attempt's error, if any, is the one returned.
                    Shell(szFileName & szCom, AppWinStyle.MaximizedFocus, False)
                Catch ex As Exception
                    szError = ex.Message
                End Try

                If szError.Length > 0 Then
                    szError = String.Empty
                    Try
                        Process.Start(szFileName, szCom)
                    Catch ex As Exception
                        szError = ex.Message
                    End Try
                End If

                If szError.Length > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                szError = "File Not Found: " & szFileName
                Return False
            End If
        Else
            szError = "File Not Found: " & szFileName
            Return False
        End If
    End Function

    ''' <summary>
    ''' Folder an entry is downloaded into: fonts go to the Fonts folder beside the system
    ''' directory, images to their Images subfolders, folder files to the app path, and app updates
    ''' and unknown types to staging. For eSubFolder it follows the same CopyToRootPath rules as
    ''' GetFiles; the folder is created here unless it is the staging root itself.
    ''' </summary>
    Public Shared Function GetDownLoadFolder(ByVal szAppPath As String, ByVal objFileInfo As cServerFileInfo, ByVal eFrameWork As cECRRec.SoftwareFrameWorkTypes) As String

        Dim szFolder As String = String.Empty

        Select Case objFileInfo.m_eFileType
            ' GetDirectoryName of the system directory returns its parent, so a system directory
            ' of C:\Windows\System32 gives C:\Windows\Fonts\.
            Case cServerFileInfo.eFileType.eFonts : szFolder = Path.GetDirectoryName(Environment.SystemDirectory) & "\Fonts\"
            Case cServerFileInfo.eFileType.eKeyBoardImages : szFolder = String.Concat(szAppPath, "Images\Keyboard\")
            Case cServerFileInfo.eFileType.ePluImages : szFolder = String.Concat(szAppPath, "Images\PluNotes\")

            Case cServerFileInfo.eFileType.ePosLinkAppUpdate
                szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath)

            Case cServerFileInfo.eFileType.ePosLinkFolderFile : szFolder = szAppPath
            Case cServerFileInfo.eFileType.eTablePlanImages : szFolder = String.Concat(szAppPath, "Images\TablePlan\")
            Case cServerFileInfo.eFileType.eUnknown
                szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath)

            Case cServerFileInfo.eFileType.eSubFolder
                If String.IsNullOrEmpty(objFileInfo.CopyToRootPath) = False Then
                    If objFileInfo.CopyToRootPath = "\" Then
                        szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath)
                    Else
                        szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath) & objFileInfo.CopyToRootPath
                        cUtilities.CreateFolder(szFolder)

                    End If
                Else
                    szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath) & objFileInfo.m_szFileName
                    cUtilities.CreateFolder(szFolder)
                End If

        End Select

        Return (szFolder)

    End Function

    ''' <summary>
    ''' Folder where an existing copy of an entry is looked for. For app updates and unknown types
    ''' this is the app path, not the staging folder they download into. Unlike GetDownLoadFolder,
    ''' it creates no folders.
    ''' </summary>
    Public Shared Function GetCheckFileFolder(ByVal szAppPath As String, ByVal objFileInfo As cServerFileInfo, ByVal eFrameWork As cECRRec.SoftwareFrameWorkTypes) As String
        Dim szFolder As String = String.Empty

        If objFileInfo.m_eFileType = objFileInfo.eFileType.eFonts Then 'Fonts
            szFolder = Path.GetDirectoryName(Environment.SystemDirectory) & "\Fonts\"
        ElseIf objFileInfo.m_eFileType = objFileInfo.eFileType.eKeyBoardImages Then
            szFolder = szAppPath & "Images\Keyboard\"
        ElseIf objFileInfo.m_eFileType = objFileInfo.eFileType.ePluImages Then
            szFolder = szAppPath & "Images\PluNotes\"
        ElseIf objFileInfo.m_eFileType = objFileInfo.eFileType.ePosLinkAppUpdate Then
            szFolder = szAppPath

        Else
            If objFileInfo.m_eFileType = objFileInfo.eFileType.ePosLinkFolderFile Then
                szFolder = szAppPath
            ElseIf objFileInfo.m_eFileType = objFileInfo.eFileType.eTablePlanImages Then
                szFolder = szAppPath & "Images\TablePlan\"
            ElseIf objFileInfo.m_eFileType = objFileInfo.eFileType.eSubFolder Then

                If String.IsNullOrEmpty(objFileInfo.CopyToRootPath) = False Then
                    If objFileInfo.CopyToRootPath = "\" Then
                        szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath)
                    Else
                        szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath) & objFileInfo.CopyToRootPath
                    End If
                Else
                    szFolder = ProgUpdateFilesPath(eFrameWork, szAppPath) & objFileInfo.m_szFileName
                End If

            ElseIf objFileInfo.m_eFileType = objFileInfo.eFileType.eUnknown Then
                szFolder = szAppPath
            End If
        End If
        Return (szFolder)
    End Function

#Region "StaticSubs"

    ''' <summary>
    ''' Turns on the framework's internal useUnsafeHeaderParsing setting through reflection, so
    ''' responses with loosely formatted headers are still accepted. It reaches the internal
    ''' SettingsSectionInternal type through the assembly of SettingsSection and reads its static
    ''' Section property, so it depends on those internal members being present. GetFile calls it
    ''' only when a proxy server is configured.
    ''' </summary>
    Private Shared Sub SetAllowUnsafeHeaderParsing20()
        Dim objSettings As New SettingsSection
        Dim objSectInternal As Type = System.Reflection.Assembly.GetAssembly(objSettings.GetType).GetType("System.Net.Configuration.SettingsSectionInternal")
        Dim arrArgs() As Object = Nothing
        Dim ojbUseUnsageParser As Object = objSectInternal.InvokeMember("Section", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.GetProperty, Nothing, Nothing, arrArgs)
        'Locate the private field (useUnsafeHeaderParsing) of the instance and set it
        objSectInternal.GetField("useUnsafeHeaderParsing", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(ojbUseUnsageParser, True)
    End Sub

#End Region 'StaticSubs

    ''' <summary>
    ''' Sets a percentage on the bar from any thread. Off the owning thread it re-invokes itself
    ''' through the delegate and ignores errors such as a disposed control. A value of 0 also shows
    ''' the bar and fixes its range at 0 to 100, which is why callers reset with 0 before reporting.
    ''' A Nothing bar is ignored.
    ''' </summary>
    Private Sub ProgressBarValue(ByVal objProgressBar As ProgressBar, ByVal iVal As Integer)
        If objProgressBar Is Nothing = False Then
            If objProgressBar.InvokeRequired = True Then
                Dim d As New DelegateProgressBarValue(AddressOf ProgressBarValue)
                Try
                    objProgressBar.Invoke(d, New Object() {objProgressBar, iVal})
                Catch ex As Exception

                End Try
            Else
                If iVal = 0 Then
                    objProgressBar.Visible = True
                    objProgressBar.Maximum = 100
                    objProgressBar.Minimum = 0
                End If
                objProgressBar.Value = iVal
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the label on its owning thread, and Update repaints it at once because the caller
    ''' goes on blocking, sometimes in Thread.Sleep, right after.
    ''' </summary>
    Private Sub SetLabelText(ByVal objLabel As Label, ByVal szText As String)
        If objLabel Is Nothing = False Then
            If objLabel.InvokeRequired = True Then
                Dim d As New DelegateSetLabelText(AddressOf SetLabelText)
                Try
                    objLabel.Invoke(d, New Object() {objLabel, szText})
                Catch ex As Exception

                End Try
            Else
                objLabel.Text = szText
                objLabel.Update()
            End If
        End If
    End Sub

    Private Function GetDomain(ByVal szDomain As String, ByVal szPosLinkVersion As String) As String
        If szDomain Is Nothing Then szDomain = String.Empty
        If szDomain.Length = 0 Then szDomain = "updates.example"

        Dim szFullUrl As String = "https://" & szDomain & "/PosLink/"

        Dim eType As eSoftwareType = GetPlatform()

        Dim szDir As String = String.Empty
        If szPosLinkVersion.Length > 0 Then szDir &= szPosLinkVersion & "/"

        Select Case eType
            Case eSoftwareType.ePocketPC : szDir &= "PocketPc/"
            Case eSoftwareType.eWinCe : szDir &= "WinCe/"
            Case eSoftwareType.eWin32 : szDir &= "Win32/"
            Case eSoftwareType.eNetCore : szDir &= "NetCore/"
        End Select
        Return (szFullUrl & szDir)
    End Function

#Region "General Functions"

    ''' <summary>
    ''' Decodes the whole array as UTF-8; Nothing gives an empty string.
    ''' </summary>
    Public Shared Function ConvertByteArrayToString_UTF8(ByVal arrBytes As Array) As String
        If (arrBytes Is Nothing) = False Then
            Return (New System.Text.UTF8Encoding().GetString(arrBytes, 0, arrBytes.Length))
        End If
        Return (String.Empty)
    End Function

    ''' <summary>
    ''' Fetches a server directory listing page with a GET and parses it into file rows. Each row,
    ''' ending with a br tag, holds a date, a time, a size and an A HREF link. Rows without a colon,
    ''' or whose size does not parse to a value above zero, are dropped. A non-OK status sets
    ''' m_bError with the request's error text, and the progress bar argument is not used.
    ''' </summary>
    Public Function GetFilesOnServer(ByVal szURL As String, ByVal iTimeOutSecs As Integer, ByVal objProgressBar As ProgressBar) As cGetFilesResult
        Dim objRet As New cGetFilesResult

        Dim objRequest As New cWebRequest(Me.m_szAppPath, Me.m_szCurrentVer)
        objRequest.TimeOutSeconds = iTimeOutSecs

        Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = objRequest.DoGETRequest(szURL, Nothing, String.Empty, String.Empty)
        If objResult.m_iStatusCode = HttpStatusCode.OK Then

            Dim szWholePage As String = ConvertByteArrayToString_UTF8(objResult.m_arrBytes)

            If szWholePage.Length > 0 Then
                ' Line breaks are removed so that rows are separated only by br tags, however the
                ' server wraps its lines.
                Dim szTemp As String = szWholePage.Replace(ControlChars.Lf, "")
                szTemp = szTemp.Replace(ControlChars.Cr, "")
                Dim iBrPos As Integer = 0
                While iBrPos >= 0
                    iBrPos = szTemp.IndexOf("<br>")
                    If iBrPos > -1 Then
                        Dim szRow As String = Mid(szTemp, 1, iBrPos)
                        If szRow.Length > 0 Then
                            Dim szDate As String = String.Empty
                            Dim szTime As String = String.Empty
                            Dim szSize As String = String.Empty
                            Dim szFilename As String = String.Empty
                            ' Fields are cut relative to the first colon, the one in the time. For
                            ' a row with an eight-character date, a space, then 10:30 AM 12345 and
                            ' the link, the colon is at index 11. The time is then the nine
                            ' characters from index 8, the date is the first eight characters, and
                            ' the size starts at index 17 and stops before the next less-than
                            ' sign, giving 12345 after trimming.
                            Dim iPos1 As Integer = szRow.IndexOf(":")
                            If iPos1 > -1 Then
                                szTime = Mid(szRow, iPos1 - 2, 9)
                                szDate = Mid(szRow, 1, iPos1 - 3)
                                szSize = Mid(szRow, iPos1 + 7)
                                Dim iNextBr As Integer = szSize.IndexOf("<")
                                If iNextBr > -1 Then
                                    szSize = Mid(szSize, 1, iNextBr - 1)
                                End If

                                szTime = Trim(szTime)
                                szDate = Trim(szDate)
                                szSize = Trim(szSize)

                                ' The name starts just past the opening quote of the A HREF
                                ' attribute and ends before the closing quote and bracket.
                                ' GetFileName then strips any server path, so /PosLink/x/App.exe
                                ' becomes App.exe.
                                Dim iPosHREF As Integer = szRow.IndexOf("<A HREF=")
                                If iPosHREF > -1 Then
                                    szFilename = Mid(szRow, iPosHREF + 10)
                                    Dim iNextBr2 As Integer = szFilename.IndexOf(""">")
                                    If iNextBr2 > -1 Then
                                        szFilename = Mid(szFilename, 1, iNextBr2)
                                    End If
                                End If

                                If szTime.Length > 0 AndAlso szTemp.Length > 0 Then
                                    Dim lSize As Long = cUtilities.StringToLong(szSize)
                                    If lSize > 0 Then
                                        Dim objFile As New cGetFilesResult.cServerListFileInfo

                                        ' Dates are read month first. A date or time that fails to
                                        ' parse leaves the default Date value; the row is not
                                        ' dropped for that.
                                        Dim dtNow As Date = StringToDate_USFormatString(szDate)
                                        Dim iYear As Integer = dtNow.Year

                                        objFile.m_dtDateTime = StringToTime(dtNow, szTime)

                                        objFile.m_lSize = lSize
                                        objFile.m_szFileName = GetFileName(szFilename)

                                        Dim iCnt1 As Integer
                                        If objRet.m_arrFiles Is Nothing Then
                                            iCnt1 = 0
                                        Else
                                            iCnt1 = objRet.m_arrFiles.Length
                                        End If
                                        ' The array grows by one slot for each kept row.
                                        ReDim Preserve objRet.m_arrFiles(iCnt1)
                                        objRet.m_arrFiles(iCnt1) = objFile

                                    End If
                                End If
                            End If
                        End If
                        ' Skips the five characters of the br tag to reach the next row.
                        szTemp = Mid(szTemp, iBrPos + 5)
                    End If
                End While
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = objResult.m_szError
        End If

        Return (objRet)

    End Function

    ''' <summary>
    ''' A name containing invalid path characters gives an empty string instead of throwing.
    ''' </summary>
    Private Shared Function GetFileName(ByVal szFileName As String) As String
        Dim szRet As String = String.Empty
        Try
            szRet = Path.GetFileName(szFileName)
        Catch ex As Exception
            szRet = String.Empty
        End Try
        Return szRet
    End Function

    ''' <summary>
    ''' Nothing, empty or unparseable text gives 0.
    ''' </summary>
    Private Shared Function StringToInt(ByVal szTemp As String) As Integer
        Dim iRet As Integer = 0
        If (szTemp Is Nothing OrElse szTemp.Length = 0) = False Then
            Try
                iRet = CInt(szTemp)
            Catch ex As Exception
                iRet = 0
            End Try
        End If
        Return iRet
    End Function

    ''' <summary>
    ''' Combines the day of dtDate with a listing time. A trailing AM or PM, matched
    ''' case-insensitively, switches to 12-hour hours and minutes with seconds set to zero: 3:04 PM
    ''' gives 15:04, 12:15 AM gives 00:15, and 12:30 PM stays 12:30. Otherwise exactly three
    ''' colon-separated parts are read as hours, minutes and seconds. Anything else, or an
    ''' out-of-range value, returns the default Date.
    ''' </summary>
    Private Shared Function StringToTime(ByVal dtDate As Date, ByVal szTime As String) As Date
        Dim arrBits() As String = szTime.Split(":")
        Dim szHour As String
        Dim szMin As String
        Dim szSec As String
        Dim szType As String = String.Empty
        If szTime.ToUpper.EndsWith("AM") Then
            szType = "AM"
            szTime = Mid(szTime, 1, szTime.Length - 2)
        End If
        If szTime.ToUpper.EndsWith("PM") Then
            szType = "PM"
            szTime = Mid(szTime, 1, szTime.Length - 2)
        End If
        If szType.Length > 0 Then
            arrBits = szTime.Split(":")
            If arrBits.Length = 2 Then
                szHour = arrBits(0)
                szMin = arrBits(1)

                Dim iHour As Integer = StringToInt(szHour)
                Dim iMin As Integer = StringToInt(szMin)
                If szType = "PM" Then
                    If iHour < 12 Then iHour += 12
                ElseIf iHour = 12 Then
                    iHour = 0
                End If
                Try
                    Return New Date(dtDate.Year, dtDate.Month, dtDate.Day, iHour, iMin, 0)
                Catch ex As Exception

                End Try
            End If
        Else
            If arrBits.Length = 3 Then
                szHour = arrBits(0)
                szMin = arrBits(1)
                szSec = arrBits(2)

                Try
                    Return New Date(dtDate.Year, dtDate.Month, dtDate.Day, CInt(szHour), CInt(szMin), CInt(szSec))
                Catch ex As Exception

                End Try
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads month, day and year split on a slash or, when that does not give three parts, on a
    ''' hyphen; any other shape or an invalid date gives the default Date value.
    ''' </summary>
    Private Shared Function StringToDate_USFormatString(ByVal szDate As String) As Date
        Dim arrBits() As String
        Dim szDay As String
        Dim szMonth As String
        Dim szYear As String
        arrBits = szDate.Split("/")
        If arrBits.Length = 3 Then
            szMonth = arrBits(0)
            szDay = arrBits(1)
            szYear = arrBits(2)
            Try
                Return New Date(CInt(szYear), CInt(szMonth), CInt(szDay), 0, 0, 0)
            Catch ex As Exception

            End Try
        Else
            arrBits = szDate.Split("-")
            If arrBits.Length = 3 Then
                szMonth = arrBits(0)
                szDay = arrBits(1)
                szYear = arrBits(2)
                Try
                    Return New Date(CInt(szYear), CInt(szMonth), CInt(szDay), 0, 0, 0)
                Catch ex As Exception

                End Try
            End If
        End If
        Return (Nothing)
    End Function

    ''' <summary>
    ''' Downloads every entry of m_arrFilesOnServer that needs it and reports progress per entry. An
    ''' entry is fetched when it is marked always-download or missing locally, and when its .NET
    ''' tag, if any, matches this build. A failed download stops the run, with two exceptions: a
    ''' failed font counts as done, and a failed file inside a sub-folder entry ends only that
    ''' entry's loop. The returned status is reduced to eOK or eError, keeping the error text of the
    ''' failing call.
    ''' </summary>
    Public Function GetFiles(ByVal szAppPath As String, ByVal lblText As Label, ByVal bGetFonts As Boolean, ByVal szPosLinkVersion As String, ByVal objProgressBar As ProgressBar, ByVal szDomain As String, ByVal bBeta As Boolean) As cGetFileResult
        Dim objRet As New cGetFileResult
        Dim iCurrentFile As Integer
        Dim objServerFile As cServerFileInfo
        Dim szDestFolder As String

        Dim bError As Boolean = False
        Dim szSubFolder As String = String.Empty

        ' Tag compared with an entry's .NET field: net20 for unknown and .NET 2.0 builds, and
        ' net8.0 for .NET 8; entries tagged otherwise are skipped.
        Dim szFileNet As String = ""
        Select Case m_eFrameWork
            Case cECRRec.SoftwareFrameWorkTypes.eUnknown
                szFileNet = "net20"
            Case cECRRec.SoftwareFrameWorkTypes.eNet2_0
                szFileNet = "net20"
            Case cECRRec.SoftwareFrameWorkTypes.eNet8_0_Core
                szFileNet = "net8.0"
        End Select

        szDestFolder = ProgUpdateFilesPath(m_eFrameWork, szAppPath)

        ' DeleteFolder removes and recreates an existing staging folder, so files staged by an
        ' earlier run are cleared before CopyProgUpdate looks there.
        If Directory.Exists(szDestFolder) = False Then
            Directory.CreateDirectory(szDestFolder)
        Else
            DeleteFolder(szDestFolder)
        End If

        Dim lMax As Integer = m_arrFilesOnServer.Count
        RaiseEvent OnProgressStart(Me, New CheckForUpdatesEventArgs(lMax))
        Dim bSearchingFirstVersion As Boolean = False
        If Directory.Exists(szAppPath & "Images") = False Then Directory.CreateDirectory(szAppPath & "Images")
        If Directory.Exists(szAppPath & "Images\TablePlan") = False Then Directory.CreateDirectory(szAppPath & "Images\TablePlan")
        If Directory.Exists(szAppPath & "Images\Keyboard") = False Then Directory.CreateDirectory(szAppPath & "Images\Keyboard")
        If Directory.Exists(szAppPath & "Images\PluNotes") = False Then Directory.CreateDirectory(szAppPath & "Images\PluNotes")

        Dim szSearchFolder As String = String.Empty
        Dim szSearchLocalPath As String = String.Empty
        Dim szFontsFolder As String = String.Empty
        szFontsFolder = Path.GetDirectoryName(Environment.SystemDirectory) & "\Fonts\"
        m_arrGotFonts.Clear()

        iCurrentFile = 1
        ProgressBarValue(objProgressBar, 0)

        For Each objServerFile In m_arrFilesOnServer
            If (objServerFile Is Nothing) = False Then
                bSearchingFirstVersion = True
                ' The search folder is where the file is downloaded, and the local path is where
                ' an existing copy is looked for. The two differ only for app updates and unknown
                ' types, which download to staging but are checked in the app path. eSubFolder
                ' entries have no case here and work out their destination below.
                Select Case objServerFile.m_eFileType
                    Case cServerFileInfo.eFileType.eFonts
                        szSearchFolder = szFontsFolder
                        szSearchLocalPath = szFontsFolder
                    Case cServerFileInfo.eFileType.eKeyBoardImages
                        szSearchFolder = szAppPath & "Images\Keyboard\"
                        szSearchLocalPath = szAppPath & "Images\Keyboard\"
                    Case cServerFileInfo.eFileType.ePluImages
                        szSearchFolder = szAppPath & "Images\PluNotes\"
                        szSearchLocalPath = szAppPath & "Images\PluNotes\"
                    Case cServerFileInfo.eFileType.ePosLinkAppUpdate
                        szSearchFolder = ProgUpdateFilesPath(m_eFrameWork, szAppPath)
                        szSearchLocalPath = szAppPath
                    Case cServerFileInfo.eFileType.ePosLinkFolderFile
                        szSearchFolder = szAppPath
                        szSearchLocalPath = szAppPath
                    Case cServerFileInfo.eFileType.eTablePlanImages
                        szSearchFolder = szAppPath & "Images\TablePlan\"
                        szSearchLocalPath = szAppPath & "Images\TablePlan\"
                    Case cServerFileInfo.eFileType.eUnknown
                        szSearchFolder = ProgUpdateFilesPath(m_eFrameWork, szAppPath)
                        szSearchLocalPath = szAppPath
                End Select
                If szSearchFolder.Length > 0 Then
                    Try
                        If Directory.Exists(szSearchFolder) = False Then
                            Directory.CreateDirectory(szSearchFolder)
                        End If
                    Catch ex As Exception

                    End Try
                End If

                ' Server version folder: none unless the entry lives in a version folder; Beta
                ' plus the version on beta runs; otherwise the version itself.
                If objServerFile.m_bInVersionFolder = False Then
                    szSubFolder = String.Empty
                ElseIf bBeta Then
                    If szPosLinkVersion.Length > 0 Then
                        szSubFolder = "Beta/" & szPosLinkVersion
                    Else
                        szSubFolder = szPosLinkVersion
                    End If
                Else
                    szSubFolder = szPosLinkVersion
                End If

                ' Always-download entries skip the local-file check; any other entry is skipped
                ' when a copy already exists at the local path.
                If objServerFile.m_bAlwaysDownLoad = True Then
                ElseIf File.Exists(szSearchLocalPath & objServerFile.m_szFileName) Then
                    bSearchingFirstVersion = False
                End If
                If bSearchingFirstVersion = True Then
                    If objServerFile.DotNetVer.Length > 0 Then
                        If objServerFile.DotNetVer.ToLower <> szFileNet Then
                            bSearchingFirstVersion = False
                        End If
                    End If
                End If
                If bSearchingFirstVersion = True Then 'First look for /NN.NN.NN.NN/name
                    Dim szVer As String = ""
                    If (objServerFile.ApplyAfterVersion.Length > 0 AndAlso MakeLongFromVersion(szPosLinkVersion) >= MakeLongFromVersion(objServerFile.ApplyAfterVersion)) Then
                        szVer = objServerFile.ApplyAfterVersion & "/"
                    End If
                    Dim szPath As String
                    If objServerFile.DotNetVer.Length > 0 Then
                        szPath = objServerFile.DotNetVer & "/" & szVer
                    Else
                        szPath = szVer
                    End If

                    ' This flag is passed to GetFile as bUseService, so on .NET 8 builds
                    ' progupdate.exe is fetched by direct HTTPS, while every other file goes
                    ' through the file-import service.
                    Dim bOverWrite As Boolean = True
                    If m_eFrameWork = cECRRec.SoftwareFrameWorkTypes.eNet8_0_Core Then
                        If objServerFile.m_szFileName.ToLower = "progupdate.exe" Then
                            bOverWrite = False
                        Else
                            bOverWrite = True
                        End If
                    Else
                        bOverWrite = True
                    End If

                    If objServerFile.m_eFileType = objServerFile.eFileType.eSubFolder Then
                        ' A sub-folder entry's files are listed from the server folder named after
                        ' the entry, with a 10 second timeout, and each listed file is fetched
                        ' with the entry name as GetFile's subfolder.
                        Dim szURLFolder As String = GetDomain(szDomain, szSubFolder)
                        Dim objFolderResult As cGetFilesResult = GetFilesOnServer(szURLFolder & objServerFile.m_szFileName, 10, objProgressBar)
                        If objFolderResult.m_bError = False Then
                            For Each objInnerFile As cGetFilesResult.cServerListFileInfo In If(objFolderResult.m_arrFiles, New cGetFilesResult.cServerListFileInfo() {})
                                Dim bDownLoad As Boolean = True
                                If bDownLoad = True Then
                                    If String.IsNullOrEmpty(objServerFile.CopyToRootPath) = False Then
                                        If objServerFile.CopyToRootPath = "\" Then
                                            szDestFolder = ProgUpdateFilesPath(m_eFrameWork, szAppPath)
                                        Else
                                            szDestFolder = ProgUpdateFilesPath(m_eFrameWork, szAppPath) & objServerFile.CopyToRootPath
                                        End If
                                    Else
                                        szDestFolder = ProgUpdateFilesPath(m_eFrameWork, szAppPath) & objServerFile.m_szFileName
                                    End If
                                    ' Rejects a CopyToRootPath that resolves outside the staging
                                    ' folder, such as one climbing with ..\, before any folder is
                                    ' created.
                                    If IsPathInsideFolder(ProgUpdateFilesPath(m_eFrameWork, szAppPath), szDestFolder) = False Then
                                        RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, False, False))
                                        objRet.m_szError = "Invalid Folder: " & szDestFolder
                                        bError = True
                                        Exit For
                                    End If
                                    cUtilities.CreateFolder(szDestFolder)

                                    RaiseEvent OnGetFile(Me, New CheckForUpdatesEventArgs(objInnerFile.m_szFileName, False, False))
                                    Dim objRetT As cGetFileResult = GetFile(objInnerFile.m_szFileName, szDestFolder, lblText, objInnerFile.m_szFileName, szSubFolder, Nothing, szDomain, 0, bOverWrite, objServerFile.m_szFileName)
                                    If objRetT.m_eStatus = cGetFileResult.eStatus.eOK Then
                                        RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                                        RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, True, False))
                                    Else
                                        RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, False, False))
                                        objRet = objRetT
                                        bError = True
                                        ' This Exit For leaves only the inner file loop; the outer
                                        ' loop carries on with the next entry, but bError still
                                        ' makes the result eError.
                                        Exit For
                                    End If
                                End If
                            Next
                        Else
                            RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, False, False))
                            bError = True
                            objRet.m_szError = "Failed To Get File: " & objServerFile.m_szFileName
                            Exit For
                        End If
                    Else

                        RaiseEvent OnGetFile(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, False, False))

                        Dim objRetT As cGetFileResult = GetFile(objServerFile.m_szFileName, szSearchFolder, lblText, objServerFile.m_szFileName, szSubFolder, objProgressBar, szDomain, 0, bOverWrite, szPath)
                        ' If the file is not found in the version folder, it is tried once more
                        ' from the base folder, without the version or the tag path.
                        If objRetT.m_eStatus = cGetFileResult.eStatus.eFileNotFound AndAlso objServerFile.m_bInVersionFolder = True Then 'Old code from before beta files and full version setup
                            objRetT = GetFile(objServerFile.m_szFileName, szSearchFolder, lblText, objServerFile.m_szFileName, String.Empty, objProgressBar, szDomain, 0, bOverWrite, "")
                        End If
                        If objRetT.m_eStatus = cGetFileResult.eStatus.eOK Then
                            RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                            RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, True, False))
                            ' Fonts are recorded by their final path in the Fonts folder, which is
                            ' what InstallFonts registers.
                            If objServerFile.m_eFileType = cServerFileInfo.eFileType.eFonts Then
                                m_arrGotFonts.Add(szFontsFolder & objServerFile.m_szFileName)
                            End If
                        Else
                            ' A font that fails to download is reported as successful and does not
                            ' stop the run.
                            If objServerFile.m_eFileType = cServerFileInfo.eFileType.eFonts Then
                                RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                                RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, True, False))
                            Else

                                RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, False, False))

                                objRet = objRetT
                                bError = True
                                Exit For
                            End If
                        End If
                    End If
                Else
                    ' Skipped entries still raise an increment, so listeners reach the count given
                    ' at start.
                    RaiseEvent OnGetFile(Me, New CheckForUpdatesEventArgs(objServerFile.m_szFileName, False, True))
                    RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                End If
            End If

            ' Counting starts at 1, so the bar reads 100 after the last entry; the 3rd of 12
            ' entries, for example, sets 25.
            ProgressBarValue(objProgressBar, CInt((iCurrentFile / m_arrFilesOnServer.Count) * 100))
            iCurrentFile += 1
        Next
        RaiseEvent OnProgressComplete(Me, New CheckForUpdatesEventArgs(0))
        ProgressBarValue(objProgressBar, 0)
        If (bError) = False Then
            If m_arrGotFonts.Count > 0 Then
                ' Fonts are installed on a separate thread, so GetFiles returns without waiting.
                ' InstallFonts reads m_arrGotFonts, which the next GetFiles or GetCommandList
                ' clears.
                Dim objThread As New Threading.Thread(AddressOf InstallFonts)
                objThread.Start()
            End If
            objRet.m_eStatus = cGetFileResult.eStatus.eOK
        Else
            objRet.m_eStatus = cGetFileResult.eStatus.eError
        End If
        Return (objRet)
    End Function

    ''' <summary>
    ''' Registers each downloaded font through cSendMessage.AddFont; the first exception ends the
    ''' loop and is swallowed.
    ''' </summary>
    Private Sub InstallFonts()
        Try
            For Each szFile As String In m_arrGotFonts
                cSendMessage.AddFont(szFile)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Downloads CurrentVersion.txt into the app folder through the file-import service, trying the
    ''' version folder first and the base folder when it is not found there. It then parses the file
    ''' into m_arrFilesOnServer. Returns eError with a message when the file arrives but yields no
    ''' entries, and raises a failure message for any non-OK result.
    ''' </summary>
    Public Function GetCommandList(ByVal szAppPath As String, ByVal lbltext As Label, ByVal szPosLinkVersion As String, ByVal szDomain As String) As cGetFileResult
        Dim objRet As cGetFileResult

        m_arrGotFonts.Clear()

        RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Getting Command List For Version " & szPosLinkVersion))

        objRet = GetFile("CurrentVersion.txt", szAppPath, Nothing, String.Empty, szPosLinkVersion, Nothing, szDomain, 10, True, "")
        If (objRet.m_eStatus = cGetFileResult.eStatus.eFileNotFound) Then
            objRet = GetFile("CurrentVersion.txt", szAppPath, Nothing, String.Empty, String.Empty, Nothing, szDomain, 10, True, "")
        End If
        If objRet.m_eStatus = cGetFileResult.eStatus.eOK Then
            If InitCurrentVersionFile(szAppPath) = False Then
                objRet.m_szError = "Failed To Read Command List"
                objRet.m_eStatus = cGetFileResult.eStatus.eError
            Else
                RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Got Command List For Version " & szPosLinkVersion))
            End If
        End If

        If (objRet.m_eStatus) <> cGetFileResult.eStatus.eOK Then
            RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Failed To Get Command List" & vbCrLf & objRet.m_szError))
        End If

        Return (objRet)

    End Function

    ''' <summary>
    ''' Reads CurrentVersion.txt line by line. Lines shorter than two characters or starting with //
    ''' are skipped, each other line is split on commas, and the entries Decode accepts are kept.
    ''' Entries are appended to whatever the list already holds, and the result is True whenever the
    ''' list is non-empty afterwards. A missing or unreadable file gives False.
    ''' </summary>
    Public Function InitCurrentVersionFile(ByVal szAppPath As String) As Boolean
        Dim objRead As StreamReader = Nothing
        Try
            objRead = New StreamReader(szAppPath & "CurrentVersion.txt")
        Catch ex As Exception
            objRead = Nothing
        End Try
        If (objRead Is Nothing) Then
            Return (False)
        Else
            Dim szLine As String = String.Empty
            Do
                szLine = objRead.ReadLine
                If szLine Is Nothing Then
                    Exit Do
                End If
                If szLine.Length >= 2 AndAlso Mid(szLine, 1, 2) <> "//" Then
                    Dim arrBits() As String = Nothing
                    Try
                        arrBits = Split(szLine, ",")
                    Catch ex As Exception
                        arrBits = Nothing
                    End Try
                    If arrBits Is Nothing = False Then
                        Dim objInfo As New cServerFileInfo
                        If objInfo.Decode(arrBits) Then
                            m_arrFilesOnServer.Add(objInfo)
                        End If
                    End If
                End If
            Loop
            'Close the file.
            objRead.Close()
            objRead.Dispose()
            If (m_arrFilesOnServer.Count > 0) Then
                Return (True)
            Else
                Return (False)
            End If
        End If
    End Function

    ''' <summary>
    ''' .NET 8 builds map to eNetCore; every other framework value, including unknown, maps to
    ''' eWin32.
    ''' </summary>
    Private Function GetPlatform() As eSoftwareType

        Dim eType As eSoftwareType = eSoftwareType.eWin32

        Select Case m_eFrameWork
            Case cECRRec.SoftwareFrameWorkTypes.eNet2_0
                eType = eSoftwareType.eWin32
            Case cECRRec.SoftwareFrameWorkTypes.eNet8_0_Core
                eType = eSoftwareType.eNetCore
        End Select

        Return (eType)

    End Function

    ''' <summary>
    ''' Downloads one file into szLocalPath, under szToLocalFile or, when that is empty, the server
    ''' name. bUseService chooses between the file-import service and direct HTTPS with proxy
    ''' settings, retries and status mapping. The local file is deleted before the fetch, and
    ''' deleted again on any non-OK result from the fetch, so no partial file stays. eFileNotFound
    ''' is kept separate so callers can fall back to another folder.
    ''' </summary>
    Private Function GetFile(ByVal szFileOnServer As String, ByVal szLocalPath As String, ByVal lblText As Label, ByVal szToLocalFile As String, ByVal szPosLinkVersion As String, ByVal objProgressBar As ProgressBar, ByVal szDomain As String, ByVal iTimeOutSecs As Integer, ByVal bUseService As Boolean, ByVal szSubFolder As String) As cGetFileResult

        Dim objRet As New cGetFileResult
        objRet.m_szError = String.Empty
        objRet.m_eStatus = cGetFileResult.eStatus.eOK

        If szDomain Is Nothing Then szDomain = String.Empty
        If szDomain.Length = 0 Then szDomain = "updates.example"

        Dim eType As eSoftwareType = GetPlatform()

        Dim szSubDir As String = String.Empty
        cUtilities.CreateFolder(szLocalPath)

        If szPosLinkVersion.Length > 0 Then szSubDir &= (szPosLinkVersion & "/")

        Select Case eType
            Case eSoftwareType.ePocketPC : szSubDir &= "PocketPc/"
            Case eSoftwareType.eWinCe : szSubDir &= "WinCe/"
            Case eSoftwareType.eWin32 : szSubDir &= "Win32/"
            Case eSoftwareType.eNetCore : szSubDir &= "NetCore/"

        End Select

        If szSubFolder.Length > 0 Then
            szSubDir &= szSubFolder & "/"
        End If

        If bUseService = True Then
            If szToLocalFile = String.Empty Then szToLocalFile = szFileOnServer
            SetLabelText(lblText, "Getting" & vbCrLf & szFileOnServer)

            ' Adds a trailing backslash so that the folder and file name join correctly and the
            ' containment check compares like with like.
            If (Mid(szLocalPath, szLocalPath.Length, 1) <> "\") Then szLocalPath &= "\"
            ' A local name that resolves outside the target folder, such as ..\other.exe, is
            ' refused before anything is deleted or written.
            If IsPathInsideFolder(szLocalPath, szLocalPath & szToLocalFile) = False Then
                objRet.m_eStatus = cGetFileResult.eStatus.eError
                objRet.m_szError = "Invalid File Name: " & szToLocalFile
                Return (objRet)
            End If
            ' The old copy is removed first. If it still cannot be deleted after DeleteFile's
            ' retries, the fetch is not attempted.
            If DeleteFile(szLocalPath & szToLocalFile) = False Then
                objRet.m_eStatus = cGetFileResult.eStatus.eFailedToDeleteLocalFile
                objRet.m_szError = "Cannot Delete File: " & szLocalPath & szToLocalFile
                Return (objRet)
            End If
            ' Relaxed header parsing is switched on only when a proxy server is configured.
            If (m_objProxyDetails Is Nothing = False AndAlso m_objProxyDetails.UseProxy) Then SetAllowUnsafeHeaderParsing20()
            ' The service request takes its proxy settings from the global options, not from
            ' m_objProxyDetails.
            Dim objFile As New cEPOSFileImportRequests(Me.m_szCompanyCode, Me.m_szLocationCode, String.Empty, String.Empty, Me.m_objThisEcr, Me.m_szAppPath, m_szCurrentVer, mainModule.gblOptions.objProxyDetails)
            ' Forward slashes in the server name are sent as backslashes.
            szFileOnServer = szFileOnServer.Replace("/", "\")
            Dim objResult As cEPOSFileImportRequests.GetFileResult = objFile.GetApplicationFile(100, szDomain, szSubDir, szFileOnServer, SoapApis.FileImport.eApplicationType.ePosLink, False, True, objProgressBar)
            If objResult Is Nothing = False Then
                If (objResult.IsError) = True Then
                    objRet.m_eStatus = cGetFileResult.eStatus.eError
                    objRet.m_szError = objResult.ErrorMessage
                    ' The service's own not-found flag is mapped to eFileNotFound, so the
                    ' version-folder fallbacks in the callers also work on this path.
                    If objResult.FileNotFound = True Then objRet.m_eStatus = cGetFileResult.eStatus.eFileNotFound
                Else
                    Dim arrBytes() As Byte = Nothing

                    ' Compressed payloads are unzipped in memory before writing; an unzip error
                    ' leaves nothing written.
                    If objResult.Compressed Then

                        Dim objUnzipper As New cZIPUtilitiy
                        Dim objExtractFromByeResult As cZIPUtilitiy.cExtractByteArrayResult = objUnzipper.ExtractByteArray(objResult.Data)
                        If objExtractFromByeResult.m_bError Then
                            objRet.m_eStatus = cGetFileResult.eStatus.eError
                            objRet.m_szError = objExtractFromByeResult.m_szError
                        Else
                            arrBytes = objExtractFromByeResult.m_arrRet
                        End If
                    Else
                        arrBytes = objResult.Data
                    End If
                    If objRet.m_eStatus = cGetFileResult.eStatus.eOK Then
                        Dim objCreate As FileStream = Nothing
                        Try
                            ' FileMode.Create truncates any file that has appeared since the
                            ' delete above.
                            objCreate = New FileStream(szLocalPath & szToLocalFile, FileMode.Create)
                        Catch ex As Exception
                            objRet.m_eStatus = cGetFileResult.eStatus.eError
                            objRet.m_szError = ex.Message
                            objCreate = Nothing
                        End Try

                        If (objCreate Is Nothing) = False Then
                            objRet.m_eStatus = cGetFileResult.eStatus.eOK
                            objRet.m_szError = String.Empty

                            Try
                                objCreate.Write(arrBytes, 0, arrBytes.Length)
                            Catch ex As Exception
                                objRet.m_eStatus = cGetFileResult.eStatus.eError
                                objRet.m_szError = "Failed To Write To File"
                            End Try

                            CloseFileStream(objCreate)
                        Else
                            objRet.m_eStatus = cGetFileResult.eStatus.eError
                            objRet.m_szError = "Failed To Create File"
                        End If
                    End If
                End If
            Else
                objRet.m_eStatus = cGetFileResult.eStatus.eError
                ' When there is no result object, the service helper's last exception text becomes
                ' the error.
                objRet.m_szError = objFile.LastException
            End If
            objFile.Dispose()
            objFile = Nothing
        Else
            ' Direct requests go to https, the domain, /PosLink/ and the folder built above.
            Dim szFullURL As String = "https://" & szDomain & "/PosLink/"

            If szToLocalFile = String.Empty Then szToLocalFile = szFileOnServer
            SetLabelText(lblText, "Getting" & vbCrLf & szFileOnServer)

            If (Mid(szLocalPath, szLocalPath.Length, 1) <> "\") Then szLocalPath &= "\"
            If IsPathInsideFolder(szLocalPath, szLocalPath & szToLocalFile) = False Then
                objRet.m_eStatus = cGetFileResult.eStatus.eError
                objRet.m_szError = "Invalid File Name: " & szToLocalFile
                Return (objRet)
            End If
            If DeleteFile(szLocalPath & szToLocalFile) = False Then
                objRet.m_eStatus = cGetFileResult.eStatus.eFailedToDeleteLocalFile
                objRet.m_szError = "Cannot Delete File: " & szLocalPath & szToLocalFile
                Return (objRet)
            End If
            If (m_objProxyDetails Is Nothing = False AndAlso m_objProxyDetails.UseProxy) Then SetAllowUnsafeHeaderParsing20()
            Dim objRequest As System.Net.HttpWebRequest = Nothing
            Dim objResp As HttpWebResponse = Nothing
            Dim iTryLoop As Integer
            Dim lBytesGot As Long = 0
            Dim objRespStream As System.IO.Stream = Nothing
            Dim lTotalLength As Long = 0
            Dim objWebProxy As WebProxy = Nothing
            Dim objCreds As NetworkCredential = Nothing
            ' Proxy and credentials are resolved once and reused on every attempt; without proxy
            ' details the request keeps its defaults.
            If (m_objProxyDetails Is Nothing) = False Then m_objProxyDetails.SetProxy(objWebProxy, objCreds)

            Dim szUserRequestedUrl As String = szFullURL & szSubDir & szFileOnServer

            ' Up to five attempts, with a 500 ms pause after each failure. Not-found results,
            ' authentication errors and one localised-resource message stop the retries at once.
            For iTryLoop = 1 To 5
                Try
                    objRequest = DirectCast(System.Net.WebRequest.Create(szUserRequestedUrl), HttpWebRequest)
                    objRequest.Headers.Set("Pragma", "no-cache")
                    objRequest.Method = "GET"
                    objRequest.KeepAlive = False
                    ' A timeout of 0 keeps the request's default, while 10 seconds becomes 10000
                    ' ms.
                    If iTimeOutSecs > 0 Then
                        objRequest.Timeout = iTimeOutSecs * 1000
                    End If
                Catch ex As Exception
                    objRequest = Nothing
                    objRet.m_eStatus = cGetFileResult.eStatus.eError
                    objRet.m_szError = ex.Message
                End Try
                If (objRequest Is Nothing) = False Then
                    If (objCreds Is Nothing) = False Then
                        Try
                            objRequest.Credentials = objCreds
                        Catch ex As Exception

                        End Try
                    End If
                    If (objWebProxy Is Nothing) = False Then objRequest.Proxy = objWebProxy

                    Try
                        objResp = DirectCast(objRequest.GetResponse(), HttpWebResponse)
                    Catch ex As Exception

                        ' The HTTP status is taken from the error response when there is one; the
                        ' Using block disposes that response.
                        If TypeOf (ex) Is WebException Then
                            Using ResponsePos As WebResponse = DirectCast(ex, WebException).Response
                                Dim ResponsePos2 As HttpWebResponse = Nothing
                                Try
                                    ResponsePos2 = DirectCast(ResponsePos, HttpWebResponse)
                                Catch ex2 As Exception
                                    ResponsePos2 = Nothing
                                End Try
                                If ResponsePos2 Is Nothing = False Then objRet.m_iStatusCode = ResponsePos2.StatusCode
                            End Using
                        End If
                        objRet.m_eStatus = cGetFileResult.eStatus.eError
                        objRet.m_szError = ex.Message
                        objResp = Nothing
                        ' Not found is recognised by the status code or, failing that, by the
                        ' message text, and it is final for this folder.
                        If objRet.m_iStatusCode = HttpStatusCode.NotFound Then
                            objRet.m_eStatus = cGetFileResult.eStatus.eFileNotFound
                            Exit For
                        ElseIf objRet.m_szError.IndexOf("(404) Not Found") > -1 Then
                            objRet.m_eStatus = cGetFileResult.eStatus.eFileNotFound
                            Exit For
                        End If
                        ' These cHttpsCerts hooks run before the next attempt; the
                        ' certificate-trust case also sets m_bSSLError for the caller.
                        If objRet.m_szError.ToLower.IndexOf("the underlying connection was closed") > -1 Then
                            cHttpsCerts.HandleTLS()
                        End If
                        If objRet.m_szError.IndexOf("Could not establish trust relationship for the SSL/TLS secure channel") > -1 Then
                            objRet.m_bSSLError = True
                            cHttpsCerts.HandleCert()
                        End If
                        ' This message text is treated the same as a not-found result.
                        If objRet.m_szError.IndexOf("An error message cannot be displayed because an optional resource assembly containing it cannot be found") > -1 Then
                            objRet.m_eStatus = cGetFileResult.eStatus.eFileNotFound
                            Exit For
                        End If
                        ' Authentication failures are flagged in m_bAuthError and are not retried.
                        If objRet.m_szError.ToLower.IndexOf("authentication required") > -1 Then
                            objRet.m_bAuthError = True
                            'an error with authentication
                            Exit For
                        End If
                    End Try
                End If
                ' A response ends the loop and clears the errors left by earlier attempts.
                If objResp Is Nothing = False Then
                    objRet.m_eStatus = cGetFileResult.eStatus.eOK
                    objRet.m_szError = String.Empty
                    objRet.m_iStatusCode = objResp.StatusCode
                    Exit For
                Else
                    Thread.Sleep(500)
                End If
            Next

            If objResp Is Nothing = False Then
                Try
                    objRespStream = objResp.GetResponseStream 'no response or not connected
                Catch ex As Exception
                    objRespStream = Nothing
                End Try
                If objRespStream Is Nothing = False Then
                    Dim objCreate As FileStream = Nothing
                    Try
                        ' ContentLength is -1 when the server sends none, which turns off both the
                        ' progress percentage and the length check below.
                        lTotalLength = objResp.ContentLength
                    Catch ex As Exception
                        lTotalLength = 0
                    End Try

                    ProgressBarValue(objProgressBar, 0)

                    Try
                        objCreate = New FileStream(szLocalPath & szToLocalFile, FileMode.Create)
                    Catch ex As Exception
                        objRet.m_eStatus = cGetFileResult.eStatus.eError
                        objRet.m_szError = ex.Message
                        objCreate = Nothing
                    End Try
                    If (objCreate Is Nothing) = False Then
                        ' Copies in 4 KB blocks. With a length of 10000, the bar moves to 41, 82
                        ' and 100 as 4096, 8192 and 10000 bytes arrive, and the loop stops once
                        ' the length is reached.
                        Dim arrData(4095) As Byte

                        Dim lRead As Integer = 1
                        While lRead > 0
                            Try
                                lRead = objRespStream.Read(arrData, 0, arrData.Length)
                            Catch ex As Exception
                                objRet.m_eStatus = cGetFileResult.eStatus.eError
                                objRet.m_szError = ex.Message
                                ' A read error records its message and sets -1 to end the loop.
                                lRead = -1
                            End Try

                            If (lRead > 0) Then
                                Try
                                    objCreate.Write(arrData, 0, lRead)
                                    lBytesGot += lRead
                                Catch ex As Exception
                                    objRet.m_eStatus = cGetFileResult.eStatus.eError
                                    objRet.m_szError = ex.Message
                                    Exit While
                                End Try

                                If lTotalLength > 0 Then ProgressBarValue(objProgressBar, CInt((lBytesGot / lTotalLength) * 100))
                            End If
                            If lTotalLength > 0 AndAlso lBytesGot >= lTotalLength Then Exit While
                        End While

                        CloseIOStream(objRespStream)
                        CloseFileStream(objCreate)
                    End If
                    ' A known length that was not matched marks the file incomplete; an earlier
                    ' read or write error text is kept if there was one.
                    If lTotalLength > 0 AndAlso lBytesGot <> lTotalLength Then
                        objRet.m_eStatus = cGetFileResult.eStatus.eFailedToDownLoadAllBytes
                        If objRet.m_szError.Length = 0 Then objRet.m_szError = "Failed To Download File"
                    End If
                End If
            End If
            CloseRespStream(objResp)
        End If

        ' The label shows the result and holds it for 0.5 s on success or 2 s on failure; the
        ' delay happens on the calling thread.
        If (lblText Is Nothing) = False Then
            If objRet.m_eStatus = cGetFileResult.eStatus.eOK Then
                SetLabelText(lblText, "Got" & vbCrLf & szFileOnServer)
                Thread.Sleep(500)
            Else
                SetLabelText(lblText, "Failed To Get" & vbCrLf & szFileOnServer)
                Thread.Sleep(2000)
            End If
        End If
        ' Early returns above skip this, so the cleanup covers only failures from the fetch
        ' itself.
        If objRet.m_eStatus <> cGetFileResult.eStatus.eOK Then
            DeleteFile(szLocalPath & szToLocalFile)
        End If
        Return (objRet)

    End Function


    ''' <summary>
    ''' Closes and disposes, each guarded separately, and clears the caller's variable because it is
    ''' passed ByRef.
    ''' </summary>
    Private Shared Sub CloseDataStream(ByRef dataStream As System.IO.Stream)
        If (dataStream Is Nothing) = False Then
            Try
                dataStream.Close()
            Catch ex As Exception

            End Try
            Try
                dataStream.Dispose()
            Catch ex As Exception

            End Try
            dataStream = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Copies a response stream to szFileName in 4 KB blocks, reporting progress against iNeedBytes
    ''' when it is above zero, and marks objRet as eError if that count is not met. With iNeedBytes
    ''' at 0 it reads until the stream ends and checks nothing. A write error ends the copy without
    ''' a message of its own; only the count check reports it.
    ''' </summary>
    Private Sub StreamToFile(ByVal respStream As System.IO.Stream, ByVal iNeedBytes As Integer, ByVal szFileName As String, ByRef objRet As cGetFileResult, ByVal objProgressBar As ProgressBar)
        Dim objFilePos As FileStream
        If (respStream Is Nothing) = False Then
            Dim iBytesGot As Integer = 0
            Try
                objFilePos = New FileStream(szFileName, FileMode.Create)
            Catch ex As Exception
                objRet.m_eStatus = cGetFileResult.eStatus.eError
                objRet.m_szError = ex.Message
                objFilePos = Nothing
            End Try

            If (objFilePos Is Nothing) = False Then
                Dim arrData(4095) As Byte
                Dim lRead As Integer = 1
                While lRead > 0
                    Try
                        lRead = respStream.Read(arrData, 0, arrData.Length)
                    Catch ex As Exception
                        objRet.m_eStatus = cGetFileResult.eStatus.eError
                        objRet.m_szError = ex.Message
                        lRead = -1
                    End Try

                    If (lRead > 0) Then
                        Try
                            objFilePos.Write(arrData, 0, lRead)
                            iBytesGot += lRead
                        Catch ex As Exception
                            Exit While
                        End Try

                        If iNeedBytes > 0 Then ProgressBarValue(objProgressBar, CInt((iBytesGot / iNeedBytes) * 100))

                    End If
                    If iNeedBytes > 0 AndAlso iBytesGot >= iNeedBytes Then Exit While
                End While
                objFilePos.Close()

            End If
            If iNeedBytes > 0 AndAlso iBytesGot <> iNeedBytes Then
                objRet.m_eStatus = cGetFileResult.eStatus.eError
                If objRet.m_szError.Length = 0 Then objRet.m_szError = "Failed To Download File"
            End If
            If (objFilePos Is Nothing = False) Then
                objFilePos.Dispose()
                objFilePos = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the response, ignoring errors, and clears the caller's reference because it is passed
    ''' ByRef.
    ''' </summary>
    Private Sub CloseChannels(ByRef resp As System.Net.HttpWebResponse)
        If (resp Is Nothing) = False Then
            Try
                resp.Close()
            Catch ex As Exception

            End Try
            resp = Nothing
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Outcome of one GetFile call. m_iStatusCode is set only on the direct HTTPS path, from the
    ''' response or from the error response. The two flags mark certificate-trust and authentication
    ''' failures so callers can tell them apart from other errors.
    ''' </summary>
    Public Class cGetFileResult
        Public Enum eStatus
            eOK
            eFileNotFound
            eError
            eFailedToDeleteLocalFile
            eFailedToDownLoadAllBytes
        End Enum
        Public m_eStatus As eStatus
        Public m_szError As String = String.Empty

        Public m_bSSLError As Boolean
        Public m_bAuthError As Boolean
        Public m_iStatusCode As HttpStatusCode

    End Class

    ''' <summary>
    ''' Closes the response, ignoring any error.
    ''' </summary>
    Private Sub CloseRespStream(ByVal objresp As HttpWebResponse)
        If (objresp Is Nothing) = False Then
            Try
                objresp.Close()
            Catch ex As Exception

            End Try
            objresp = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Close and Dispose are guarded separately, so a failure in one does not skip the other.
    ''' </summary>
    Private Sub CloseIOStream(ByVal objresp As System.IO.Stream)
        If (objresp Is Nothing) = False Then
            Try
                objresp.Close()
            Catch ex As Exception

            End Try
            Try
                objresp.Dispose()
            Catch ex As Exception

            End Try
            objresp = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Close and Dispose are guarded separately, so a failure in one does not skip the other.
    ''' </summary>
    Private Shared Sub CloseFileStream(ByVal objresp As System.IO.FileStream)
        If (objresp Is Nothing) = False Then
            Try
                objresp.Close()
            Catch ex As Exception

            End Try
            Try
                objresp.Dispose()
            Catch ex As Exception

            End Try
            objresp = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Empties a folder and leaves it in place. Files are first deleted one by one with
    ''' DeleteFile's retries and counted, then the tree is removed and recreated, with errors in
    ''' that step ignored. The folder must already exist, because listing it happens outside any
    ''' Try. Returns the number of files deleted.
    ''' </summary>
    Private Shared Function DeleteFolder(ByVal folderName As String) As Long
        Dim lTotFiles As Long = 0
        DeleteDirectoryRecursive(folderName, lTotFiles)
        Try
            Directory.Delete(folderName, True)
            Directory.CreateDirectory(folderName)
        Catch ex As Exception

        End Try
        Return (lTotFiles)
    End Function

    ''' <summary>
    ''' Deletes only files, walking depth first through the subfolders; the emptied folders go with
    ''' the Directory.Delete call in DeleteFolder.
    ''' </summary>
    Private Shared Sub DeleteDirectoryRecursive(ByVal sourceDir As String, ByRef lCount As Long)
        'Delete files 
        For Each SourceFile As String In Directory.GetFiles(sourceDir)
            If DeleteFile(SourceFile) = True Then lCount += 1
        Next
        'Delete directories 
        For Each SourceFoldr As String In Directory.GetDirectories(sourceDir)
            DeleteDirectoryRecursive(SourceFoldr, lCount)
        Next
    End Sub

    ''' <summary>
    ''' Moves a file, replacing the destination: up to five rounds of deleting the destination
    ''' (itself retried by DeleteFile) and then moving, 300 ms apart. A missing source fails at
    ''' once. Returns True on success.
    ''' </summary>
    Private Shared Function MoveFileEx(ByVal SourceFileName As String, ByVal DestFileName As String) As Boolean
        Dim bFailed As Boolean = False
        Dim iTry As Integer
        Dim szErr As String = String.Empty
        If File.Exists(SourceFileName) = False Then
            bFailed = True
            szErr = "File: " & SourceFileName & " Does Not Exist For MoveFileEx"
        Else
            For iTry = 1 To 5
                bFailed = Not DeleteFile(DestFileName)
                If (bFailed = False) Then
                    Try
                        File.Move(SourceFileName, DestFileName)
                    Catch ex As Exception
                        bFailed = True
                        szErr = ex.Message
                    End Try
                End If

                If (bFailed) Then
                    Thread.Sleep(300)
                Else
                    Exit For
                End If
            Next
        End If
        Return (Not bFailed)
    End Function

    Private Shared Function MakeLongFromVersion(ByVal szVersion As String) As Long
        Dim szLongFromString As String = String.Empty
        Dim arrBits() As String = Nothing
        Dim lComWithoutDots As Long

        Try
            arrBits = Split(szVersion, ".")
        Catch ex As Exception
            arrBits = Nothing
        End Try

        If arrBits Is Nothing = False Then
            If arrBits.Length = 4 Then
                Try
                    arrBits(0) = arrBits(0).PadLeft(4, "0")
                    arrBits(1) = arrBits(1).PadLeft(4, "0")
                    arrBits(2) = arrBits(2).PadLeft(4, "0")
                    arrBits(3) = arrBits(3).PadLeft(4, "0")

                    szLongFromString = arrBits(0) & arrBits(1) & arrBits(2) & arrBits(3)

                Catch ex As Exception
                    szLongFromString = String.Empty
                End Try
            End If
        End If
        Try
            lComWithoutDots = CLng(szLongFromString)
        Catch ex As Exception
            lComWithoutDots = 0
        End Try
        Return (lComWithoutDots)
    End Function

    ''' <summary>
    ''' True when szNewVersion should replace szCurrentVersion. An empty current or new version
    ''' counts as higher and an identical string does not. Otherwise the numbers from
    ''' MakeLongFromVersion are compared, so any version without four parts compares as 0.
    ''' </summary>
    Public Shared Function IsVersionHigher(ByVal szCurrentVersion As String, ByVal szNewVersion As String) As Boolean

        If szCurrentVersion Is Nothing Then szCurrentVersion = String.Empty

        If szCurrentVersion.Length = 0 Then
            Return (True)
        End If

        If szNewVersion Is Nothing Then szNewVersion = String.Empty
        If szNewVersion.Length = 0 Then Return True


        If (szCurrentVersion = szNewVersion) Then Return (False)

        If (MakeLongFromVersion(szNewVersion) > MakeLongFromVersion(szCurrentVersion)) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' A file that does not exist counts as deleted. Otherwise it makes up to five attempts 300 ms
    ''' apart and returns False if all of them fail.
    ''' </summary>
    Private Shared Function DeleteFile(ByVal szFileName As String) As Boolean
        Dim bRet As Boolean = False
        If File.Exists(szFileName) Then
            Dim iTry As Integer
            For iTry = 1 To 5
                Try
                    File.Delete(szFileName)
                    bRet = True
                Catch ex As Exception
                    bRet = False
                End Try

                If (bRet = False) Then
                    Thread.Sleep(300)
                Else
                    Exit For
                End If
            Next
        Else
            bRet = True
        End If
        Return (bRet)
    End Function

    ''' <summary>
    ''' True when szPath resolves to the folder itself or somewhere below it, compared
    ''' case-insensitively after GetFullPath has resolved any .. segments. The base gets a trailing
    ''' separator, so a sibling such as ProgUpdateFiles2 does not pass as inside ProgUpdateFiles. An
    ''' empty folder means the current directory, and any path error gives False.
    ''' </summary>
    Private Shared Function IsPathInsideFolder(ByVal szFolder As String, ByVal szPath As String) As Boolean
        Try
            Dim szBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(szFolder), ".", szFolder))
            If szBase.EndsWith(Path.DirectorySeparatorChar.ToString()) = False Then szBase &= Path.DirectorySeparatorChar
            Dim szFull As String = Path.GetFullPath(szPath)
            ' The folder written without a trailing separator equals the base once a separator is
            ' added, so it counts as inside.
            If szFull.EndsWith(Path.DirectorySeparatorChar.ToString()) = False AndAlso String.Equals(szFull & Path.DirectorySeparatorChar, szBase, StringComparison.OrdinalIgnoreCase) Then Return True
            Return szFull.StartsWith(szBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region 'Funtions

#Region "New"

    ''' <summary>
    ''' Stores the identity and framework values. Proxy details are built only when proxy settings
    ''' are not ignored, and a Nothing version becomes empty.
    ''' </summary>
    Public Sub New(ByVal bIgnoreProxySettings As Boolean, ByVal szProxyServer As String, ByVal szProxyUser As String, ByVal szProxyPassword As String, ByVal szProxyDomain As String, ByVal iPort As Integer, ByVal szCurrentVer As String, ByVal bUseDefaultCredentials As Boolean, ByVal bByPassOnLocal As Boolean, ByVal bUseBasicAuth As Boolean, ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal objThisEcr As cECRRec, ByVal szAppPath As String, eFrameWork As cECRRec.SoftwareFrameWorkTypes)

        m_szCompanyCode = szCompanyCode
        m_szLocationCode = szLocationCode
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_eFrameWork = eFrameWork

        If bIgnoreProxySettings = False Then
            m_objProxyDetails = New cProxyDetails(szProxyServer, szProxyUser, szProxyPassword, szProxyDomain, iPort, bUseDefaultCredentials, bByPassOnLocal, bUseBasicAuth)
        End If
        If szCurrentVer Is Nothing = False Then
            m_szCurrentVer = szCurrentVer
        Else
            m_szCurrentVer = String.Empty
        End If

    End Sub
#End Region 'New

End Class
