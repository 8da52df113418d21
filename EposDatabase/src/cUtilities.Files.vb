Imports System.IO

''' <summary>
''' Files and folders. A failure is reported by the result (False, Nothing, 0 or an empty list)
''' rather than thrown, so the till carries on.
''' </summary>
Partial Public Class cUtilities

    Public Shared Function FileExists(ByVal szFile As String) As Boolean
        Return String.IsNullOrEmpty(szFile) = False AndAlso File.Exists(szFile)
    End Function

    Public Shared Function DirectoryExists(ByVal szFolder As String) As Boolean
        Return String.IsNullOrEmpty(szFolder) = False AndAlso Directory.Exists(szFolder)
    End Function

    ''' <summary>True when the folder exists afterwards.</summary>
    Public Shared Function CreateFolder(ByVal szFolder As String) As Boolean
        Try
            If DirectoryExists(szFolder) = False Then Directory.CreateDirectory(szFolder)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Removes the folder; with bRecursive its files and folders too, else only when empty.</summary>
    Public Shared Function DeleteFolder(ByVal szFolder As String, ByVal bRecursive As Boolean) As Boolean
        Try
            If DirectoryExists(szFolder) Then Directory.Delete(szFolder, bRecursive)
            Return DirectoryExists(szFolder) = False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Ends the folder path with a path separator when it has none.</summary>
    Public Shared Sub CheckForLastSlash(ByRef szFolder As String)
        szFolder = StringtoString(szFolder)
        If szFolder.Length > 0 AndAlso szFolder.EndsWith("\") = False AndAlso szFolder.EndsWith("/") = False Then
            szFolder &= "\"
        End If
    End Sub

    ''' <summary>As DeleteFile, with the reason in szError when the file stays.</summary>
    Public Shared Function DeleteFileEx(ByVal szFile As String, ByRef szError As String) As Boolean
        szError = String.Empty
        Try
            If FileExists(szFile) Then File.Delete(szFile)
            Return True
        Catch ex As Exception
            szError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Copies the file over any file of the destination's name; True when copied.</summary>
    Public Shared Function CopyFile(ByVal szFrom As String, ByVal szTo As String) As Boolean
        Try
            File.Copy(szFrom, szTo, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Moves the file, replacing any file of the destination's name; True when moved.</summary>
    Public Shared Function MoveFileEx(ByVal szFrom As String, ByVal szTo As String) As Boolean
        Try
            If File.Exists(szTo) Then File.Delete(szTo)
            File.Move(szFrom, szTo)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The file's last write time, or Date.MinValue when it is missing.</summary>
    Public Shared Function FileDate(ByVal szFile As String) As Date
        If FileExists(szFile) = False Then Return Date.MinValue
        Return File.GetLastWriteTime(szFile)
    End Function

    Public Shared Function Filesize(ByVal szFile As String) As Long
        If FileExists(szFile) = False Then Return 0
        Return New FileInfo(szFile).Length
    End Function

    Public Shared Function GetDirectoryName(ByVal szPath As String) As String
        Dim iPos As Integer = StringtoString(szPath).LastIndexOfAny(New Char() {"/"c, "\"c})
        If iPos < 0 Then Return String.Empty
        Return szPath.Substring(0, iPos)
    End Function

    ''' <summary>The extension without its dot: "a.Txt" gives "Txt".</summary>
    Public Shared Function GetFileExtension(ByVal szFile As String) As String
        Dim szName As String = GetFileName(szFile)
        Dim iPos As Integer = szName.LastIndexOf("."c)
        If iPos < 0 Then Return String.Empty
        Return szName.Substring(iPos + 1)
    End Function

    Public Shared Function GetFileNameWithoutExt(ByVal szFile As String) As String
        Dim szName As String = GetFileName(szFile)
        Dim iPos As Integer = szName.LastIndexOf("."c)
        If iPos < 0 Then Return szName
        Return szName.Substring(0, iPos)
    End Function

    ''' <summary>The folder the running program sits in, ending with a path separator.</summary>
    Public Shared Function GetAppPath() As String
        Dim szPath As String = AppDomain.CurrentDomain.BaseDirectory
        CheckForLastSlash(szPath)
        Return szPath
    End Function

    Public Shared Function GetRunningAppPath() As String
        Return GetAppPath()
    End Function

    ''' <summary>
    ''' Full paths of the files in the folder that match the pattern, in the order asked for; an
    ''' empty list when the folder is missing.
    ''' </summary>
    Public Shared Function GetFiles(ByVal szFolder As String, Optional ByVal szPattern As String = "*.*", Optional ByVal eOrder As clsCompareFileInfo.eSortOrder = clsCompareFileInfo.eSortOrder.eNone) As ArrayList
        Dim arrRet As New ArrayList
        If DirectoryExists(szFolder) = False Then Return arrRet
        If String.IsNullOrEmpty(szPattern) Then szPattern = "*.*"
        Try
            ' The pattern's name part matches names whatever their case, as on Windows ("*.sql" finds "Daily.SQL").
            Dim iName As Integer = szPattern.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1
            Dim szName As String = szPattern.Substring(iName).ToLowerInvariant()
            If szName = "*.*" Then szName = "*"
            Dim arrInfo As New List(Of FileInfo)
            For Each objInfo As FileInfo In New DirectoryInfo(szFolder).GetFiles(szPattern.Substring(0, iName) & "*")
                If objInfo.Name.ToLowerInvariant() Like szName Then arrInfo.Add(objInfo)
            Next
            Select Case eOrder
                Case clsCompareFileInfo.eSortOrder.AgeOldestToNewest, clsCompareFileInfo.eSortOrder.DateAsc, clsCompareFileInfo.eSortOrder.eDate,
                     clsCompareFileInfo.eSortOrder.eDateAscendingFirst, clsCompareFileInfo.eSortOrder.eLastWriteAsc,
                     clsCompareFileInfo.eSortOrder.eOldestFirst, clsCompareFileInfo.eSortOrder.eTickAsc
                    arrInfo.Sort(Function(a, b) a.LastWriteTime.CompareTo(b.LastWriteTime))
                Case clsCompareFileInfo.eSortOrder.DcreationTime, clsCompareFileInfo.eSortOrder.FileCreationTime
                    arrInfo.Sort(Function(a, b) a.CreationTime.CompareTo(b.CreationTime))
                Case clsCompareFileInfo.eSortOrder.Ascending, clsCompareFileInfo.eSortOrder.eAscending,
                     clsCompareFileInfo.eSortOrder.eNameAsc, clsCompareFileInfo.eSortOrder.eSortName_Asc
                    arrInfo.Sort(Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
            End Select
            For Each objInfo As FileInfo In arrInfo
                arrRet.Add(objInfo.FullName)
            Next
        Catch ex As Exception
        End Try
        Return arrRet
    End Function

    ''' <summary>As GetFiles, as an array of full paths in name order; Nothing when the folder is missing.</summary>
    Public Shared Function GetFilesEx(ByVal szFolder As String, ByVal szPattern As String) As String()
        If DirectoryExists(szFolder) = False Then Return Nothing
        Return CType(GetFiles(szFolder, szPattern, clsCompareFileInfo.eSortOrder.eNameAsc).ToArray(GetType(String)), String())
    End Function

    ''' <summary>Full paths of the folder's sub-folders; an empty list when it is missing.</summary>
    Public Shared Function GetFolders(ByVal szFolder As String) As ArrayList
        Dim arrRet As New ArrayList
        If DirectoryExists(szFolder) Then
            Try
                arrRet.AddRange(Directory.GetDirectories(szFolder))
            Catch ex As Exception
            End Try
        End If
        Return arrRet
    End Function

    Public Shared Function GetDirectories(ByVal szFolder As String, ByVal szPattern As String) As String()
        If DirectoryExists(szFolder) = False Then Return Nothing
        If String.IsNullOrEmpty(szPattern) Then szPattern = "*"
        Try
            Return Directory.GetDirectories(szFolder, szPattern)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the folder's files that match the pattern and were last written more than
    ''' iOlderThanSeconds ago (0: all of them).
    ''' </summary>
    Public Shared Sub DeleteFilesFromFolder(ByVal szFolder As String, Optional ByVal szPattern As String = "*.*", Optional ByVal iOlderThanSeconds As Integer = 0)
        Dim dtBefore As Date = Date.Now.AddSeconds(-iOlderThanSeconds)
        For Each szFile As String In GetFiles(szFolder, szPattern)
            If iOlderThanSeconds <= 0 OrElse File.GetLastWriteTime(szFile) < dtBefore Then DeleteFile(szFile)
        Next
    End Sub

    ''' <summary>Deletes the folder's files that match the pattern and were last written before the day.</summary>
    Public Shared Sub DeleteFilesFromFolderBeforeDate(ByVal szFolder As String, ByVal szPattern As String, ByVal dtDate As Date)
        For Each szFile As String In GetFiles(szFolder, szPattern)
            If File.GetLastWriteTime(szFile) < dtDate.Date Then DeleteFile(szFile)
        Next
    End Sub

    ''' <summary>A new (or emptied) file opened for writing, or Nothing.</summary>
    Public Shared Function CreateFileStream(ByVal szFile As String) As FileStream
        Try
            Return New FileStream(szFile, FileMode.Create, FileAccess.ReadWrite, FileShare.Read)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>An existing file opened for reading, or Nothing.</summary>
    Public Shared Function OpenFileStream(ByVal szFile As String) As FileStream
        Try
            Return New FileStream(szFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Sub CloseFileStream(ByRef objStream As FileStream)
        If objStream IsNot Nothing Then
            Try
                objStream.Close()
            Catch ex As Exception
            End Try
            objStream = Nothing
        End If
    End Sub

    ''' <summary>A reader over the file (UTF-8 unless told), or Nothing when it can't be opened.</summary>
    Public Shared Function OpenFileStreamReader(ByVal szFile As String, Optional ByVal objEncoding As System.Text.Encoding = Nothing) As StreamReader
        Dim objStream As FileStream = OpenFileStream(szFile)
        If objStream Is Nothing Then Return Nothing
        Return New StreamReader(objStream, If(objEncoding, System.Text.Encoding.UTF8), True)
    End Function

    ''' <summary>A writer to the file, creating its folder, or Nothing when it can't be opened.</summary>
    Public Shared Function OpenStreamWriter(ByVal szFile As String, ByVal bAppend As Boolean, ByVal bAutoFlush As Boolean, Optional ByVal objEncoding As System.Text.Encoding = Nothing) As StreamWriter
        Try
            Dim szFolder As String = GetDirectoryName(szFile)
            If szFolder.Length > 0 Then CreateFolder(szFolder)
            Dim objWriter As New StreamWriter(szFile, bAppend, If(objEncoding, New System.Text.UTF8Encoding(False)))
            objWriter.AutoFlush = bAutoFlush
            Return objWriter
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function OpenStreamWriter(ByVal szFile As String, ByVal objEncoding As System.Text.Encoding) As StreamWriter
        Return OpenStreamWriter(szFile, False, False, objEncoding)
    End Function

    Public Shared Sub CloseStreamWriter(ByRef objWriter As StreamWriter)
        If objWriter IsNot Nothing Then
            Try
                objWriter.Close()
            Catch ex As Exception
            End Try
            objWriter = Nothing
        End If
    End Sub

    ''' <summary>Writes the text and a line end; False when the writer is missing or fails.</summary>
    Public Shared Function WriteLine(ByVal objWriter As StreamWriter, ByVal szText As String) As Boolean
        If objWriter Is Nothing Then Return False
        Try
            objWriter.WriteLine(szText)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Writes (or with bAppend adds) the text to the file; with bCreateFolder its folder is made first.</summary>
    Public Shared Function WriteToFile(ByVal szFile As String, ByVal szText As String, ByVal bAppend As Boolean, Optional ByVal bCreateFolder As Boolean = False) As Boolean
        Try
            If bCreateFolder AndAlso GetDirectoryName(szFile).Length > 0 Then CreateFolder(GetDirectoryName(szFile))
            If bAppend Then
                File.AppendAllText(szFile, StringtoString(szText))
            Else
                File.WriteAllText(szFile, StringtoString(szText))
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The file's text, or an empty string when it can't be read; with bShareReadWrite it is read
    ''' even while another writer holds it open.
    ''' </summary>
    Public Shared Function ReadFile(ByVal szFile As String, Optional ByVal bShareReadWrite As Boolean = False) As String
        If FileExists(szFile) = False Then Return String.Empty
        Try
            If bShareReadWrite = False Then Return File.ReadAllText(szFile)
            Using objReader As StreamReader = OpenFileStreamReader(szFile)
                Return objReader.ReadToEnd()
            End Using
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>The file's first line, or an empty string.</summary>
    Public Shared Function ReadFileLine(ByVal szFile As String) As String
        Dim arrLines As ArrayList = ReadFileLines(szFile)
        If arrLines.Count = 0 Then Return String.Empty
        Return CStr(arrLines(0))
    End Function

    ''' <summary>The file's lines; an empty list when it can't be read.</summary>
    Public Shared Function ReadFileLines(ByVal szFile As String) As ArrayList
        Dim arrRet As New ArrayList
        If FileExists(szFile) Then
            Try
                arrRet.AddRange(File.ReadAllLines(szFile))
            Catch ex As Exception
            End Try
        End If
        Return arrRet
    End Function

    Public Shared Function FileToArray(ByVal szFile As String) As ArrayList
        Return ReadFileLines(szFile)
    End Function

    ''' <summary>The file's bytes, or Nothing.</summary>
    Public Shared Function FileToBytes(ByVal szFile As String) As Byte()
        If FileExists(szFile) = False Then Return Nothing
        Try
            Return File.ReadAllBytes(szFile)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Sub ReadBytes(ByRef arrBytes() As Byte, ByVal szFile As String)
        arrBytes = FileToBytes(szFile)
    End Sub

    ''' <summary>The MD5 of the file as lower-case hex, or an empty string when it can't be read.</summary>
    Public Shared Function GetFileCheckSum(ByVal szFile As String) As String
        Dim arrBytes() As Byte = FileToBytes(szFile)
        If arrBytes Is Nothing Then Return String.Empty
        Using objMd5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Return ToHex(objMd5.ComputeHash(arrBytes))
        End Using
    End Function

    Public Shared Function FileChecksum(ByVal szFile As String) As String
        Return GetFileCheckSum(szFile)
    End Function

    ''' <summary>The file version of the assembly, as "major.minor.build.revision".</summary>
    Public Shared Function FileVersionString(ByVal objAssembly As System.Reflection.Assembly) As String
        Return FileVersionString(objAssembly.Location)
    End Function

    ''' <summary>The file version of the program or library at the path, or an empty string.</summary>
    Public Shared Function FileVersionString(ByVal szFile As String) As String
        If FileExists(szFile) = False Then Return String.Empty
        Try
            Dim objInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(szFile)
            Return objInfo.FileMajorPart & "." & objInfo.FileMinorPart & "." & objInfo.FileBuildPart & "." & objInfo.FilePrivatePart
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The mail settings kept in the app folder's MailSettings.xml (the recipient in its To
    ''' element); an empty recipient where the file or the element is missing.
    ''' </summary>
    Public Shared Function ReadSettingsFile(ByVal szAppPath As String) As cMailSettings
        Dim objRet As New cMailSettings
        objRet.m_szTo = String.Empty
        Dim objDoc As New Xml.XmlDocument
        Try
            objDoc.Load(szAppPath & "MailSettings.xml")
            objRet.m_szTo = GetNodeString(objDoc.DocumentElement, "To")
        Catch ex As Exception
        End Try
        Return objRet
    End Function

    ''' <summary>
    ''' Writes the bill to szFileName and reads it back to prove it whole, up to 5 tries; False
    ''' when objTrans is Nothing or no try gave a file that reads back.
    ''' </summary>
    Public Shared Function SerializeWithVerify(ByVal objTrans As cTransaction, ByVal szFileName As String) As Boolean
        If objTrans Is Nothing Then Return False
        For iTry As Integer = 1 To 5
            Dim szError As String = String.Empty
            If objTrans.Serialize(szFileName, szError) >= 1 AndAlso cTransaction.Deserialize(szFileName, False, Nothing) IsNot Nothing Then Return True
        Next
        Return False
    End Function

End Class
