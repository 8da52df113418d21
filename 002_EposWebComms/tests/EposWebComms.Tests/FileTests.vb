''' <summary>
''' GetFile, GetFiles and GetImage.
''' </summary>
Public Class FileTests

    <Fact>
    Public Sub GetFile_ReplacesTheLocalCopy_AndLeavesNoFileWhenTheDownloadFails()
        ' Only /files/menu.txt gets the two-line menu. Every other path gets a 404 HTML page, and
        ' the failing download looks for that page's body text in m_szError.
        Using objServer As New LocalServer(
            Sub(c, szBody)
                If c.Request.Url.AbsolutePath = "/files/menu.txt" Then
                    LocalServer.Reply(c, 200, "text/plain", "Soup 3.50" & vbCrLf & "Bread 1.20")
                Else
                    LocalServer.Reply(c, 404, "text/html", "<html><body>No file</body></html>")
                End If
            End Sub)
            Dim szFolder As String = RequestTests.NewAppPath() & "Downloads"
            Directory.CreateDirectory(szFolder)
            ' saved.txt starts out longer than the download, so reading back exactly the new two
            ' lines shows the old copy was replaced with no old bytes left past the new end.
            File.WriteAllText(Path.Combine(szFolder, "saved.txt"), "an older and longer copy of the menu")
            ' gone.txt exists before the failing call, so its absence afterwards shows that a
            ' failed GetFile leaves no local file, not even the old one.
            File.WriteAllText(Path.Combine(szFolder, "gone.txt"), "old")
            Dim objReq As New cWebRequest(szFolder, "1.0")

            ' The last argument names the local file. The base URL has no trailing slash here but
            ' has one in the second call, so both forms must reach the file.
            Dim objRes As cWebRequest.cWebRequestResult = objReq.GetFile(objServer.BaseUrl & "files", "menu.txt", szFolder, Nothing, "saved.txt")
            Assert.Equal(cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError, objRes.m_eErrorCode)
            Assert.Equal("Soup 3.50" & vbCrLf & "Bread 1.20", File.ReadAllText(Path.Combine(szFolder, "saved.txt")))

            ' With an empty local name the test expects the remote name to be used, which is why
            ' gone.txt is the file checked.
            objRes = objReq.GetFile(objServer.BaseUrl & "files/", "gone.txt", szFolder, Nothing, String.Empty)
            Assert.Equal(cWebRequest.cWebRequestResult.eNumErrorCodes.eError, objRes.m_eErrorCode)
            Assert.Contains("No file", objRes.m_szError)
            Assert.False(File.Exists(Path.Combine(szFolder, "gone.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub GetFiles_ReadsNameSizeAndTimeOfEachListedFile()
        ' The two listing layouts differ. /p/ puts <br> before each entry inside a <p>, while the
        ' other puts <br> after each entry inside a <pre> with a parent link and a <dir> row.
        Using objServer As New LocalServer(
            Sub(c, szBody)
                If c.Request.Url.AbsolutePath = "/p/" Then
                    LocalServer.Reply(c, 200, "text/html", "<html><body><p><br>12/1/2023 11:45 AM         1234 <A HREF=""/p/menu.txt"">menu.txt</A>" &
                        "<br> 3/14/2024  9:00 AM           99 <A HREF=""/p/ver.txt"">ver.txt</A></p></body></html>")
                    Return
                End If
                LocalServer.Reply(c, 200, "text/html", "<html><body><pre><A HREF=""/"">[To Parent Directory]</A><br><br>" & vbCrLf &
                    " 3/13/2024  3:04 PM        &lt;dir&gt; <A HREF=""/files/old/"">old</A><br>" & vbCrLf &
                    "12/1/2023 11:45 AM         1234 <A HREF=""/files/menu.txt"">menu.txt</A><br>" &
                    " 3/13/2024 12:04 PM           36 <A HREF=""/files/prices.csv"">prices.csv</A><br>" &
                    " 3/14/2024  9:00 AM           99 <A HREF=""/files/after.txt"">after.txt</A></pre></body></html>")
            End Sub)

            Dim objRes As cWebRequest.cGetFilesResult = New cWebRequest(RequestTests.NewAppPath(), "1.0").GetFiles(objServer.BaseUrl & "files/")

            Assert.False(objRes.m_bError)
            ' Of the rows served, the test expects only menu.txt and prices.csv. The parent link,
            ' the <dir> row and the after.txt row are not among the results.
            Assert.Equal(2, objRes.m_arrFiles.Length)
            Assert.Equal("menu.txt", objRes.m_arrFiles(0).m_szFileName)
            Assert.Equal(1234L, objRes.m_arrFiles(0).m_lSize)
            Assert.Equal(New Date(2023, 12, 1, 11, 45, 0), objRes.m_arrFiles(0).m_dtDateTime)
            Assert.Equal("prices.csv", objRes.m_arrFiles(1).m_szFileName)
            Assert.Equal(36L, objRes.m_arrFiles(1).m_lSize)
            ' 12:04 PM must read as four minutes past noon, not 00:04, and 11:45 AM stays 11:45.
            Assert.Equal(New Date(2024, 3, 13, 12, 4, 0), objRes.m_arrFiles(1).m_dtDateTime)

            objRes = New cWebRequest(RequestTests.NewAppPath(), "1.0").GetFiles(objServer.BaseUrl & "p/")
            Assert.Equal(2, objRes.m_arrFiles.Length)
            Assert.Equal("ver.txt", objRes.m_arrFiles(1).m_szFileName)
            Assert.Equal(99L, objRes.m_arrFiles(1).m_lSize)
        End Using
    End Sub

    <Fact>
    Public Sub GetImage_ReadsTheBitmap_AndReportsAnEmptyBody()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                If c.Request.Url.AbsolutePath = "/logo.png" Then
                    ' A 40 by 20 bitmap with one red pixel at (1,2) is sent as PNG, so the size
                    ' and that pixel show the image was decoded and not just received.
                    Using objBitmap As New Drawing.Bitmap(40, 20), objPng As New MemoryStream
                        objBitmap.SetPixel(1, 2, Drawing.Color.Red)
                        objBitmap.Save(objPng, Drawing.Imaging.ImageFormat.Png)
                        c.Response.ContentType = "image/png"
                        ' No Content-Length is set here; the body ends when LocalServer closes the
                        ' response after the handler returns.
                        c.Response.OutputStream.Write(objPng.ToArray(), 0, CInt(objPng.Length))
                    End Using
                Else
                    LocalServer.Reply(c, 200, "image/png", String.Empty)
                End If
            End Sub)
            Dim objReq As New cWebRequest(RequestTests.NewAppPath(), "1.0")

            Dim objRes As cWebRequest.cGetImageResult = objReq.GetImage(objServer.BaseUrl & "logo.png")
            Assert.False(objRes.m_bError)
            Assert.Equal(New Drawing.Size(40, 20), objRes.m_objImage.Size)
            Assert.Equal(Drawing.Color.Red.ToArgb(), CType(objRes.m_objImage, Drawing.Bitmap).GetPixel(1, 2).ToArgb())

            ' Other paths answer 200 with an empty body. The test expects GetImage to report that
            ' as an error with the text No Data, not as an image.
            objRes = objReq.GetImage(objServer.BaseUrl & "empty.png")
            Assert.True(objRes.m_bError)
            Assert.Equal("No Data", objRes.m_szError)
        End Using
    End Sub

End Class
