' Downloads program updates from a web server and stages or installs them under the application
' folder. A caller first runs GetCommandList, which fetches CurrentVersion.txt, parses it into
' m_arrFilesOnServer and caches three server directory listings. GetFiles then walks that list and
' uses the listings to skip files whose local size already matches. It downloads the rest through
' GetFile and DoGetRequest and raises progress events along the way. CopyProgUpdate afterwards
' moves a staged ProgUpdate.exe into the application folder, and LoadProgupdate launches it; every
' network call goes through DoGetRequest, which applies optional proxy settings and process-wide
' TLS and certificate adjustments on specific failures.
#Region " Imports "

Imports System.Threading
Imports System.Net
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Win32
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Configuration
Imports System.Reflection
Imports EposDatabase

#End Region

''' <summary>
''' Instance state ties the instance methods together: the parsed command list, the cached server
''' listings, the proxy details and the downloaded fonts. One instance should therefore carry a
''' whole update run from GetCommandList through GetFiles and CopyProgUpdate. The Shared helpers
''' need no instance.
''' </summary>
Public Class cCheckForUpdates

    ''' <summary>
    ''' Persists a custom update host in Domain.txt, the file PosUpdatesDomain reads back. szAppPath
    ''' is concatenated directly, so it must end with a path separator. An empty or Nothing domain
    ''' removes the file, after which PosUpdatesDomain returns an empty string. Delete and write
    ''' failures are swallowed, so the caller gets no sign that nothing changed.
    ''' </summary>
    Public Shared Sub UpdatePosUpdatesDomain(ByVal szAppPath As String, ByVal szDomain As String)

        If szDomain Is Nothing Then
            szDomain = String.Empty
        End If

        If szDomain.Length = 0 Then
            If System.IO.File.Exists(szAppPath & "Domain.txt") Then
                Try
                    System.IO.File.Delete(szAppPath & "Domain.txt")
                Catch ex As Exception

                End Try
            End If
        Else
            ' The writer is opened with append False, so any earlier domain is replaced rather
            ' than added to. A failure to open leaves objSw Nothing and skips the write.
            Dim objSw As StreamWriter = Nothing

            Try
                objSw = New StreamWriter(szAppPath & "Domain.txt", False)
            Catch ex As Exception
                objSw = Nothing
            End Try

            If objSw IsNot Nothing Then
                Try
                    objSw.WriteLine(szDomain)
                Catch ex As Exception

                End Try

                ' Close runs even when WriteLine failed, so the file handle is released before a
                ' later call rewrites or deletes the file.
                objSw.Close()
                objSw.Dispose()
                objSw = Nothing

            End If
        End If

    End Sub

    Public Shared Function FileVersionString(ByVal szFile As String) As String
        Dim szVersion As String = "0.0.0.0"

        If FileExists(szFile) Then
            Dim objVersionInfo As System.Diagnostics.FileVersionInfo

            Try
                objVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(szFile)
            Catch ex As Exception
                objVersionInfo = Nothing
            End Try

            If objVersionInfo IsNot Nothing Then
                Try
                    szVersion = objVersionInfo.FileVersion
                Catch ex As Exception

                End Try
            End If
        End If

        Return szVersion

    End Function

    ''' <summary>
    ''' Reads the first line of Domain.txt as written by UpdatePosUpdatesDomain, using the system
    ''' default encoding. It returns an empty string when the file is absent, cannot be opened or
    ''' starts with an empty line. A non-empty line is returned untrimmed.
    ''' </summary>
    Public Shared Function PosUpdatesDomain(ByVal szAppPath As String) As String
        Dim szReturn As String = String.Empty

        If System.IO.File.Exists(szAppPath & "Domain.txt") Then
            Dim objSR As StreamReader = Nothing

            Try
                objSR = New StreamReader(szAppPath & "Domain.txt", System.Text.Encoding.Default)
            Catch ex As Exception
                objSR = Nothing
            End Try

            If objSR IsNot Nothing Then
                Dim szLine As String = String.Empty

                szLine = objSR.ReadLine

                If szLine IsNot Nothing Then
                    If szLine.Length > 0 Then
                        szReturn = szLine
                    End If
                End If

                objSR.Close()
                objSR.Dispose()
                objSR = Nothing
            End If
        End If

        Return szReturn
    End Function

    ''' <summary>
    ''' Reports whether any subkey name under HKLM\Software\Microsoft\.NETFramework contains szVer
    ''' as a substring. An empty szVer is replaced by "2.0.50727", so a subkey named "v2.0.50727"
    ''' matches. The match is case-sensitive and not anchored, so "2.0" would also match that
    ''' subkey. A missing key or a registry access failure gives False instead of an exception.
    ''' </summary>
    Public Shared Function DoesFrameWorkExist(ByVal szVer As String) As Boolean
        Dim objReg As Microsoft.Win32.RegistryKey = Nothing
        Dim bFound As Boolean = False

        If szVer.Length = 0 Then
            szVer = "2.0.50727"
        End If

        Try
            objReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\.NETFramework", False)
        Catch ex As Exception
            objReg = Nothing
        End Try

        If objReg IsNot Nothing Then

            Dim arrSubKeyNames() As String

            Try
                arrSubKeyNames = objReg.GetSubKeyNames()
            Catch ex As Exception
                arrSubKeyNames = Nothing
            End Try

            If arrSubKeyNames IsNot Nothing Then
                For Each szSubKey As String In arrSubKeyNames
                    If szSubKey.IndexOf(szVer) > -1 Then
                        bFound = True
                        Exit For
                    End If
                Next
            End If


            ' The registry handle is released whether or not a match was found.
            objReg.Close()
            objReg = Nothing

        End If

        Return bFound

    End Function

    ''' <summary>
    ''' Maps the framework flavour to the staging folder where downloaded update files land before
    ''' they are applied. NetCore uses netCore\ProgUpdateFiles\ and every other value uses
    ''' ProgUpdateFiles\, both directly under szAppPath, which must end with a separator. The
    ''' trailing backslash lets callers append file names straight away.
    ''' </summary>
    Private Shared Function ProgUpdateFilesPath(ByVal eSoftwareFrameWork As cECRRec.SoftwareFrameWorkTypes, ByVal szAppPath As String) As String
        Dim szFilesPath As String = ""

        Select Case eSoftwareFrameWork

            Case cECRRec.SoftwareFrameWorkTypes.NetCore

                szFilesPath = szAppPath & "netCore\ProgUpdateFiles\"

            Case Else

                szFilesPath = szAppPath & "ProgUpdateFiles\"

        End Select

        Return szFilesPath
    End Function

    ''' <summary>
    ''' Always reports NETFramework, so every ProgUpdateFilesPath call in this class resolves to the
    ''' plain ProgUpdateFiles\ folder.
    ''' </summary>
    Private Shared Function GetFrameWork() As cECRRec.SoftwareFrameWorkTypes

        Return cECRRec.SoftwareFrameWorkTypes.NETFramework

    End Function

    ''' <summary>
    ''' Proxy details are built only when bIgnoreProxySettings is False. Otherwise m_objProxyDetails
    ''' stays Nothing, and DoGetRequest leaves each request's default proxy in place until InitProxy
    ''' is called. A Nothing szCurrentVer is stored as an empty string.
    ''' </summary>
    Public Sub New(ByVal bIgnoreProxySettings As Boolean, ByVal szProxyServer As String, ByVal szProxyUser As String, ByVal szProxyPassword As String, ByVal szProxyDomain As String, ByVal iPort As Integer, ByVal szCurrentVer As String, ByVal bUseDefaultCredentials As Boolean, ByVal bByPassOnLocal As Boolean, ByVal bUseBasicAuth As Boolean, ByVal bIgnoreProgUpdateEXE As Boolean)

        MyBase.New()

        m_bIgnoreProgUpdateEXE = bIgnoreProgUpdateEXE

        If bIgnoreProxySettings = False Then
            m_objProxyDetails = New cProxyDetails(szProxyServer, szProxyUser, szProxyPassword, szProxyDomain, iPort, bUseDefaultCredentials, bByPassOnLocal, bUseBasicAuth)
        End If

        If szCurrentVer IsNot Nothing Then
            m_szCurrentVer = szCurrentVer
        Else
            m_szCurrentVer = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Raised once by GetFiles before its loop, with Max set to the number of command-list entries,
    ''' so a listener can size its progress display.
    ''' </summary>
    Public Event OnProgressStart(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)

    ''' <summary>
    ''' Raised after each successful download and after each skipped entry. Sub-folder entries raise
    ''' it once per file inside the folder, so the number of raises can exceed Max.
    ''' </summary>
    Public Event OnProgressIncrement(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)

    Public Event OnProgressComplete(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)

    ''' <summary>
    ''' Raised with Success and Skipping both False just before a download starts. Skipped entries
    ''' also raise it, with Skipping True.
    ''' </summary>
    Public Event OnGetFile(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)

    ''' <summary>
    ''' Raised when a download ends, with Success giving the outcome. A failed font download is
    ''' still reported with Success True.
    ''' </summary>
    Public Event OnGetFileComplete(ByVal sender As Object, ByVal e As CheckForUpdatesEventArgs)

    ''' <summary>
    ''' Carries readable status text from GetCommandList: either that the command list was read, or
    ''' why it failed.
    ''' </summary>
    Public Event OnCheckUpdateMessage(ByVal sender As Object, ByVal e As CheckForUpdatesMessageEventArgs)

    ''' <summary>
    ''' Uses reflection to reach the internal SettingsSectionInternal singleton of System.Net and
    ''' sets its private useUnsafeHeaderParsing field to True. That relaxes HTTP response header
    ''' validation for every request in the process, not just for this class. GetFile calls it
    ''' before each download when a proxy server is configured. Reflection failures are not caught
    ''' here and propagate to GetFile.
    ''' </summary>
    Private Shared Sub SetAllowUnsafeHeaderParsing20()
        Dim objSettings As New SettingsSection()

        Dim objSettingsType As Type = _
                Assembly.GetAssembly(objSettings.GetType).GetType("System.Net.Configuration.SettingsSectionInternal")

        Dim arrObj As Object() = Nothing

        ' The static Section property is read with a null target and no arguments because it is
        ' Shared and non-public. The object it returns is the live instance whose field is changed
        ' below.
        Dim objSettingsInstance As Object = objSettingsType.InvokeMember( _
                           "Section", _
                      (BindingFlags.Static Or BindingFlags.GetProperty Or _
                       BindingFlags.NonPublic), _
                             Nothing, Nothing, arrObj)

        Dim aFieldInfo As FieldInfo = objSettingsType.GetField("useUnsafeHeaderParsing", _
                  BindingFlags.NonPublic Or BindingFlags.Instance)

        aFieldInfo.SetValue(objSettingsInstance, True)

    End Sub

    ''' <summary>
    ''' True when the last GetFiles run queued at least one font for installation. GetCommandList
    ''' and GetFiles both clear the list, so the value reflects only the most recent run.
    ''' </summary>
    Public ReadOnly Property AnyFontsDownloaded() As Boolean
        Get

            If m_arrGotFonts.Count > 0 Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

#Region " iVoiceFile Definition "

    ''' <summary>
    ''' Platform folder selector for server URLs. GetDomain always picks eWin32, so only the Win32/
    ''' folder is requested.
    ''' </summary>
    Private Enum eSoftwareType As Integer

        eUNKNOWN = 0

        eWin32

        ePocketPC

        eWinCe

        eNetCore

    End Enum

    ''' <summary>
    ''' One entry of CurrentVersion.txt, filled by Decode from a comma-separated line. GetFiles,
    ''' CopyProgUpdate, GetDownLoadFolder and GetCheckFileFolder consume it.
    ''' </summary>
    Public Class cServerFileInfo

        ''' <summary>
        ''' Name on the server. For eSubFolder entries it names a server folder, and a local folder
        ''' under staging, instead of a file.
        ''' </summary>
        Public m_szFileName As String = String.Empty
        Public m_szNetVer As String = String.Empty
        ''' <summary>
        ''' Version threshold. When the running version is at or above it, GetFiles fetches the file
        ''' from a server subfolder named after this value.
        ''' </summary>
        Public m_szApplyAfterVersion As String = String.Empty
        ''' <summary>
        ''' When True, GetFiles downloads the file even if ShouldDownLoad would skip it.
        ''' </summary>
        Public m_bAlwaysDownLoad As Boolean
        ''' <summary>
        ''' When True, the file is requested from the version folder first. On a 404 it is retried
        ''' from the base folder.
        ''' </summary>
        Public m_bInVersionFolder As Boolean
        ''' <summary>
        ''' Decides the local destination folder in GetFiles and GetDownLoadFolder, and the
        ''' comparison folder in GetCheckFileFolder.
        ''' </summary>
        Public m_eFileType As eFileType = eFileType.eUnknown
        Public m_bUseBaseFolderIfNotFound As Boolean


        ''' <summary>
        ''' The members map to the numeric first field of a command line: 0 eUnknown, 1
        ''' ePosLinkAppUpdate, 2 ePosLinkFolderFile, 3 eTablePlanImages, 4 eKeyBoardImages, 5
        ''' ePluImages, 6 eFonts and 7 eSubFolder. Reordering them changes how existing command
        ''' files are read.
        ''' </summary>
        Public Enum eFileType As Integer

            eUnknown

            ePosLinkAppUpdate

            ePosLinkFolderFile

            eTablePlanImages

            eKeyBoardImages

            ePluImages

            eFonts

            eSubFolder


        End Enum

        ''' <summary>
        ''' Optional eighth field, used only by eSubFolder entries, naming where under the staging
        ''' area the folder's files go. "\" means the staging root itself, and an empty value uses
        ''' the entry's own name as the folder.
        ''' </summary>
        Private _CopyToRootPath As String = ""
        Public Property CopyToRootPath() As String
            Get
                Return _CopyToRootPath
            End Get
            Set(ByVal value As String)
                _CopyToRootPath = value
            End Set
        End Property

        ''' <summary>
        ''' Trimmed .NET folder name from the sixth field, or empty. When it is set, GetFiles skips
        ''' the entry unless it equals the framework folder, and puts it in front of the server
        ''' path.
        ''' </summary>
        Public ReadOnly Property DotNetVer() As String
            Get
                If m_szNetVer Is Nothing Then
                    Return String.Empty
                Else
                    If m_szNetVer.Length = 0 Then
                        Return String.Empty
                    Else
                        Return Trim(m_szNetVer)
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Trimmed threshold version from the seventh field, or empty when none was given.
        ''' </summary>
        Public ReadOnly Property ApplyAfterVersion() As String
            Get
                If m_szApplyAfterVersion Is Nothing Then
                    Return String.Empty
                Else
                    If m_szApplyAfterVersion.Length = 0 Then
                        Return String.Empty
                    Else
                        Return Trim(m_szApplyAfterVersion)
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Parses the type field. Nothing, a "//" comment marker, or text CInt cannot convert all
        ''' yield eUnknown, which makes Decode reject the line.
        ''' </summary>
        Private Shared Function FileTypeFromCommand(ByVal szCOmmand As String) As eFileType
            If szCOmmand IsNot Nothing Then
                If szCOmmand.Length > 1 AndAlso Mid(szCOmmand, 1, 2) = "//" Then
                    Return eFileType.eUnknown
                Else
                    Try
                        Return CType(CInt(szCOmmand), eFileType)
                    Catch ex As Exception
                        Return eFileType.eUnknown
                    End Try
                End If
            Else
                Return eFileType.eUnknown
            End If
        End Function

        Public Function Decode(ByVal arrBits() As String) As Boolean
            Dim szBit As String
            Dim iCnt As Integer = 0

            If arrBits IsNot Nothing Then
                For Each szBit In arrBits

                    If szBit IsNot Nothing Then

                        Select Case iCnt

                            Case 0 '// File Type
                                m_eFileType = FileTypeFromCommand(szBit)

                            Case 1
                                m_szFileName = szBit

                            Case 2
                                ' Only the exact text "1" turns a flag on. Values such as "true",
                                ' " 1" or "Y" leave it False.
                                If szBit = "1" Then
                                    m_bAlwaysDownLoad = True
                                Else
                                    m_bAlwaysDownLoad = False
                                End If

                            Case 3
                                If szBit = "1" Then
                                    m_bInVersionFolder = True
                                Else
                                    m_bInVersionFolder = False
                                End If

                            Case 4
                                If szBit = "1" Then
                                    m_bUseBaseFolderIfNotFound = True
                                Else
                                    m_bUseBaseFolderIfNotFound = False
                                End If

                            Case 5
                                m_szNetVer = szBit

                            Case 6
                                m_szApplyAfterVersion = szBit

                            Case 7
                                ' Only this field is trimmed on decode. The file name keeps any
                                ' surrounding spaces.
                                CopyToRootPath = Trim(szBit)


                        End Select
                    End If

                    iCnt = iCnt + 1

                Next
            End If

            If m_eFileType <> eFileType.eUnknown AndAlso m_szFileName.Length <> 0 Then
                Return True
            Else
                Return False
            End If

        End Function

    End Class

    ''' <summary>
    ''' Immutable proxy settings captured by the constructor or InitProxy. SetProxy turns them into
    ''' the WebProxy and credentials that DoGetRequest attaches to each request.
    ''' </summary>
    Private Class cProxyDetails

        Private ReadOnly m_szProxyServer As String
        Private ReadOnly m_szProxyUser As String
        Private ReadOnly m_szProxyPass As String
        Private ReadOnly m_szProxyDomain As String
        Private ReadOnly m_iProxyPort As Integer
        Private ReadOnly m_bUseDefaultCredentials As Boolean
        Private ReadOnly m_bByPassOnLocal As Boolean
        Private ReadOnly m_bUseBasicAuth As Boolean

        Public ReadOnly Property ByPassOnLocal() As Boolean
            Get
                Return m_bByPassOnLocal
            End Get
        End Property

        Public ReadOnly Property UseBasicAuth() As Boolean
            Get
                Return m_bUseBasicAuth
            End Get
        End Property

        Public ReadOnly Property UseDefaultCredentials() As Boolean
            Get
                Return m_bUseDefaultCredentials
            End Get
        End Property

        Public ReadOnly Property ProxyServer() As String
            Get
                If m_szProxyServer Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szProxyServer
                End If
            End Get
        End Property

        Public ReadOnly Property ProxyUser() As String
            Get
                If m_szProxyUser Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szProxyUser
                End If
            End Get
        End Property

        ''' <summary>
        ''' A proxy is used only when a server name was given. GetFile checks this before relaxing
        ''' header parsing.
        ''' </summary>
        Public ReadOnly Property UseProxy() As Boolean
            Get
                If ProxyServer.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property ProxyPass() As String
            Get
                If m_szProxyPass Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szProxyPass
                End If
            End Get
        End Property

        Public ReadOnly Property ProxyDomain() As String
            Get
                If m_szProxyDomain Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szProxyDomain
                End If
            End Get
        End Property

        ''' <summary>
        ''' Never below 1: a zero or negative configured port becomes 80. SetProxy therefore always
        ''' appends a port to an http address and always uses the host-and-port constructor.
        ''' </summary>
        Public ReadOnly Property ProxyPort() As Integer
            Get
                If m_iProxyPort < 1 Then
                    Return 80
                Else
                    Return m_iProxyPort
                End If
            End Get
        End Property

        ''' <summary>
        ''' Produces the proxy and credentials through ByRef parameters. With no server, objWebProxy
        ''' is set to Nothing, and credentials for the request itself are created only when both
        ''' user and password are present. With a server, a proxy is built and given Basic
        ''' credentials, plain credentials or the default-credentials flag. Any exception during
        ''' that build leaves objWebProxy Nothing, so requests then run without this proxy.
        ''' </summary>
        Public Sub SetProxy(ByRef objWebProxy As System.Net.WebProxy, ByRef objCreds As System.Net.NetworkCredential)
            Dim proxyObject As WebProxy = Nothing

            If Me.ProxyServer.Length = 0 Then
                objWebProxy = Nothing
                If Me.ProxyUser.Length > 0 AndAlso Me.ProxyPass.Length > 0 Then

                    Try
                        objCreds = New System.Net.NetworkCredential(Me.ProxyUser, Me.ProxyPass, Me.ProxyDomain)
                    Catch ex As Exception
                        '// Bad Credentials
                    End Try

                End If

            Else

                Dim uriProxy As System.Uri = Nothing

                Try

                    If Me.ProxyServer.ToLower.StartsWith("http") Then

                        Dim szProxyFullName As String = String.Empty

                        If ProxyPort > 0 Then
                            szProxyFullName = Me.ProxyServer & ":" & CType(Me.ProxyPort, String)
                        Else
                            szProxyFullName = Me.ProxyServer
                        End If

                        uriProxy = New Uri(szProxyFullName)

                        proxyObject = New WebProxy(uriProxy)

                    Else

                        If Me.ProxyPort > 0 Then
                            proxyObject = New WebProxy(Me.ProxyServer, Me.ProxyPort)
                        Else
                            proxyObject = New WebProxy(Me.ProxyServer)
                        End If

                    End If

                    If proxyObject IsNot Nothing Then

                        ' Here credentials are set when either the user or the password is
                        ' present, whereas the no-server branch needs both.
                        If Me.ProxyUser.Length > 0 Or Me.ProxyPass.Length > 0 Then

                            ' Basic authentication is forced by registering the credentials under
                            ' the "Basic" scheme for the proxy address in a CredentialCache. If
                            ' the NetworkCredential cannot be created, the cache stays empty but
                            ' is still assigned.
                            If Me.UseBasicAuth Then

                                Dim objCredsCache As New System.Net.CredentialCache
                                Dim objBasicCreds As System.Net.NetworkCredential = Nothing
                                Try
                                    objBasicCreds = New System.Net.NetworkCredential(Me.ProxyUser, Me.ProxyPass, Me.ProxyDomain)
                                Catch ex As Exception

                                End Try

                                If objBasicCreds IsNot Nothing Then
                                    objCredsCache.Add(proxyObject.Address, "Basic", objBasicCreds)
                                End If
                                proxyObject.Credentials = objCredsCache

                            Else

                                Dim objProxyCreds As New System.Net.NetworkCredential
                                objProxyCreds.UserName = Me.ProxyUser
                                objProxyCreds.Password = Me.ProxyPass
                                objProxyCreds.Domain = Me.ProxyDomain
                                proxyObject.Credentials = objProxyCreds

                            End If

                        Else
                            ' Without explicit credentials, the proxy uses the logged-on user's
                            ' credentials only when that option was set.
                            proxyObject.UseDefaultCredentials = Me.UseDefaultCredentials
                        End If

                        proxyObject.BypassProxyOnLocal = Me.ByPassOnLocal

                    End If

                Catch ex As Exception
                    proxyObject = Nothing
                End Try

                objWebProxy = proxyObject

            End If

        End Sub

        ''' <summary>
        ''' Stores the values as given. Nothing strings are turned into empty strings by the
        ''' properties, not here.
        ''' </summary>
        Public Sub New(ByVal szProxyServer As String, ByVal szProxyUser As String, ByVal szProxyPass As String, ByVal szProxyDomain As String, ByVal iProxyPort As Integer, ByVal bUseDefaultCredentials As Boolean, ByVal bByPassOnLocal As Boolean, ByVal bUseBasicAuth As Boolean)
            m_szProxyServer = szProxyServer
            m_szProxyUser = szProxyUser
            m_szProxyPass = szProxyPass
            m_szProxyDomain = szProxyDomain
            m_iProxyPort = iProxyPort
            m_bUseDefaultCredentials = bUseDefaultCredentials
            m_bByPassOnLocal = bByPassOnLocal
            m_bUseBasicAuth = bUseBasicAuth
        End Sub
    End Class

