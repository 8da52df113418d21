' Fetches a framework installer and runs it silently, all on a separate thread started by Start,
' so the caller is never blocked. If the installer file is already in the application folder, no
' download happens. Otherwise it is first requested from a fixed web address and, if that fails,
' fetched through the update-server path using the stored domain. The install is launched only
' when one of these steps reports success.
Imports System.Threading

Public Class cInstallFrameWork
    Private m_szAppPath As String
    Private m_szCabFilev4 As String
    Private m_szDomain As String
    Private m_szFrameWorkVer4 As String


    Public Sub New(ByVal szAppPath As String, ByVal szCabFilev4 As String, ByVal szDomain As String, ByVal szFrameWorkVer4 As String)
        m_szAppPath = szAppPath
        m_szCabFilev4 = szCabFilev4
        m_szDomain = szDomain
        m_szFrameWorkVer4 = szFrameWorkVer4
    End Sub

    Public Sub Start()
        Dim objThread As New Thread(AddressOf DoWork)
        objThread.Start()
    End Sub

    Private Sub DoWork()
        Dim objCheckUpdates As New cCheckForUpdates(True, "", "", "", "", 0, String.Empty, True, True, True, False)
        Dim objRet As cCheckForUpdates.cGetFileResult
        ' The file is looked for at the app path joined directly with the file name, so the app
        ' path must already end in a separator.
        If System.IO.File.Exists(m_szAppPath & m_szCabFilev4) = False Then
            ' The direct download allows 360 seconds before timing out. Any error code other than
            ' eNoError falls back to cCheckForUpdates.GetFile.
            Dim szURL As String = "https://download.microsoft.com/download/9/5/A/95A9616B-7A37-4AF6-BC36-D6EA96C8DAAE"
            Dim objClient As New EposWebComms.cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString) With {
                    .TimeOutSeconds = 360
            }
            Dim objRet1 As EposWebComms.cWebRequest.cWebRequestResult = objClient.GetFile(szURL, "dotNetFx40_Full_x86_x64.exe", m_szAppPath, Nothing, m_szCabFilev4)
            If objRet1.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                objRet = New cCheckForUpdates.cGetFileResult : objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eOK
            Else
                objRet = objCheckUpdates.GetFile(m_szCabFilev4, "", m_szAppPath, Nothing, String.Empty, String.Empty, Nothing, m_szDomain, 0, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)
            End If
        Else
            objRet = New cCheckForUpdates.cGetFileResult : objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eOK
        End If

        ' Runs the installer with the "/q" argument. If the process cannot start, the error is
        ' asserted and the method returns without waiting.
        If objRet.m_eStatus = cCheckForUpdates.cGetFileResult.eStatus.eOK Then
            Thread.Sleep(100)
            Dim p As New Process
            Dim e As Exception
            Try
                p.StartInfo.FileName = m_szCabFilev4
                p.StartInfo.WorkingDirectory = m_szAppPath
                p.StartInfo.Arguments = "/q"
                p.Start()
            Catch ex As Exception
                e = ex
                cEngineBase.DoAssert(ex)
                p.Dispose()
                Return
            End Try
            Try
                p.WaitForInputIdle()
            Catch ex As Exception
                e = ex
            End Try
            Dim bExit As Boolean = False
            ' Polls HasExited at most 60 times, 10 ms apart, so it waits about 0.6 s at most. A
            ' failed check counts as exited. Disposing the Process object afterwards only releases
            ' the handle.
            For i As Integer = 1 To 60
                Try
                    bExit = p.HasExited
                Catch ex As Exception
                    bExit = True
                End Try
                If bExit = True Then Exit For
                Threading.Thread.Sleep(10)
            Next
            p.Dispose()
        End If
    End Sub
End Class