#End Region

    Private ReadOnly m_szVersionOnServer As String = String.Empty
    Private ReadOnly m_szLastWriteTimeOnServer As String = String.Empty
    ''' <summary>
    ''' Command-list entries parsed by InitCurrentVersionFile. GetFiles iterates them, and
    ''' CopyProgUpdate removes the ProgUpdate.exe entry once it is handled.
    ''' </summary>
    Private ReadOnly m_arrFilesOnServer As New ArrayList
    Private m_objProxyDetails As cProxyDetails = Nothing
    Private ReadOnly m_bIgnoreProgUpdateEXE As Boolean = False
    Private ReadOnly m_szCurrentVer As String
    ''' <summary>
    ''' Full paths of fonts downloaded by GetFiles, later handed to InstallFonts on a background
    ''' thread.
    ''' </summary>
    Private ReadOnly m_arrGotFonts As New ArrayList

    ''' <summary>
    ''' Directory listings cached by GetCommandList for the version folder, the base Win32 folder
    ''' and the framework folder. ShouldDownLoad compares local file sizes against them. They stay
    ''' Nothing until GetCommandList reads the version file successfully.
    ''' </summary>
    Private m_arrServerFilesList As cCheckForUpdates.cGetFilesResult
    Private m_arrBaseFilesList As cCheckForUpdates.cGetFilesResult
    Private m_arrFrameWorkFilesList As cCheckForUpdates.cGetFilesResult

    Public ReadOnly Property ServerFiles() As ArrayList
        Get
            Return m_arrFilesOnServer
        End Get
    End Property

    ''' <summary>
    ''' Payload for the progress and file events. The count constructor feeds OnProgressStart and
    ''' passes 0 for increments and completion, and the file constructor feeds the per-file events.
    ''' </summary>
    Public Class CheckForUpdatesEventArgs : Inherits EventArgs

        Private ReadOnly m_szFile As String = String.Empty
        Private ReadOnly m_bSuccess As Boolean
        Private ReadOnly m_bSkipping As Boolean
        Private ReadOnly m_lMaxFiles As Long

        Public ReadOnly Property File() As String
            Get
                If m_szFile Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szFile
                End If
            End Get
        End Property

        Public ReadOnly Property Success() As Boolean
            Get
                Return m_bSuccess
            End Get
        End Property

        Public ReadOnly Property Skipping() As Boolean
            Get
                Return m_bSkipping
            End Get
        End Property

        Public ReadOnly Property Max() As Long
            Get
                Return m_lMaxFiles
            End Get
        End Property

        Public Sub New(ByVal lMaxFiles As Long)
            MyBase.New()
            Me.m_lMaxFiles = lMaxFiles
        End Sub

        Public Sub New(ByVal szFile As String, ByVal bSuccess As Boolean, ByVal bSkipping As Boolean)
            MyBase.New()
            m_szFile = szFile
            m_bSuccess = bSuccess
            m_bSkipping = bSkipping
        End Sub

    End Class

    Public Class CheckForUpdatesMessageEventArgs : Inherits EventArgs

        Private ReadOnly m_szMessage As String = String.Empty

        Public ReadOnly Property Message() As String
            Get
                If m_szMessage Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szMessage
                End If
            End Get
        End Property

        Public Sub New(ByVal szMessage As String)
            MyBase.New()
            m_szMessage = szMessage
        End Sub

    End Class

    ''' <summary>
    ''' Result of parsing one server directory listing. m_arrFiles stays Nothing when the listing
    ''' had no usable lines, so callers must check it before iterating.
    ''' </summary>
    Public Class cGetFilesResult

        Public Class cServerListFileInfo

            Public m_szFileName As String
            Public m_lSize As Long
            Public m_dtDateTime As DateTime

            Public Sub New()
                MyBase.New()
            End Sub

        End Class

        Public Sub New()
            MyBase.New()
        End Sub

        Public m_bError As Boolean
        Public m_szError As String = String.Empty

        Public m_arrFiles() As cServerListFileInfo

    End Class

    ''' <summary>
    ''' Outcome of one HTTP GET. m_arrData holds the whole response body even when it was also
    ''' written to a file. m_iStatusCode is filled from error responses too, which lets a 404 become
    ''' eFileNotFound.
    ''' </summary>
    Public Class cGetFileResult

        Public Enum eStatus As Integer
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

        Public m_arrData() As Byte
        Public m_iStatusCode As HttpStatusCode

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    ''' <summary>
    ''' Fetches an HTML folder listing from the server and parses it into entries of name, size and
    ''' timestamp. The body is split on "&lt;br&gt;", and each chunk is parsed by set offsets around
    ''' its first colon. Chunks without a colon or a positive size are dropped, as is text after the
    ''' last "&lt;br&gt;". A download failure sets m_bError and copies the error text instead of
    ''' throwing.
    ''' </summary>
    Public Function GetFilesOnServer(ByVal szURL As String, ByVal iTimeOutSecs As Integer, ByVal objProgressBar As ProgressBar) As cCheckForUpdates.cGetFilesResult
        Dim objRet As New cGetFilesResult
        Dim objFileResult As cGetFileResult = DoGetRequest(szURL, iTimeOutSecs, "", objProgressBar)

        If objFileResult.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eOK Then
            Dim szWebPageData As String = ConvertByteArrayToString_UTF8(objFileResult.m_arrData)

            If szWebPageData.Length > 0 Then
                ' Line breaks are removed first so that only "<br>" tags separate entries. An
                ' entry wrapped over several HTML lines becomes one chunk.
                Dim szWeb As String = szWebPageData.Replace(vbLf, "")
                szWeb = szWeb.Replace(vbCr, "")

                Dim iPos As Integer = 0
                While iPos >= 0

                    ' IndexOf is 0-based while Mid is 1-based, so Mid(szWeb, 1, iPos) returns
                    ' exactly the text before the tag.
                    iPos = szWeb.IndexOf("<br>")
                    If iPos > -1 Then

                        Dim szLine As String = Mid(szWeb, 1, iPos)
                        If szLine.Length > 0 Then
                            '~~ "07/02/2009  10:52 AM            14,851,472 pospage.exe"

                            Dim szDate As String
                            Dim szTime As String
                            Dim szFileSize As String
                            Dim szFileName As String = String.Empty
                            Dim iYear As Integer
                            Dim iPos1 As Integer

                            ' The first colon is taken to be the one inside the time. For a chunk
                            ' shaped "MM/DD/YYYY  hh:mm AM   size <A HREF=...", the colon sits at
                            ' index 14. The time is then the nine characters from index 11 ("
                            ' hh:mm AM"), the date is the first eleven characters, and the size
                            ' text starts at index 20, just after "AM".
                            iPos1 = szLine.IndexOf(":")
                            If iPos1 > -1 Then
                                szTime = Mid(szLine, iPos1 - 2, 9)
                                szDate = Mid(szLine, 1, iPos1 - 3)
                                szFileSize = Mid(szLine, iPos1 + 7)
                                ' The size text runs up to the first "<", which opens the anchor.
                                ' Mid with iPos3 - 1 keeps one character less than the text before
                                ' it, which drops the separating space.
                                Dim iPos3 As Integer = szFileSize.IndexOf("<")
                                If iPos3 > -1 Then
                                    szFileSize = Mid(szFileSize, 1, iPos3 - 1)
                                End If

                                szTime = Trim(szTime)
                                szDate = Trim(szDate)
                                szFileSize = Trim(szFileSize)

                                ' "<A HREF=" is matched case-sensitively. Starting at 1-based
                                ' position iPos2 + 10 skips the nine characters of the tag and its
                                ' opening quote. The text is then cut at the closing quote and
                                ' bracket, giving the link target, from which GetFileName keeps
                                ' only the last segment.
                                Dim iPos2 As Integer = szLine.IndexOf("<A HREF=")
                                If iPos2 > -1 Then
                                    szFileName = Mid(szLine, iPos2 + 10)
                                    Dim iPos4 As Integer
                                    iPos4 = szFileName.IndexOf(""">")
                                    If iPos4 > -1 Then
                                        szFileName = Mid(szFileName, 1, iPos4)
                                    End If

                                End If

                                ' An entry is kept only when its size parses to a positive number.
                                ' Size text that StringToLong cannot convert gives 0, and the line
                                ' is dropped.
                                If szTime.Length > 0 AndAlso szWeb.Length > 0 Then
                                    Dim lSize As Long = StringToLong(szFileSize)
                                    If lSize > 0 Then
                                        Dim objFileInfo As New cGetFilesResult.cServerListFileInfo
                                        ' Date and time are combined into one value. A date or
                                        ' time that fails to parse yields the default DateTime,
                                        ' but the entry is still kept, because ShouldDownLoad uses
                                        ' only the size.
                                        Dim dtDate As DateTime = StringToDate_USFormatString(szDate)
                                        iYear = dtDate.Year

                                        objFileInfo.m_dtDateTime = StringToTime(dtDate, szTime)
                                        objFileInfo.m_lSize = lSize
                                        objFileInfo.m_szFileName = GetFileName(szFileName)

                                        Dim iPos5 As Integer

                                        ' The array grows by one slot per entry via ReDim
                                        ' Preserve, starting from Nothing.
                                        If objRet.m_arrFiles Is Nothing Then
                                            iPos5 = 0
                                        Else
                                            iPos5 = objRet.m_arrFiles.Length
                                        End If

                                        ReDim Preserve objRet.m_arrFiles(iPos5)
                                        objRet.m_arrFiles(iPos5) = objFileInfo

                                    End If
                                End If
                            End If
                        End If

                        ' Moves past the four-character "<br>" tag: Mid start iPos + 5 is 0-based
                        ' index iPos + 4. The next IndexOf then finds the following separator.
                        szWeb = Mid(szWeb, iPos + 5)

                    End If

                End While

            End If

        Else
            objRet.m_bError = True
            objRet.m_szError = objFileResult.m_szError
        End If

        Return objRet

    End Function

    ''' <summary>
    ''' Returns the last path segment, so "/files/Win32/App.exe" gives "App.exe". A name containing
    ''' characters Path rejects yields an empty string.
    ''' </summary>
    Private Shared Function GetFileName(ByVal szFileName As String) As String
        Try
            Return System.IO.Path.GetFileName(szFileName)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Converts text with CInt, returning 0 for Nothing, empty or unconvertible text. StringToTime
    ''' uses it for the hour and minute parts.
    ''' </summary>
    Private Shared Function StringToInt(ByVal szTemp As String) As Integer
        Dim lReturn As Integer

        If szTemp IsNot Nothing Then
            If szTemp.Length > 0 Then
                Try
                    lReturn = CInt(szTemp)
                Catch ex As Exception
                    lReturn = 0
                End Try
            Else
                lReturn = 0
            End If
        Else
            lReturn = 0
        End If

        Return lReturn
    End Function

    ''' <summary>
    ''' Builds a DateTime on dtDate's day from either a 12-hour "hh:mm AM/PM" time or a 24-hour
    ''' "hh:mm:ss" time. A trailing AM or PM, in any case, marks the 12-hour form; it is stripped,
    ''' and the rest must split into exactly two parts. The 24-hour form must split into three
    ''' parts. Any other shape, or fields out of range, fall out of the function and return the
    ''' default DateTime value.
    ''' </summary>
    Private Shared Function StringToTime(ByVal dtDate As DateTime, ByVal szTime As String) As DateTime
        '~~ 04-16-11  06:08PM
        '~~   "14:30"
        '~~ "15:03:17"

        Dim arrBits() As String = szTime.Split(CChar(":"))
        Dim szHour As String
        Dim szMin As String
        Dim szSec As String
        Dim szAMPM As String = String.Empty

        If szTime.ToUpper.EndsWith("AM") Then
            szAMPM = "AM"
            szTime = Mid(szTime, 1, szTime.Length - 2)
        End If

        If szTime.ToUpper.EndsWith("PM") Then
            szAMPM = "PM"
            szTime = Mid(szTime, 1, szTime.Length - 2)
        End If

        If szAMPM.Length > 0 Then

            arrBits = szTime.Split(CChar(":"))
            If arrBits.Length = 2 Then

                szHour = arrBits(0)
                szMin = arrBits(1)
                Dim iHour As Integer = StringToInt(szHour)
                Dim iMin As Integer = StringToInt(szMin)

                ' Converts to 24-hour time: "06:08 PM" gives 18:08, "12:30 PM" stays 12:30, and
                ' "12:15 AM" becomes 00:15.
                If szAMPM = "PM" Then
                    If iHour < 12 Then
                        iHour = iHour + 12
                    End If
                ElseIf iHour = 12 Then
                    iHour = 0
                End If

                Try
                    Return New DateTime(dtDate.Year, dtDate.Month, dtDate.Day, iHour, iMin, 0)
                Catch ex As Exception

                End Try

            End If

        Else
            ' arrBits still holds the split made before the AM/PM check, which matches szTime
            ' because this branch runs only when no suffix was stripped. A two-part value such as
            ' "14:30" is rejected here.
            If arrBits.Length = 3 Then

                szHour = arrBits(0)
                szMin = arrBits(1)
                szSec = arrBits(2)

                Try
                    Return New DateTime(dtDate.Year, dtDate.Month, dtDate.Day, CInt(szHour), CInt(szMin), CInt(szSec))
                Catch ex As Exception

                End Try

            End If
        End If

    End Function

    ''' <summary>
    ''' Parses a date whose three fields, separated by "/" or "-", are taken in the order month,
    ''' day, year, and sets the time to midnight. The year text is used as written, so a two-digit
    ''' year becomes that literal year number. Any other shape, or an invalid day or month, returns
    ''' the default DateTime value.
    ''' </summary>
    Private Shared Function StringToDate_USFormatString(ByVal szDate As String) As DateTime
        '~~ 04-16-11  06:08PM

        Dim arrBits() As String = szDate.Split(CChar("/"))
        Dim szDay As String
        Dim szMonth As String
        Dim szYear As String

        If arrBits.Length = 3 Then

            szMonth = arrBits(0)
            szDay = arrBits(1)
            szYear = arrBits(2)

            Try
                Return New DateTime(CInt(szYear), CInt(szMonth), CInt(szDay), 0, 0, 0)
            Catch ex As Exception

            End Try

        Else
            arrBits = szDate.Split(CChar("-"))
            If arrBits.Length = 3 Then

                szMonth = arrBits(0)
                szDay = arrBits(1)
                szYear = arrBits(2)
                Try
                    Return New DateTime(CInt(szYear), CInt(szMonth), CInt(szDay), 0, 0, 0)
                Catch ex As Exception

                End Try
            End If

        End If

    End Function

    ''' <summary>
    ''' Framework folder name used on the server, always "net20". Entries whose .NET field names
    ''' another folder are therefore always skipped by GetFiles.
    ''' </summary>
    Private Shared Function GetFramworkFolder() As String
        Return "net20"

    End Function

    ''' <summary>
    ''' Like StringToInt but using CLng, because file sizes can exceed Integer. Nothing, empty or
    ''' unconvertible text yields 0.
    ''' </summary>
    Private Shared Function StringToLong(ByVal szTemp As String) As Long
        Dim lReturn As Long

        If szTemp IsNot Nothing Then
            If szTemp.Length > 0 Then
                Try
                    lReturn = CLng(szTemp)
                Catch ex As Exception
                    lReturn = 0
                End Try
            Else
                lReturn = 0
            End If
        Else
            lReturn = 0
        End If

        Return lReturn
    End Function

    Public Class cFileInfoResult

        Public m_dtLastWriteTime As DateTime
        Public m_dtCreateTime As DateTime
        Public m_objAge As TimeSpan
        Public m_lSize As Long
        Public m_bFound As Boolean

    End Class

    ''' <summary>
    ''' Collects the size and timestamps of a local file. m_bFound is True whenever the file exists,
    ''' even when FileInfo could not be created; in that case the size stays 0. m_objAge is measured
    ''' from the creation time to now.
    ''' </summary>
    Private Shared Function GetFileInfo(ByVal szFileName As String) As cFileInfoResult
        Dim objFileInfo As IO.FileInfo = Nothing
        Dim objRet As New cFileInfoResult

        If FileExists(szFileName) Then
            objRet.m_bFound = True

            Try
                objFileInfo = New IO.FileInfo(szFileName)
            Catch ex As Exception

            End Try

            If objFileInfo IsNot Nothing Then
                objRet.m_dtLastWriteTime = objFileInfo.LastWriteTime
                objRet.m_dtCreateTime = objFileInfo.CreationTime
                objRet.m_lSize = objFileInfo.Length
                Try
                    objRet.m_objAge = Date.Now - objRet.m_dtCreateTime
                Catch ex As Exception

                End Try
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Decides whether a file listed in the command list needs fetching, comparing sizes only. A
    ''' missing local file is always downloaded. An existing file is skipped when no listing
    ''' contains its name, or when the matching server entry has the same byte count. Names are
    ''' compared case-insensitively, and the version, base and framework listings are searched in
    ''' that order, so a later match overrides an earlier one.
    ''' </summary>
    Private Function ShouldDownLoad(ByVal szCheckFilePath As String, ByVal szFileNAme As String) As Boolean
        Dim bDownLoad As Boolean = True

        Dim objServerFile As cGetFilesResult.cServerListFileInfo = Nothing

        ' Normalises the folder so the file name can be appended. Callers pass paths both with and
        ' without a trailing separator.
        If szCheckFilePath.EndsWith("\") = False Then
            szCheckFilePath = szCheckFilePath & "\"
        End If

        Dim objLocalFileInfo As cFileInfoResult = GetFileInfo(szCheckFilePath & szFileNAme)
        If objLocalFileInfo.m_bFound Then

            If Me.m_arrServerFilesList IsNot Nothing AndAlso Me.m_arrServerFilesList.m_arrFiles IsNot Nothing Then
                For Each objFileCheck As cGetFilesResult.cServerListFileInfo In Me.m_arrServerFilesList.m_arrFiles
                    If objFileCheck.m_szFileName.ToLower = szFileNAme.ToLower Then
                        objServerFile = objFileCheck
                        Exit For
                    End If
                Next
            End If

            If Me.m_arrBaseFilesList IsNot Nothing AndAlso Me.m_arrBaseFilesList.m_arrFiles IsNot Nothing Then
                For Each objFileCheck As cGetFilesResult.cServerListFileInfo In Me.m_arrBaseFilesList.m_arrFiles
                    If objFileCheck.m_szFileName.ToLower = szFileNAme.ToLower Then
                        objServerFile = objFileCheck
                        Exit For
                    End If
                Next
            End If

            If Me.m_arrFilesOnServer IsNot Nothing AndAlso Me.m_arrFrameWorkFilesList.m_arrFiles IsNot Nothing Then
                For Each objFileCheck As cGetFilesResult.cServerListFileInfo In Me.m_arrFrameWorkFilesList.m_arrFiles
                    If objFileCheck.m_szFileName.ToLower = szFileNAme.ToLower Then
                        objServerFile = objFileCheck
                        Exit For
                    End If
                Next
            End If

            ' A file with the same size but different content or date still counts as current,
            ' because timestamps are not compared.
            If objServerFile IsNot Nothing Then

                If objServerFile.m_lSize = objLocalFileInfo.m_lSize Then
                    bDownLoad = False
                End If
            Else
                bDownLoad = False
            End If

        End If

        Return bDownLoad

    End Function


    ''' <summary>
    ''' Downloads every command-list entry that needs it and returns True only when no required
    ''' download failed. The staging folder is created, or emptied if it already exists. For each
    ''' entry it picks a download folder and a comparison folder, then applies the skip rules:
    ''' framework mismatch, ignored ProgUpdate.exe, ShouldDownLoad and path containment. It then
    ''' downloads a single file or every file of a server folder. The first failed non-font file
    ''' ends the loop, and fonts are installed in the background only after an error-free run.
    ''' </summary>
    Public Function GetFiles(ByVal szAppPath As String, ByVal lblText As Label, ByVal bGetFonts As Boolean, ByVal szPosLinkVersion As String, ByVal objProgressBar As ProgressBar, ByVal szDomain As String, ByVal bBeta As Boolean) As Boolean

        Dim bErrors As Boolean = False
        '~~ PosLink\admin\version\progupdate\....
        Dim szProgUpdatePath As String = String.Empty

        Dim szFrameWork As String = GetFramworkFolder()

        szProgUpdatePath = ProgUpdateFilesPath(GetFrameWork(), szAppPath)

        ' Emptying an existing staging folder makes sure CopyProgUpdate sees only files from this
        ' run.
        If Directory.Exists(szProgUpdatePath) = False Then
            Directory.CreateDirectory(szProgUpdatePath)
        Else
            DeleteFolder(szProgUpdatePath)
        End If

        ' Max counts entries, not bytes, so listeners advance once per entry or once per
        ' sub-folder file.
        Dim lFilesOnServer As Long = Me.m_arrFilesOnServer.Count

        RaiseEvent OnProgressStart(Me, New CheckForUpdatesEventArgs(lFilesOnServer))

        Dim objFS As cServerFileInfo

        Dim bGetFile As Boolean = False


        Dim szPosLinkFolderFile As String = String.Empty
        Dim szUseSubFolder As String = String.Empty

        If Directory.Exists(szAppPath & "Images") = False Then
            Directory.CreateDirectory(szAppPath & "Images")
        End If

        If Directory.Exists(szAppPath & "Images\TablePlan") = False Then
            Directory.CreateDirectory(szAppPath & "Images\TablePlan")
        End If

        If Directory.Exists(szAppPath & "Images\Keyboard") = False Then
            Directory.CreateDirectory(szAppPath & "Images\Keyboard")
        End If

        If Directory.Exists(szAppPath & "Images\PluNotes") = False Then
            Directory.CreateDirectory(szAppPath & "Images\PluNotes")
        End If

        Dim szFontsFolder As String = String.Empty
        Dim szSubFolder As String = String.Empty
        ' The fonts folder is the parent of the system directory plus "Fonts"; for example,
        ' C:\Windows\System32 gives C:\Windows\Fonts\.
        szFontsFolder = System.IO.Path.GetDirectoryName(System.Environment.SystemDirectory) & "\Fonts\"
        Me.m_arrGotFonts.Clear()

        For Each objFS In Me.m_arrFilesOnServer
            If objFS IsNot Nothing Then

                bGetFile = True

                ' szSubFolder is where the download is written, and szPosLinkFolderFile is the
                ' folder ShouldDownLoad compares against. App updates and unknown types are staged
                ' in ProgUpdateFiles but compared with the copy already in the application folder,
                ' so an unchanged installed file is not fetched again.
                Select Case objFS.m_eFileType
                    Case cServerFileInfo.eFileType.eFonts
                        szSubFolder = szFontsFolder
                        szPosLinkFolderFile = szFontsFolder
                    Case cServerFileInfo.eFileType.eKeyBoardImages
                        szSubFolder = szAppPath & "Images\Keyboard\"
                        szPosLinkFolderFile = szAppPath & "Images\Keyboard\"
                    Case cServerFileInfo.eFileType.ePluImages
                        szSubFolder = szAppPath & "Images\PluNotes\"
                        szPosLinkFolderFile = szAppPath & "Images\PluNotes\"
                    Case cServerFileInfo.eFileType.ePosLinkAppUpdate
                        szSubFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath)
                        szPosLinkFolderFile = szAppPath
                    Case cServerFileInfo.eFileType.ePosLinkFolderFile
                        szSubFolder = szAppPath
                        szPosLinkFolderFile = szAppPath
                    Case cServerFileInfo.eFileType.eTablePlanImages
                        szSubFolder = szAppPath & "Images\TablePlan\"
                        szPosLinkFolderFile = szAppPath & "Images\TablePlan\"
                    Case cServerFileInfo.eFileType.eUnknown
                        szSubFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath)
                        szPosLinkFolderFile = szAppPath

                    ' A sub-folder entry lands under the staging area. A CopyToRootPath of "\"
                    ' means the staging root, any other value names a folder below it, and an
                    ' empty value uses the entry name. A target that resolves outside the staging
                    ' folder, such as "..\x", is refused by clearing the folder and skipping the
                    ' entry.
                    Case cCheckForUpdates.cServerFileInfo.eFileType.eSubFolder

                        If String.IsNullOrEmpty(objFS.CopyToRootPath) = False Then
                            If objFS.CopyToRootPath = "\" Then
                                szSubFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath)
                            Else
                                szSubFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath) & objFS.CopyToRootPath
                                If IsInsideFolder(ProgUpdateFilesPath(GetFrameWork(), szAppPath), szSubFolder) Then
                                    CreateFolder(szSubFolder)
                                Else
                                    szSubFolder = String.Empty
                                    bGetFile = False
                                End If
                            End If

                        Else
                            szSubFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath) & objFS.m_szFileName
                            If IsInsideFolder(ProgUpdateFilesPath(GetFrameWork(), szAppPath), szSubFolder) Then
                                CreateFolder(szSubFolder)
                            Else
                                szSubFolder = String.Empty
                                bGetFile = False
                            End If
                        End If

                        szPosLinkFolderFile = szAppPath

                End Select


                ' Creation errors are ignored here. A missing folder then shows up later as a
                ' download error, when DoGetRequest cannot create the file.
                If szSubFolder.Length > 0 Then
                    Try
                        If Directory.Exists(szSubFolder) = False Then
                            Directory.CreateDirectory(szSubFolder)
                        End If
                    Catch ex As Exception

                    End Try
                End If

                If objFS.m_bInVersionFolder = False Then
                    szUseSubFolder = String.Empty
                Else
                    If bBeta Then
                        If szPosLinkVersion.Length > 0 Then
                            szUseSubFolder = "Beta/" & szPosLinkVersion
                        Else
                            szUseSubFolder = szPosLinkVersion
                        End If
                    Else
                        szUseSubFolder = szPosLinkVersion
                    End If
                End If

                If bGetFile Then

                    ' An entry tied to another framework folder is skipped; for example, "net40"
                    ' is skipped because this build uses "net20". The comparison ignores case.
                    If objFS.DotNetVer.Length > 0 Then
                        If objFS.DotNetVer.ToLower <> szFrameWork.ToLower Then
                            bGetFile = False
                        End If
                    End If
                End If

                If bGetFile Then
                    If Me.m_bIgnoreProgUpdateEXE AndAlso objFS.m_szFileName.ToLower = "progupdate.exe" Then
                        bGetFile = False
                    End If
                End If

                ' ShouldDownLoad runs only for entries not marked always-download. It runs after
                ' the earlier rules, so it cannot undo a skip they decided.
                If objFS.m_bAlwaysDownLoad = False Then
                    If bGetFile Then
                        bGetFile = ShouldDownLoad(szPosLinkFolderFile, objFS.m_szFileName)
                    End If
                End If

                ' Ensures the file name cannot move the download outside its folder, as a name
                ' such as "..\other.dll" would. Sub-folder entries were already checked when their
                ' folder was chosen.
                If bGetFile AndAlso objFS.m_eFileType <> cCheckForUpdates.cServerFileInfo.eFileType.eSubFolder Then
                    If IsInsideFolder(szSubFolder, szSubFolder & "\" & objFS.m_szFileName) = False Then
                        bGetFile = False
                    End If
                End If

                If bGetFile Then
                    RaiseEvent OnGetFile(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, False, False))

                    Dim szServerFile As String = ""

                    If objFS.ApplyAfterVersion.Length > 0 Then
                        If MakeLongFromVersion(szPosLinkVersion) >= MakeLongFromVersion(objFS.m_szApplyAfterVersion) Then
                            szServerFile = objFS.ApplyAfterVersion & "/"
                        End If
                    End If

                    Dim szServerFileWithSubfolder As String

                    If objFS.DotNetVer.Length > 0 Then
                        szServerFileWithSubfolder = objFS.DotNetVer & "/" & szServerFile & objFS.m_szFileName
                    Else
                        szServerFileWithSubfolder = szServerFile & objFS.m_szFileName
                    End If

                    Dim objDownLoadResult As cCheckForUpdates.cGetFileResult


                    ' A sub-folder entry is expanded by reading the server's listing of that
                    ' folder and downloading each listed file into szSubFolder. The entry name is
                    ' passed as the server subfolder. The type passed is eUnknown, so GetFile
                    ' deletes any existing local copy first.
                    If objFS.m_eFileType = cCheckForUpdates.cServerFileInfo.eFileType.eSubFolder Then
                        Dim szFolderDomain As String = GetDomain(szDomain, szUseSubFolder)
                        Dim objSubFiles As cCheckForUpdates.cGetFilesResult = GetFilesOnServer(szFolderDomain & objFS.m_szFileName, 10, objProgressBar)
                        If objSubFiles.m_bError = False Then

                            If objSubFiles.m_arrFiles IsNot Nothing Then
                            For Each objFile As cCheckForUpdates.cGetFilesResult.cServerListFileInfo In objSubFiles.m_arrFiles

                                Dim bAddFile As Boolean = True

                                ' Each listed file is compared against the matching folder in the
                                ' installed tree: the application path plus CopyToRootPath or the
                                ' entry name. The staging copy is not used for this, since it was
                                ' emptied at the start.
                                If objFS.m_bAlwaysDownLoad = False Then

                                    If bAddFile Then

                                        If Not String.IsNullOrEmpty(objFS.CopyToRootPath) Then
                                            If objFS.CopyToRootPath = "\" Then
                                                bAddFile = Me.ShouldDownLoad(szPosLinkFolderFile, objFile.m_szFileName)
                                            Else
                                                bAddFile = Me.ShouldDownLoad(szPosLinkFolderFile & objFS.CopyToRootPath, objFile.m_szFileName)
                                            End If
                                        Else
                                            bAddFile = Me.ShouldDownLoad(szPosLinkFolderFile & objFS.m_szFileName, objFile.m_szFileName)
                                        End If

                                    End If

                                End If

                                If bAddFile Then
                                    ' Each file keeps its listed name locally. The entry name
                                    ' becomes the server subfolder between the version folder and
                                    ' the file.
                                    objDownLoadResult = GetFile(objFile.m_szFileName, objFS.m_szFileName, szSubFolder, lblText, objFile.m_szFileName, szUseSubFolder, objProgressBar, szDomain, 0, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)

                                    Select Case objDownLoadResult.m_eStatus
                                        Case cCheckForUpdates.cGetFileResult.eStatus.eOK
                                            RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                                            '// Got It
                                            RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, True, False))
                                        Case Else
                                            RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, False, False))
                                            bErrors = True
                                            ' This Exit For leaves only the per-file loop of the
                                            ' sub-folder. bErrors stays set, the outer loop
                                            ' continues with the next entry, and GetFiles still
                                            ' returns False.
                                            Exit For
                                    End Select
                                End If

                            Next
                            End If

                        Else
                            RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, False, False))
                            bErrors = True
                            ' A failed folder listing ends the whole entry loop, unlike a failed
                            ' file inside the folder.
                            Exit For
                        End If


                    Else

                        ' Single files are fetched from the chosen version folder using the
                        ' prefixed server path, but saved under their plain name.
                        objDownLoadResult = GetFile(szServerFileWithSubfolder, "", szSubFolder, lblText, objFS.m_szFileName, szUseSubFolder, objProgressBar, szDomain, 0, objFS.m_eFileType)
                        ' On a 404 from the version folder, an entry flagged as in the version
                        ' folder is retried once from the base Win32 folder. The retry uses its
                        ' plain name, without the .NET and ApplyAfterVersion prefixes.
                        If objDownLoadResult.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eFileNotFound Then

                            If objFS.m_bInVersionFolder Then
                                objDownLoadResult = GetFile(objFS.m_szFileName, "", szSubFolder, lblText, objFS.m_szFileName, String.Empty, objProgressBar, szDomain, 0, objFS.m_eFileType)
                            End If

                        End If

                        Select Case objDownLoadResult.m_eStatus
                            Case cCheckForUpdates.cGetFileResult.eStatus.eOK
                                RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                                '// Got It
                                RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, True, False))
                                If objFS.m_eFileType = cServerFileInfo.eFileType.eFonts Then
                                    '// Need To Call InstallFont
                                    m_arrGotFonts.Add(szFontsFolder & objFS.m_szFileName)
                                End If

                            Case Else
                                ' A failed font is reported as success and does not stop the run,
                                ' whereas a failed non-font file does.
                                If objFS.m_eFileType = cCheckForUpdates.cServerFileInfo.eFileType.eFonts Then
                                    RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                                    RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, True, False))
                                Else
                                    RaiseEvent OnGetFileComplete(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, False, False))
                                    bErrors = True
                                    Exit For
                                End If
                        End Select

                    End If
                Else
                    ' Skipped entries still advance the progress count, so the bar can reach Max.
                    RaiseEvent OnGetFile(Me, New CheckForUpdatesEventArgs(objFS.m_szFileName, False, True))
                    RaiseEvent OnProgressIncrement(Me, New CheckForUpdatesEventArgs(0))
                End If
            End If

        Next

        RaiseEvent OnProgressComplete(Me, New CheckForUpdatesEventArgs(0))

        ' ProgressBarValue with 0 also resets the bar's range and shows it, ready for the next
        ' run.
        ProgressBarValue(objProgressBar, 0)

        ' Fonts are installed on a separate thread so this call returns without waiting. That
        ' thread reads m_arrGotFonts, so the list must not be cleared by another GetCommandList or
        ' GetFiles call while it runs.
        If bErrors = False Then
            If m_arrGotFonts.Count > 0 Then
                Dim objFontThread As System.Threading.Thread
                objFontThread = New System.Threading.Thread(AddressOf InstallFonts)
                objFontThread.Start()
            End If
        End If

        Return Not bErrors

    End Function

    ''' <summary>
    ''' Passes each downloaded font path to cSendMessage.AddFont. Any exception ends the loop
    ''' silently, leaving the remaining fonts unprocessed.
    ''' </summary>
    Private Sub InstallFonts()
        Try
            For Each szFont As String In m_arrGotFonts
                cSendMessage.AddFont(szFont)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Downloads CurrentVersion.txt into szAppPath, preferring the version folder and falling back
    ''' to the base folder on a 404. It then caches the three server listings and parses the file
    ''' into m_arrFilesOnServer. It must run before GetFiles, which relies on both. The returned
    ''' result keeps the version-file download's status unless parsing fails, which turns it into
    ''' eError.
    ''' </summary>
    Public Function GetCommandList(ByVal szAppPath As String, ByVal lbltext As Label, ByVal szPosLinkVersion As String, ByVal szDomain As String, ByVal bBeta As Boolean) As cGetFileResult
        '// Version File
        Me.m_arrGotFonts.Clear()

        Dim objRet As cGetFileResult = GetFile("CurrentVersion.txt", "", szAppPath, Nothing, String.Empty, szPosLinkVersion, Nothing, szDomain, 10, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)

        ' Only a 404 triggers the fallback. Timeouts and other errors go straight to the failure
        ' message.
        If objRet.m_eStatus = cGetFileResult.eStatus.eFileNotFound Then
            objRet = GetFile("CurrentVersion.txt", "", szAppPath, Nothing, String.Empty, String.Empty, Nothing, szDomain, 10, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)
        End If


        If objRet.m_eStatus = cGetFileResult.eStatus.eOK Then
            Dim szFolderDomain As String


            ' The version listing honours bBeta, while the version-file download above does not.
            ' The base and framework listings come from ".../Win32/" and ".../Win32/net20/".
            ' Listing failures are not checked; ShouldDownLoad just finds no entries in them.
            szFolderDomain = GetDomain(szDomain, szPosLinkVersion, bBeta, "")
            m_arrServerFilesList = GetFilesOnServer(szFolderDomain, 10, Nothing)

            szFolderDomain = GetDomain(szDomain, "", False, "")
            m_arrBaseFilesList = GetFilesOnServer(szFolderDomain, 10, Nothing)

            szFolderDomain = GetDomain(szDomain, "", False, GetFramworkFolder())
            m_arrFrameWorkFilesList = GetFilesOnServer(szFolderDomain, 10, Nothing)


            ' A file that downloaded but holds no valid entries is reported as an error.
            If InitCurrentVersionFile(szAppPath) = False Then
                objRet.m_szError = "Failed To Read Command List"
                objRet.m_eStatus = cGetFileResult.eStatus.eError
            Else
                RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Got Command List For Version " & szPosLinkVersion))
            End If

        End If


        If objRet.m_eStatus <> cGetFileResult.eStatus.eOK Then
            '// Error Reading "CurrentVersion.txt"
            RaiseEvent OnCheckUpdateMessage(Me, New CheckForUpdatesMessageEventArgs("Failed To Get Command List" & vbNewLine & objRet.m_szError))
        End If

        Return objRet

    End Function

    ''' <summary>
    ''' Parses szAppPath &amp; "CurrentVersion.txt" line by line. Lines shorter than two characters
    ''' and lines starting with "//" are skipped, and the rest are split on commas and decoded.
    ''' Valid entries are appended to m_arrFilesOnServer without clearing it first, so a second call
    ''' adds duplicates. Returns True when the list holds at least one entry, counting any from
    ''' earlier calls.
    ''' </summary>
    Public Function InitCurrentVersionFile(ByVal szAppPath As String) As Boolean
        '~~ Format Of File

        Dim objFileStream As StreamReader = Nothing

        Try
            objFileStream = New StreamReader(szAppPath & "CurrentVersion.txt")
        Catch ex As Exception
            objFileStream = Nothing
        End Try

        If objFileStream Is Nothing Then
            Return False
        Else
            Dim szLine As String = String.Empty
            While True
                szLine = objFileStream.ReadLine
                If szLine Is Nothing Then
                    Exit While
                End If
                If szLine.Length >= 2 Then

                    If Mid(szLine, 1, 2) <> "//" Then
                        Dim arrBits() As String

                        Try
                            arrBits = Split(szLine, ",")
                        Catch ex As Exception
                            arrBits = Nothing
                        End Try

                        If arrBits IsNot Nothing Then
                            Dim objFS As New cServerFileInfo
                            If objFS.Decode(arrBits) Then
                                Me.m_arrFilesOnServer.Add(objFS)
                            End If
                        End If
                    End If

                End If
            End While

            objFileStream.Close()
            objFileStream.Dispose()
            objFileStream = Nothing

            If Me.m_arrFilesOnServer.Count > 0 Then
                Return True
            Else
                Return False
            End If

        End If

    End Function

    ''' <summary>
    ''' Closes the response and clears the caller's variable through ByRef, ignoring close errors.
    ''' </summary>
    Private Sub CloseChannels(ByRef resp As System.Net.HttpWebResponse)

        If resp IsNot Nothing Then
            Try
                resp.Close()
            Catch ex As Exception

            End Try
            resp = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Copies a response stream in 4096-byte chunks into m_arrData and, when szFileName is set,
    ''' into a newly created file. When iNeedBytes is above zero it stops after that many bytes,
    ''' drives the progress bar as a percentage and marks eError if the total differs. When it is
    ''' zero, it reads until the stream ends. A file that cannot be created is reported, but the
    ''' bytes are still collected in memory.
    ''' </summary>
    Private Sub StreamToFile(ByVal respStream As System.IO.Stream, ByVal iNeedBytes As Integer, ByVal szFileName As String, ByRef objRet As cCheckForUpdates.cGetFileResult, ByVal objProgressBar As ProgressBar)

        Dim lBytesDown As Integer = 0

        If respStream IsNot Nothing Then

            Dim objResponseStream As System.IO.FileStream = Nothing
            Dim lByteCount As Integer = 0


            If szFileName.Length > 0 Then
                Try
                    objResponseStream = New System.IO.FileStream(szFileName, IO.FileMode.Create)
                Catch ex As Exception
                    objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eError
                    objRet.m_szError = ex.Message
                    objResponseStream = Nothing
                End Try
            End If

            lByteCount = 4096
            Dim arrOutPut0(lByteCount - 1) As Byte
            Dim bByte0() As Byte = arrOutPut0

            Dim lNumBytesToRead As Integer = 1
            Do While lNumBytesToRead > 0
                '// Read Some Bytes
                Try
                    lNumBytesToRead = respStream.Read(bByte0, 0, bByte0.Length)
                Catch ex As Exception
                    objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eError
                    objRet.m_szError = ex.Message
                    lNumBytesToRead = -1
                End Try

                If lNumBytesToRead > 0 Then

                    AddToArray(bByte0, objRet.m_arrData, lNumBytesToRead)

                    If objResponseStream IsNot Nothing Then
                        '// Write To File
                        Try
                            objResponseStream.Write(bByte0, 0, lNumBytesToRead)
                            lBytesDown = lBytesDown + lNumBytesToRead
                        Catch ex As Exception
                            Exit Do
                        End Try
                    Else
                        lBytesDown = lBytesDown + lNumBytesToRead
                    End If

                    ' The percentage of bytes read; for example, 2048 of 8192 bytes gives 25.
                    If iNeedBytes > 0 Then
                        ProgressBarValue(objProgressBar, CInt((lBytesDown / iNeedBytes) * 100))
                    End If

                End If

                If iNeedBytes > 0 AndAlso lBytesDown >= iNeedBytes Then
                    Exit Do
                End If
            Loop

            If objResponseStream IsNot Nothing Then
                objResponseStream.Close()
            End If

            If iNeedBytes > 0 AndAlso lBytesDown <> iNeedBytes Then
                objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eError
                If objRet.m_szError.Length = 0 Then
                    objRet.m_szError = "Failed To Download File"
                End If
            End If

            If objResponseStream IsNot Nothing Then
                objResponseStream.Dispose()
                objResponseStream = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Appends the first lBytesToAdd bytes of arrToAdd to arrMain, growing it with ReDim Preserve,
    ''' or creating it when it is Nothing. Adding a 4096-byte chunk to a 10000-byte array gives a
    ''' new upper bound of 10000 + 4096 - 1 = 14095, with the new data starting at index 10000.
    ''' </summary>
    Private Shared Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte, ByVal lBytesToAdd As Integer)
        Dim lBytesInMain As Long

        If arrMain IsNot Nothing Then
            lBytesInMain = arrMain.Length
            ReDim Preserve arrMain(lBytesInMain + lBytesToAdd - 1)
        Else
            ReDim arrMain(lBytesToAdd - 1)
        End If

        Array.Copy(arrToAdd, 0, arrMain, lBytesInMain, lBytesToAdd)

    End Sub

    ''' <summary>
    ''' Performs one HTTP GET with up to five attempts, 500 ms apart, and returns the outcome
    ''' instead of throwing. The loop stops early on success, on a 404 (from the status code or the
    ''' message text), on a missing-resource message and on an authentication error. A closed
    ''' connection triggers cHttpsCerts.HandleTLS, and a trust failure triggers HandleCert, before
    ''' the next attempt. On success the body is read into m_arrData, and also into szSaveToFile
    ''' when that name is non-empty.
    ''' </summary>
    Private Function DoGetRequest(ByVal szFullURL As String, ByVal iTimeOutSecs As Integer, ByVal szSaveToFile As String, ByVal objProgressBar As ProgressBar) As cCheckForUpdates.cGetFileResult

        Dim objRet As New cGetFileResult
        objRet.m_szError = String.Empty
        objRet.m_eStatus = cGetFileResult.eStatus.eOK

        Dim proxyObject As WebProxy = Nothing
        Dim objNetCreds As System.Net.NetworkCredential = Nothing
        Dim objReq As System.Net.HttpWebRequest = Nothing
        Dim objResp As System.Net.HttpWebResponse = Nothing
        Dim iTries As Integer
        Dim lBytesDown As Long = 0
        Dim objStm As System.IO.Stream = Nothing
        Dim lTotalBytes As Long = 0

        ' The proxy and credentials are computed once and reused for every attempt.
        If m_objProxyDetails IsNot Nothing Then
            m_objProxyDetails.SetProxy(proxyObject, objNetCreds)
        End If

        For iTries = 1 To 5

            Try
                objReq = CType(System.Net.HttpWebRequest.Create(szFullURL), System.Net.HttpWebRequest)
                objReq.Headers.Set("Pragma", "no-cache")
                objReq.Method = "GET"
                objReq.KeepAlive = False

                ' A zero or negative timeout leaves the request's default timeout in place.
                If iTimeOutSecs > 0 Then
                    objReq.Timeout = iTimeOutSecs * 1000
                End If

            Catch ex As Exception
                objReq = Nothing

                objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eError
                objRet.m_szError = ex.Message
            End Try

            If objReq IsNot Nothing Then

                If objNetCreds IsNot Nothing Then
                    Try
                        objReq.Credentials = objNetCreds
                    Catch ex As Exception
                        '// Bad Creds
                    End Try
                End If

                If proxyObject IsNot Nothing Then
                    objReq.Proxy = proxyObject
                End If

                Try
                    objResp = CType(objReq.GetResponse, System.Net.HttpWebResponse)
                Catch ex As Exception

                    ' For protocol errors the WebException carries the server's response, and its
                    ' status code is kept. The Using block disposes that response after reading
                    ' it.
                    If TypeOf ex Is System.Net.WebException Then
                        Using respx As System.Net.WebResponse = CType(ex, System.Net.WebException).Response

                            Dim respy As System.Net.HttpWebResponse = Nothing

                            Try
                                respy = CType(respx, HttpWebResponse)
                            Catch ex2 As Exception
                                respy = Nothing
                            End Try

                            If respy IsNot Nothing Then
                                objRet.m_iStatusCode = respy.StatusCode
                            End If

                        End Using
                    End If

                    objRet.m_eStatus = cGetFileResult.eStatus.eError
                    objRet.m_szError = ex.Message
                    objResp = Nothing


                    If objRet.m_iStatusCode = HttpStatusCode.NotFound Then
                        '// File Not Found
                        objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eFileNotFound
                        Exit For
                    Else
                        ' The message text is checked as well, because not every failure path
                        ' yields a response object.
                        If objRet.m_szError.IndexOf("(404) Not Found") > -1 Then
                            objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eFileNotFound
                            Exit For
                        End If
                    End If

                    ' These changes alter process-wide settings and take effect on the remaining
                    ' attempts of this loop.
                    If objRet.m_szError.ToLower.IndexOf("the underlying connection was closed") > -1 Then
                        '// May Need To Uncheck SSLv2
                        cCheckForUpdates.cHttpsCerts.HandleTLS()
                    End If

                    If objRet.m_szError.IndexOf("Could not establish trust relationship for the SSL/TLS secure channel") > -1 Then
                        '// cannot validate certificate path
                        objRet.m_bSSLError = True

                        cCheckForUpdates.cHttpsCerts.HandleCert()

                    End If

                    If objRet.m_szError.IndexOf("An error message cannot be displayed because an optional resource assembly containing it cannot be found") > -1 Then
                        '// It Does Not Exist
                        objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eFileNotFound
                        Exit For
                    End If

                    ' An authentication failure stops retrying at once. It is flagged in
                    ' m_bAuthError so callers can tell it apart from other errors.
                    If objRet.m_szError.ToLower.IndexOf("authentication required") > -1 Then
                        objRet.m_bAuthError = True
                        Exit For
                    End If

                End Try

            End If

            ' A later successful attempt clears the error text and status left by earlier
            ' failures.
            If objResp IsNot Nothing Then
                objRet.m_eStatus = cGetFileResult.eStatus.eOK
                objRet.m_szError = String.Empty
                objRet.m_iStatusCode = objResp.StatusCode
                Exit For
            Else
                ' The pause also runs after the fifth failure, so a request that never connects
                ' costs 2.5 s of sleeping plus up to five timeouts.
                Thread.Sleep(500)
            End If


        Next

        If objResp IsNot Nothing Then
            Try
                objStm = objResp.GetResponseStream()
            Catch ex As Exception
                objStm = Nothing
            End Try

            If objStm IsNot Nothing Then

                Try
                    ' ContentLength is -1 when the server sends no length. That disables both the
                    ' percentage display and the completeness check below.
                    lTotalBytes = objResp.ContentLength
                Catch ex As Exception
                    lTotalBytes = 0
                End Try

                ProgressBarValue(objProgressBar, 0)

                Dim objResponseStream As System.IO.FileStream = Nothing

                ' If the file cannot be created, eError is set but the body is still read into
                ' memory, so the final status stays eError.
                If szSaveToFile.Length > 0 Then
                    Try
                        objResponseStream = New System.IO.FileStream(szSaveToFile, IO.FileMode.Create)
                    Catch ex As Exception
                        objRet.m_eStatus = cGetFileResult.eStatus.eError
                        objRet.m_szError = ex.Message
                        objResponseStream = Nothing
                    End Try
                End If

                Dim lCopyBufferSize As Integer = 4096
                Dim arrOutPut0(lCopyBufferSize - 1) As Byte
                Dim bByte0() As Byte = arrOutPut0

                Dim lNumBytesToRead As Integer = 1
                Do While lNumBytesToRead > 0
                    '// Read Some Bytes
                    Try
                        lNumBytesToRead = objStm.Read(bByte0, 0, bByte0.Length)
                    Catch ex As Exception
                        objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eError
                        objRet.m_szError = ex.Message
                        lNumBytesToRead = -1
                    End Try

                    If lNumBytesToRead > 0 Then

                        AddToArray(bByte0, objRet.m_arrData, lNumBytesToRead)

                        If objResponseStream IsNot Nothing Then
                            '// Write To File
                            Try
                                objResponseStream.Write(bByte0, 0, lNumBytesToRead)
                                lBytesDown = lBytesDown + lNumBytesToRead
                            Catch ex As Exception
                                objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eError
                                objRet.m_szError = ex.Message
                                Exit Do
                            End Try
                        Else
                            lBytesDown = lBytesDown + lNumBytesToRead
                        End If

                        If lTotalBytes > 0 Then
                            ProgressBarValue(objProgressBar, CInt((lBytesDown / lTotalBytes) * 100))
                        End If

                    End If

                    ' With a known length, reading stops as soon as that many bytes have arrived,
                    ' without waiting for the stream to end.
                    If lTotalBytes > 0 AndAlso lBytesDown >= lTotalBytes Then
                        Exit Do
                    End If
                Loop

                CloseIOStream(objStm)
                CloseFileStream(objResponseStream)

                ' A short read, such as 6000 of 8192 bytes, becomes eFailedToDownLoadAllBytes.
                ' GetFile treats that as a failure and deletes the partial file.
                If lTotalBytes > 0 AndAlso lBytesDown <> lTotalBytes Then
                    objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eFailedToDownLoadAllBytes
                    If objRet.m_szError.Length = 0 Then
                        objRet.m_szError = "Failed To Download File"
                    End If
                End If
            End If
        End If

        ' The response is closed on every path, including when no stream was obtained.
        CloseRespStream(objResp)

        Return objRet

    End Function

    ''' <summary>
    ''' Replaces the proxy settings after construction. This enables a proxy even when the
    ''' constructor was told to ignore proxy settings.
    ''' </summary>
    Public Sub InitProxy(ByVal szProxyServer As String, ByVal szProxyUser As String, ByVal szProxyPassword As String, ByVal szProxyDomain As String, ByVal iPort As Integer, ByVal bUseDefaultCredentials As Boolean, ByVal bByPassOnLocal As Boolean, ByVal bUseBasicAuth As Boolean)
        m_objProxyDetails = New cProxyDetails(szProxyServer, szProxyUser, szProxyPassword, szProxyDomain, iPort, bUseDefaultCredentials, bByPassOnLocal, bUseBasicAuth)
    End Sub

    Private Shared Function GetDomain(ByVal szDomain As String, ByVal szPosLinkVersion As String) As String
        If szDomain Is Nothing Then
            szDomain = String.Empty
        End If

        If szDomain.Length = 0 Then
            szDomain = "software-updates.example"
        End If

        Dim szReturn As String = "https://" & szDomain & "/PosLink/"

        ' eSoftware never changes, so only the Win32 case runs.
        Dim eSoftware As eSoftwareType = eSoftwareType.eWin32
        Dim szVerFolder As String = String.Empty
        If szPosLinkVersion.Length > 0 Then
            szVerFolder = szVerFolder & szPosLinkVersion & "/"
        End If

        Select Case eSoftware

            Case eSoftwareType.ePocketPC
                szVerFolder = szVerFolder & "PocketPc/"
            Case eSoftwareType.eWinCe
                szVerFolder = szVerFolder & "WinCe/"
            Case eSoftwareType.eWin32
                szVerFolder = szVerFolder & "Win32/"
            Case eSoftwareType.eNetCore
                szVerFolder = szVerFolder & "NetCore/"

        End Select

        Return szReturn & szVerFolder

    End Function

    Private Shared Function GetDomain(ByVal szDomain As String, ByVal szPosLinkVersion As String, ByVal bIsBeta As Boolean, ByVal szFramworkVersion As String) As String
        If szDomain Is Nothing Then
            szDomain = String.Empty
        End If

        If szDomain.Length = 0 Then
            szDomain = "software-updates.example"
        End If

        Dim szReturn As String = "https://" & szDomain & "/PosLink/"
        If bIsBeta Then
            szReturn = szReturn & "Beta/"
        End If

        Dim eSoftware As eSoftwareType = eSoftwareType.eWin32
        Dim szVerFolder As String = String.Empty
        If szPosLinkVersion.Length > 0 Then
            szVerFolder = szVerFolder & szPosLinkVersion & "/"
        End If

        Select Case eSoftware

            Case eSoftwareType.ePocketPC
                szVerFolder = szVerFolder & "PocketPc/"
            Case eSoftwareType.eWinCe
                szVerFolder = szVerFolder & "WinCe/"
            Case eSoftwareType.eWin32
                szVerFolder = szVerFolder & "Win32/"
            Case eSoftwareType.eNetCore
                szVerFolder = szVerFolder & "NetCore/"

        End Select

        If szFramworkVersion.Length > 0 AndAlso szFramworkVersion.EndsWith("/") = False Then
            szFramworkVersion = szFramworkVersion & "/"
        End If

        Return szReturn & szVerFolder & szFramworkVersion

    End Function

    ''' <summary>
    ''' Prepares a file IO based on server file name, relative save path, and relative web path.
    ''' </summary>
    ''' <param name="szFileOnServer">The file name being requested.</param>
    ''' <param name="szSubFolderOnServer">The relative path of the file located on the server (Use a forward slash "/" instead of "\" in the path).</param>
    ''' <param name="szLocalPath">The path to the location where the file is to be saved.</param>
    ''' <param name="lblText">Optional. Displays the progress text in the label. Pass Nothing to ignore the field.</param>
    ''' <param name="szToLocalFile">If the file is expected to change the name during writing, enter that name here.</param>
    ''' <param name="szPosLinkVersion">The Version of the software requesting the file. (if any). Version requesting for will be looked in this folder first. Pass EMPTY STRING to ignore the field.</param>
    ''' <returns>Returns the result of the download, with the data of the file requested if successful.</returns>
    Public Function GetFile(ByVal szFileOnServer As String, ByVal szSubFolderOnServer As String, ByVal szLocalPath As String, ByVal lblText As Label, ByVal szToLocalFile As String, ByVal szPosLinkVersion As String, ByVal objProgressBar As ProgressBar, ByVal szDomain As String, ByVal iTimeOutSecs As Integer, ByVal eFileType As cServerFileInfo.eFileType) As cGetFileResult
        ' The target path must resolve inside szLocalPath. An existing non-font file is deleted
        ' first, and a font that already exists is reported as done without contacting the server.
        ' The URL is GetDomain's version folder plus the optional server subfolder plus the file
        ' name, and any failure deletes the partly written file. When lblText is given, the call
        ' pauses 500 ms after success and 2 s after failure so the message can be read.
        Dim objRet As New cGetFileResult
        objRet.m_szError = String.Empty
        objRet.m_eStatus = cGetFileResult.eStatus.eOK

        Dim szFullURL As String = GetDomain(szDomain, szPosLinkVersion)

        ' An empty or Nothing target name saves under the server name, since VB compares Nothing
        ' as equal to an empty string.
        If szToLocalFile = String.Empty Then
            szToLocalFile = szFileOnServer
        End If

        SetLabelText(lblText, "Getting" & vbNewLine & szFileOnServer)

        ' A Nothing path skips the separator check. IsInsideFolder then resolves the name against
        ' the current directory.
        If szLocalPath IsNot Nothing Then
            If Mid(szLocalPath, szLocalPath.Length, 1) <> "\" Then
                szLocalPath = szLocalPath & "\"
            End If
        End If

        ' Stops names such as "..\x.dll", or an absolute path, from writing outside the target
        ' folder.
        If IsInsideFolder(szLocalPath, szLocalPath & szToLocalFile) = False Then
            objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eError
            objRet.m_szError = "Invalid File Name: " & szToLocalFile
            Return objRet
        End If

        ' Deleting first means a failed download never leaves the old copy behind. A locked file
        ' yields eFailedToDeleteLocalFile after DeleteFile's five attempts.
        If eFileType <> cCheckForUpdates.cServerFileInfo.eFileType.eFonts Then
            If DeleteFile(szLocalPath & szToLocalFile) = False Then
                objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eFailedToDeleteLocalFile
                objRet.m_szError = "Cannot Delete File: " & szLocalPath & szToLocalFile
                Return objRet
            End If
        Else
            ' Existing font files are never overwritten: an existing font ends the call with eOK
            ' before any request is made.
            If FileExists(szLocalPath & szToLocalFile) Then
                objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eOK
                objRet.m_szError = ""
                Return objRet
            End If
        End If

        If m_objProxyDetails IsNot Nothing Then
            If m_objProxyDetails.UseProxy Then
                SetAllowUnsafeHeaderParsing20()
            End If
        End If

        If szSubFolderOnServer.Length > 0 AndAlso szSubFolderOnServer.EndsWith("/") = False Then
            szSubFolderOnServer = szSubFolderOnServer & "/"
        End If

        ' The server subfolder gets a trailing "/" first, so "Fonts" and "Fonts/" build the same
        ' URL.
        Dim szNewEXEURI As String = szFullURL & szSubFolderOnServer & szFileOnServer

        objRet = DoGetRequest(szNewEXEURI, iTimeOutSecs, szLocalPath & szToLocalFile, objProgressBar)

        If lblText IsNot Nothing Then

            If objRet.m_eStatus = cGetFileResult.eStatus.eOK Then
                SetLabelText(lblText, "Got" & vbNewLine & szFileOnServer)
                System.Threading.Thread.Sleep(500)
            Else
                SetLabelText(lblText, "Failed To Get" & vbNewLine & szFileOnServer)
                System.Threading.Thread.Sleep(2000)
            End If

        End If

        ' Removes any partial file left by a failed or incomplete download.
        If objRet.m_eStatus <> cGetFileResult.eStatus.eOK Then
            DeleteFile(szLocalPath & szToLocalFile)
        End If

        Return objRet

    End Function

    ''' <summary>
    ''' Close and Dispose are tried separately, so a failing Close still lets Dispose run. The ByRef
    ''' parameter clears the caller's reference.
    ''' </summary>
    Private Shared Sub CloseDataStream(ByRef dataStream As Stream)

        If dataStream IsNot Nothing Then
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
    ''' The same close-then-dispose sequence for a writer, ignoring errors from either call.
    ''' </summary>
    Private Shared Sub CloseStreamwriter(ByVal objresp As StreamWriter)

        If objresp IsNot Nothing Then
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

    Private Shared Sub CloseStreamReader(ByVal objresp As StreamReader)

        If objresp IsNot Nothing Then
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

    Private Shared Sub CloseIOStream(ByVal objresp As System.IO.Stream)

        If objresp IsNot Nothing Then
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

    Private Shared Sub CloseFileStream(ByVal objresp As System.IO.FileStream)

        If objresp IsNot Nothing Then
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

    Private Sub CloseRespStream(ByVal objresp As HttpWebResponse)

        If objresp IsNot Nothing Then
            Try
                objresp.Close()
            Catch ex As Exception

            End Try
            objresp = Nothing
        End If

    End Sub

    ''' <summary>
    ''' A File.Exists wrapper that turns any exception into False.
    ''' </summary>
    Public Shared Function FileExists(ByVal szFile As String) As Boolean
        Try
            Return File.Exists(szFile)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the destination, then copies with overwrite, retrying up to five times 300 ms apart
    ''' so short locks can clear. Returns False without trying when the source is missing.
    ''' </summary>
    Private Shared Function CopyFile(ByVal szFromFile As String, ByVal szToFile As String) As Boolean
        Dim bCopied As Boolean = False

        If File.Exists(szFromFile) Then

            Dim iAttempts As Integer

            For iAttempts = 1 To 5
                bCopied = False
                Call DeleteFile(szToFile)

                Try
                    File.Copy(szFromFile, szToFile, True)
                    bCopied = True
                Catch ex As Exception
                    bCopied = False
                End Try

                If bCopied Then
                    Exit For
                Else
                    System.Threading.Thread.Sleep(300)
                End If

            Next

        End If

        Return bCopied
    End Function

    ''' <summary>
    ''' Deletes the destination, then moves the file, making up to five attempts 300 ms apart. A
    ''' failed delete and a failed move both count as a failed attempt. Returns False at once when
    ''' the source does not exist.
    ''' </summary>
    Private Shared Function MoveFileEx(ByVal SourceFileName As String, ByVal DestFileName As String) As Boolean
        Dim iTries As Integer
        Dim bError As Boolean = False

        If File.Exists(SourceFileName) = False Then
            bError = True
            Dim szErr As String = "File: " & SourceFileName & " Does Not Exist For MoveFileEx"
        Else

            For iTries = 1 To 5

                ' A destination that cannot be deleted skips the move for this attempt and waits
                ' for the next one.
                bError = DeleteFile(DestFileName) = False
                If bError = False Then
                    Try
                        File.Move(SourceFileName, DestFileName)
                    Catch ex As Exception
                        bError = True
                        Dim szErr As String = ex.Message
                    End Try

                End If

                If bError = False Then
                    '// Got It
                    Exit For
                Else
                    System.Threading.Thread.Sleep(300)
                End If
            Next

        End If

        Return bError = False

    End Function

    ''' <summary>
    ''' Empties a folder in two steps. First it deletes every file in the tree using DeleteFile's
    ''' retries and counts them; then it removes the whole tree and recreates the empty folder.
    ''' Errors in the second step are ignored, so the folder may be left partly filled. Returns the
    ''' number of files deleted in the first step.
    ''' </summary>
    Private Shared Function DeleteFolder(ByVal folderName As String) As Long
        Dim lCount As Long = 0
        DeleteDirectoryRecursive(folderName, lCount)

        Try
            IO.Directory.Delete(folderName, True)
            IO.Directory.CreateDirectory(folderName)
        Catch ex As Exception

        End Try

        Return lCount
    End Function

    ''' <summary>
    ''' A depth-first walk that deletes files only. Directories are left for DeleteFolder's
    ''' Directory.Delete call.
    ''' </summary>
    Private Shared Sub DeleteDirectoryRecursive(ByVal sourceDir As String, ByRef lCount As Long)

        For Each File As String In IO.Directory.GetFiles(sourceDir)
            If DeleteFile(File) Then
                lCount += 1
            End If
        Next

        For Each dir As String In IO.Directory.GetDirectories(sourceDir)
            DeleteDirectoryRecursive(dir, lCount)
        Next

    End Sub

    Private Shared Function MakeLongFromVersion(ByVal szVersion As String) As Long
        Dim szConvert As String = String.Empty
        Dim arrVer() As String

        Try
            arrVer = Split(szVersion, ".")
        Catch ex As Exception
            arrVer = Nothing
        End Try

        If arrVer IsNot Nothing AndAlso arrVer.Length = 4 Then

            Try
                arrVer(0) = arrVer(0).PadLeft(4, CChar("0"))
                arrVer(1) = arrVer(1).PadLeft(4, CChar("0"))
                arrVer(2) = arrVer(2).PadLeft(4, CChar("0"))
                arrVer(3) = arrVer(3).PadLeft(4, CChar("0"))

                szConvert = arrVer(0) & arrVer(1) & arrVer(2) & arrVer(3)
            Catch ex As Exception
                szConvert = String.Empty
            End Try
        End If

        Dim lVer As Long
        Try
            lVer = CLng(szConvert)
        Catch ex As Exception
            lVer = 0
        End Try
        Return lVer

    End Function

    ''' <summary>
    ''' Returns True when an update should be taken: when either version is empty, or when the new
    ''' version's number from MakeLongFromVersion is greater. Identical strings give False without
    ''' parsing, and two different strings that both parse to 0 also give False.
    ''' </summary>
    Public Shared Function IsVersionHigher(ByVal szCurrentVersion As String, ByVal szNewVersion As String) As Boolean
        Dim lCurVer As Long
        Dim lNewVer As Long

        If szCurrentVersion Is Nothing Then
            szCurrentVersion = String.Empty
        End If

        If szCurrentVersion.Length = 0 Then
            Return True
        Else
            If szNewVersion Is Nothing Then
                szNewVersion = String.Empty
            End If

            If szNewVersion.Length = 0 Then
                Return True
            Else
                If szCurrentVersion = szNewVersion Then
                    Return False
                Else
                    lCurVer = MakeLongFromVersion(szCurrentVersion)
                    lNewVer = MakeLongFromVersion(szNewVersion)

                    If lNewVer > lCurVer Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Deletes with up to five attempts 300 ms apart, so a locked file can hold the caller for
    ''' about 1.5 s before False is returned. A file that does not exist counts as deleted.
    ''' </summary>
    Private Shared Function DeleteFile(ByVal szFileName As String) As Boolean
        Dim bOK As Boolean = False

        If File.Exists(szFileName) Then
            Dim iAttempts As Integer

            For iAttempts = 1 To 5
                Try
                    File.Delete(szFileName)
                    bOK = True
                Catch ex As Exception
                    bOK = False
                End Try

                If bOK Then
                    Exit For
                Else
                    System.Threading.Thread.Sleep(300)
                End If

            Next

        Else
            bOK = True
        End If

        Return bOK

    End Function

    Private Delegate Sub DelegateProgressBarValue(ByVal objProgressBar As ProgressBar, ByVal iVal As Integer)

    ''' <summary>
    ''' Sets the progress bar from any thread by re-invoking itself on the control's thread when
    ''' needed. A value of 0 also resets the range to 0 through 100 and shows the bar. Callers pass
    ''' percentages, which stay within that range.
    ''' </summary>
    Private Sub ProgressBarValue(ByVal objProgressBar As ProgressBar, ByVal iVal As Integer)
        If objProgressBar IsNot Nothing Then

            If objProgressBar.InvokeRequired Then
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

    Private Delegate Sub DelegateSetLabelText(ByVal objLabel As Label, ByVal szText As String)

    ''' <summary>
    ''' Updates the label from any thread by marshalling through Invoke. Update forces an immediate
    ''' repaint, so the text shows while the calling thread is still busy downloading.
    ''' </summary>
    Private Sub SetLabelText(ByVal objLabel As Label, ByVal szText As String)
        If objLabel IsNot Nothing Then

            If objLabel.InvokeRequired Then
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

    ''' <summary>
    ''' Decodes bytes as UTF-8, and Nothing gives an empty string. The Array parameter must actually
    ''' hold Byte values, or the cast fails.
    ''' </summary>
    Public Shared Function ConvertByteArrayToString_UTF8(ByVal arrBytes As Array) As String

        If arrBytes IsNot Nothing Then
            Dim utf8 As New System.Text.UTF8Encoding
            Return utf8.GetString(CType(arrBytes, Byte()))
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Process-wide adjustments to System.Net security settings, applied by DoGetRequest after
    ''' specific connection failures. The Shared flags make each adjustment happen at most once per
    ''' process.
    ''' </summary>
    Private Class cHttpsCerts

        ''' <summary>
        ''' Set once HandleCert has run, whether or not it installed its own callback.
        ''' </summary>
        Private Shared m_bHandlerAdded As Boolean = False
        Private Shared m_bTLSHandlerAdded As Boolean = False
        ''' <summary>
        ''' The SecurityProtocol value seen when HandleTLS first ran, reported back in cTLSResult.
        ''' </summary>
        Private Shared m_lOriginalProtocols As Long = 0

        ''' <summary>
        ''' Numeric values of the SecurityProtocolType flags, each occupying two adjacent bits.
        ''' HandleTLS reads those bits out of a binary string.
        ''' </summary>
        Public Enum MySecurityProtocolType
            Ssl3 = 48
            Tls = 192 '// TLS 1.0
            Tls11 = 768 '// TLS 1.1
            Tls12 = 3072 '// TLS 1.2
            Tls13 = 12288 '// TLS 1.3
        End Enum

        ''' <summary>
        ''' Writes a non-negative number in base 2, most significant digit first. For example, 3072
        ''' gives "110000000000", and 0 gives "0".
        ''' </summary>
        Private Shared Function ToBinary(ByVal x As Long) As String
            Dim szRet As String = String.Empty

            Do
                If x Mod 2 <> 0 Then
                    szRet = "1" & szRet
                Else
                    szRet = "0" & szRet
                End If
                x \= 2
            Loop While x >= 1

            Return szRet
        End Function

        ''' <summary>
        ''' The current ServicePointManager.SecurityProtocol as a number, or -1 if it cannot be
        ''' read.
        ''' </summary>
        Public Shared Function SecurityProtocol() As Long
            Try
                Return CLng(System.Net.ServicePointManager.SecurityProtocol)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' On its first call per process, records the enabled protocols and, when TLS 1.2 is off,
        ''' adds TLS 1.2 and TLS 1.1 to them. If reading or setting fails, it enables TLS 1.2 alone
        ''' instead. Later calls change nothing and only report m_bAlreadyHandled.
        ''' </summary>
        Public Shared Function HandleTLS() As cTLSResult
            Dim objRet As New cTLSResult With {.m_szError = String.Empty, .m_szBinString = String.Empty}

            If m_bTLSHandlerAdded = False Then
                objRet.m_bChanged = True

                '// 3072 Tls12.
                '// 12288 Tls13.
                '// 768 Tls11
                '// 192 Tls
                '// 48  SSL3

                Try
                    m_lOriginalProtocols = System.Net.ServicePointManager.SecurityProtocol
                    objRet.m_szBinString = ToBinary(m_lOriginalProtocols)
                    ' Padding to 14 digits puts each flag pair at a set position: digits 1–2 are
                    ' TLS 1.3 (12288), 3–4 TLS 1.2 (3072), 5–6 TLS 1.1 (768), 7–8 TLS 1.0 (192)
                    ' and 9–10 SSL3 (48). For 3072 the padded text is "00110000000000", so sz2 is
                    ' "11" and TLS 1.2 counts as on.
                    If objRet.m_szBinString.Length < 14 Then
                        objRet.m_szBinString = objRet.m_szBinString.PadLeft(14, CChar("0"))
                    End If

                    Dim sz3 As String = Mid(objRet.m_szBinString, 1, 2)
                    Dim sz2 As String = Mid(objRet.m_szBinString, 3, 2)
                    Dim sz1 As String = Mid(objRet.m_szBinString, 5, 2)
                    Dim sz0 As String = Mid(objRet.m_szBinString, 7, 2)
                    Dim szS3 As String = Mid(objRet.m_szBinString, 9, 2)

                    If sz1 <> "00" Then
                        objRet.m_bTLS11 = True
                    End If

                    If sz0 <> "00" Then
                        objRet.m_bTLS10 = True
                    End If

                    If szS3 <> "00" Then
                        objRet.m_bSSL3 = True
                    End If

                    ' The original value is OR-ed in, so adding TLS 1.1 and 1.2 keeps whatever was
                    ' already enabled.
                    If sz2 = "00" Then
                        '// Not Turned ON
                        System.Net.ServicePointManager.SecurityProtocol = CType(m_lOriginalProtocols Or MySecurityProtocolType.Tls12 Or MySecurityProtocolType.Tls11, System.Net.SecurityProtocolType)
                    Else
                        '// Already On
                        objRet.m_bTLS12 = True
                    End If

                Catch ex As Exception
                    '// Might Already Be Turned On
                    objRet.m_bError = True
                    objRet.m_szError = ex.Message
                End Try

                If objRet.m_bError Then
                    Try
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Catch ex As Exception

                    End Try
                End If

                ' The flag is set even after an error, so later failures do not repeat the change.
                m_bTLSHandlerAdded = True

                objRet.m_lProtocols = m_lOriginalProtocols
            Else
                objRet.m_bAlreadyHandled = True
            End If

            Return objRet
        End Function

        ''' <summary>
        ''' Removes the certificate callback once HandleCert has run. With no callback, the
        ''' platform's default certificate check applies again.
        ''' </summary>
        Public Shared Sub DontHandleCerts()
            '// Will Be Canceled When Applicaiton Ends

            If m_bHandlerAdded Then
                System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing
                m_bHandlerAdded = False
            End If

        End Sub

        ''' <summary>
        ''' Installs ValidateCertificate only if no other callback is present, so an existing
        ''' handler is kept.
        ''' </summary>
        Public Shared Sub HandleCert()
            '// Will Be Canceled When Applicaiton Ends
            '// Call If Validate Cert Error Received From Http Request As Possible Fix For If Invalid Certs On Computer

            If m_bHandlerAdded = False Then
                If System.Net.ServicePointManager.ServerCertificateValidationCallback Is Nothing Then
                    System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateCertificate
                End If

                m_bHandlerAdded = True
            End If

        End Sub

        ''' <summary>
        ''' The report returned by HandleTLS. It holds the padded binary string, which protocols
        ''' were already on, any error, and whether this call made a change or an earlier call
        ''' already had.
        ''' </summary>
        Public Class cTLSResult

            Public m_szBinString As String = String.Empty

            Public m_bError As Boolean
            Public m_szError As String = String.Empty

            Public m_bTLS12 As Boolean
            Public m_bTLS11 As Boolean
            Public m_bTLS10 As Boolean
            Public m_bSSL3 As Boolean
            Public m_bAlreadyHandled As Boolean
            Public m_lProtocols As Long
            Public m_bChanged As Boolean

        End Class

        ''' <summary>
        ''' Accepts a server certificate only when the platform reports no policy errors. A
        ''' certificate that fails name or chain checks is still rejected.
        ''' </summary>
        Private Shared Function ValidateCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
            Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
        End Function

    End Class

    ''' <summary>
    ''' Tests whether szPath, once resolved, is szBaseFolder itself or lies under it, comparing
    ''' case-insensitively. The base gets a trailing separator so that "C:\App" does not accept
    ''' "C:\AppData\x". Relative parts are resolved first, so "C:\App\..\x.dll" is rejected. An
    ''' empty base means the current directory, and any path error yields False.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal szBaseFolder As String, ByVal szPath As String) As Boolean
        Try
            Dim szBase As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(szBaseFolder), ".", szBaseFolder))
            If szBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) = False Then
                szBase = szBase & System.IO.Path.DirectorySeparatorChar
            End If
            Dim szFull As String = System.IO.Path.GetFullPath(szPath)
            ' Accepts the base folder itself written without its trailing separator, as when a
            ' folder name of "." resolves back to the base.
            If szFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) = False AndAlso (szFull & System.IO.Path.DirectorySeparatorChar).Equals(szBase, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
            Return szFull.StartsWith(szBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the folder already exists or was created. Errors are reported as False
    ''' rather than thrown.
    ''' </summary>
    Public Shared Function CreateFolder(ByVal szFolder As String) As Boolean

        Dim bExist As Boolean = False
        Dim bError As Boolean = False
        Try
            bExist = Directory.Exists(szFolder)
        Catch ex As Exception
            bError = True
        End Try

        If bExist = False Then
            '// Create
            Try
                Directory.CreateDirectory(szFolder)
            Catch ex As Exception
                bError = True
            End Try
        End If

        Return bError = False

    End Function

    ''' <summary>
    ''' The same download-folder mapping that GetFiles uses, for callers outside the download loop.
    ''' A sub-folder target outside the staging folder gives an empty string.
    ''' </summary>
    Public Shared Function GetDownLoadFolder(ByVal szAppPath As String, ByVal objFileInfo As cServerFileInfo) As String
        '// Where To DownLoad To
        Dim szFolder As String = String.Empty
        Dim szFontsFolder As String = String.Empty

        szFontsFolder = System.IO.Path.GetDirectoryName(System.Environment.SystemDirectory) & "\Fonts\"
        Select Case objFileInfo.m_eFileType
            Case cServerFileInfo.eFileType.eFonts
                szFolder = szFontsFolder
            Case cServerFileInfo.eFileType.eKeyBoardImages
                szFolder = szAppPath & "Images\Keyboard\"
            Case cServerFileInfo.eFileType.ePluImages
                szFolder = szAppPath & "Images\PluNotes\"
            Case cServerFileInfo.eFileType.ePosLinkAppUpdate
                szFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath)
            Case cServerFileInfo.eFileType.ePosLinkFolderFile
                szFolder = szAppPath
            Case cCheckForUpdates.cServerFileInfo.eFileType.eSubFolder

                If String.IsNullOrEmpty(objFileInfo.CopyToRootPath) = False Then
                    If objFileInfo.CopyToRootPath = "\" Then
                        szFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath)
                    Else
                        szFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath) & objFileInfo.CopyToRootPath
                        If IsInsideFolder(ProgUpdateFilesPath(GetFrameWork(), szAppPath), szFolder) Then
                            CreateFolder(szFolder)
                        Else
                            szFolder = String.Empty
                        End If
                    End If

                Else
                    szFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath) & objFileInfo.m_szFileName
                    If IsInsideFolder(ProgUpdateFilesPath(GetFrameWork(), szAppPath), szFolder) Then
                        CreateFolder(szFolder)
                    Else
                        szFolder = String.Empty
                    End If
                End If

            Case cServerFileInfo.eFileType.eTablePlanImages
                szFolder = szAppPath & "Images\TablePlan\"
            Case cServerFileInfo.eFileType.eUnknown
                szFolder = ProgUpdateFilesPath(GetFrameWork(), szAppPath)
        End Select

        Return szFolder

    End Function


    ''' <summary>
    ''' The folder in the installed tree that a file of the given type is compared against, matching
    ''' the szPosLinkFolderFile choices in GetFiles. eSubFolder has no case here and gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetCheckFileFolder(ByVal szAppPath As String, ByVal objFileInfo As cServerFileInfo) As String
        '// Where To DownLoad To
        Dim szFolder As String = String.Empty
        Dim szFontsFolder As String = String.Empty

        szFontsFolder = System.IO.Path.GetDirectoryName(System.Environment.SystemDirectory) & "\Fonts\"
        Select Case objFileInfo.m_eFileType
            Case cServerFileInfo.eFileType.eFonts
                szFolder = szFontsFolder
            Case cServerFileInfo.eFileType.eKeyBoardImages
                szFolder = szAppPath & "Images\Keyboard\"
            Case cServerFileInfo.eFileType.ePluImages
                szFolder = szAppPath & "Images\PluNotes\"
            Case cServerFileInfo.eFileType.ePosLinkAppUpdate
                szFolder = szAppPath
            Case cServerFileInfo.eFileType.ePosLinkFolderFile
                szFolder = szAppPath
            Case cServerFileInfo.eFileType.eTablePlanImages
                szFolder = szAppPath & "Images\TablePlan\"
            Case cServerFileInfo.eFileType.eUnknown
                szFolder = szAppPath
        End Select

        Return szFolder

    End Function

    ''' <summary>
    ''' Selects the command-line switch LoadProgupdate passes: none, /KV or /CLOCKON.
    ''' </summary>
    Public Enum eNumSoftware

        ePosLink

        eKV

        eClockOnClockOff

    End Enum

    ''' <summary>
    ''' Launches the updater szFileName with switches for the chosen software and an optional
    ''' /WINDOWMODE. It tries Shell first and, if that throws, Process.Start. With bQuitServer it
    ''' first asks the server application to quit and waits for its window to close. szError is
    ''' cleared on success and holds the reason on failure, matching the Boolean result.
    ''' </summary>
    Public Shared Function LoadProgupdate(ByVal szAppPath As String, ByVal bQuitServer As Boolean, ByVal eSoftware As eNumSoftware, ByRef szError As String, ByVal szFileName As String, ByVal bWindowMode As Boolean) As Boolean '// If szError = String.Empty Then Success

        Dim iTries As Long = 0

        If IO.File.Exists(szFileName) Then

            If bQuitServer Then
                iTries = 0

                ' Sends QUIT_APP every 200 ms while the window is detected. After 21 sends, about
                ' 4 s, it gives up with an error.
                While cSendMessage.WindowOpen(cSendMessage.eApplication.ServerAPP, 2)
                    cSendMessage.SendMessage(cSendMessage.eApplication.ServerAPP, "QUIT_APP")
                    System.Threading.Thread.Sleep(200)
                    iTries = iTries + 1
                    If iTries > 20 Then
                        szError = "Cannot Exit PosLink Server"
                        Return False
                    End If
                End While
            End If

            If IO.File.Exists(szFileName) Then
                Dim szCommandLine As String = String.Empty
                ' For example, eKV with window mode gives " /KV /WINDOWMODE". The leading spaces
                ' let the switches be appended directly to the file name for Shell.
                Select Case eSoftware
                    Case eNumSoftware.ePosLink
                        szCommandLine = String.Empty
                    Case eNumSoftware.eKV
                        szCommandLine = " /KV"
                    Case eNumSoftware.eClockOnClockOff
                        szCommandLine = " /CLOCKON"
                End Select

                If bWindowMode Then
                    szCommandLine = szCommandLine & " /WINDOWMODE"
                End If

                If szError Is Nothing Then
                    szError = String.Empty
                End If

                szError = String.Empty
                Try
                    ' Shell receives the path and switches as one command string, while the
                    ' Process.Start fallback passes them as separate arguments.
                    Call Shell(szFileName & szCommandLine, AppWinStyle.MaximizedFocus)
                Catch ex As Exception
                    szError = ex.Message
                End Try

                If szError.Length > 0 Then
                    '// ProgUpdate.Exe
                    szError = String.Empty
                    Try
                        System.Diagnostics.Process.Start(szFileName, szCommandLine)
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
    ''' Moves the staged ProgUpdate.exe from ProgUpdateFiles into the application folder and returns
    ''' the path of the executable to launch, or an empty string with szError set. Before the move,
    ''' every running process whose name contains "progupdate" is killed so the old executable can
    ''' be replaced. If the normal name stays locked, it tries names such as ProgUpdate-1.exe
    ''' through ProgUpdate-10.exe. When nothing was staged, an existing Progupdate.exe in the
    ''' application folder is returned.
    ''' </summary>
    Public Function CopyProgUpdate(ByVal szAppPath As String, ByRef szError As String) As String
        Dim bError As Boolean = False
        Dim szMoveToFile As String = String.Empty
        Dim objFI As cServerFileInfo
        Dim szFromFile As String
        Dim szProgUpdateDest As String = ProgUpdateFilesPath(GetFrameWork(), szAppPath)
        Dim szNewExeName As String = String.Empty

        For Each objFI In Me.m_arrFilesOnServer

            ' Names are compared case-insensitively by upper-casing them.
            If objFI.m_szFileName.ToUpper = "PROGUPDATE.EXE" Then

                szFromFile = szProgUpdateDest & objFI.m_szFileName

                If System.IO.File.Exists(szFromFile) Then
                    '~~ Has Not Been Copied Yet
                    '~~ Kill Any Copies On Current EXE Folder
                    Dim procRun As System.Diagnostics.Process
                    Dim szName As String = String.Empty

                    ' Each Process object is disposed after the check. A name lookup that throws,
                    ' as for a process that has already exited, is treated as no name.
                    For Each procRun In System.Diagnostics.Process.GetProcesses()
                        Try
                            szName = procRun.ProcessName
                        Catch ex As Exception
                            szName = String.Empty
                        End Try

                        If szName IsNot Nothing Then
                            If szName.Length > 0 Then
                                If szName.ToLower.Contains("progupdate") Then
                                    Try
                                        procRun.Kill()
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        End If

                        procRun.Dispose()

                    Next

                    If MoveFileEx(szFromFile, szAppPath & objFI.m_szFileName) = False Then
                        szError = "(1) Failed To Move File: " & szFromFile
                        bError = True
                    End If

                    ' Each fallback name gets its own MoveFileEx run of up to five attempts. The
                    ' first one that succeeds clears szError.
                    If bError Then
                        Dim k As Integer

                        For k = 1 To 10
                            Dim szFileNameNoEXT As String = System.IO.Path.GetFileNameWithoutExtension(objFI.m_szFileName)
                            szNewExeName = szAppPath & szFileNameNoEXT & "-" & k & ".exe"
                            If MoveFileEx(szFromFile, szNewExeName) = False Then
                                szError = "(" & k & ") Failed To Move File: " & szFromFile
                                bError = True
                            Else
                                szError = String.Empty
                                bError = False
                                Exit For
                            End If
                        Next

                    End If

                End If

                ' The entry can be removed inside For Each only because Exit For follows at once;
                ' continuing the loop after changing the ArrayList would throw. Removing it keeps
                ' the entry out of any later walk of the list.
                Me.m_arrFilesOnServer.Remove(objFI)
                Exit For

            End If

        Next

        If bError = False Then

            ' The renamed path is used when a fallback name was needed. The file must still exist
            ' for any path to be returned.
            If szNewExeName.Length > 0 Then
                szMoveToFile = szNewExeName
            Else
                szMoveToFile = szAppPath & "Progupdate.exe"
            End If

            If System.IO.File.Exists(szMoveToFile) Then
                Return szMoveToFile
            Else
                Return String.Empty
            End If
        Else
            Return String.Empty
        End If

    End Function

End Class
