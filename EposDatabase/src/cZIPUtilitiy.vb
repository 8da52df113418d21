Imports System.IO.Compression

''' <summary>
''' Zip archives: one made from a list of files, one extracted into a folder, and the first entry
''' of an archive held in memory (a compressed download). Archives here carry no password: a
''' password asked for is reported as an error rather than ignored.
''' </summary>
Public Class cZIPUtilitiy

    Public Class cExtractArchiveResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        ''' <summary>The full path of each file extracted.</summary>
        Public m_arrFiles As New ArrayList

    End Class

    Public Class cExtractByteArrayResult

        Public m_bError As Boolean
        Public m_szError As String
        ''' <summary>The first entry's bytes.</summary>
        Public m_arrRet() As Byte

    End Class

    ''' <summary>A file to add, and the name it takes in the archive.</summary>
    Public Class cZipAddEntry

        Public ReadOnly m_szFileName As String
        Public ReadOnly m_szEntryName As String

        Public Sub New(ByVal szFileName As String, ByVal szEntryName As String)
            m_szFileName = szFileName
            m_szEntryName = szEntryName
        End Sub

    End Class

    ''' <summary>Writes szZipFile (replacing one there) holding each cZipAddEntry of arrEntries; False on failure.</summary>
    Public Function CreateZIP(ByVal szZipFile As String, ByVal szPassword As String, ByVal arrEntries As ArrayList) As Boolean
        If Not String.IsNullOrEmpty(szPassword) Then Return False
        Try
            If IO.File.Exists(szZipFile) Then IO.File.Delete(szZipFile)
            Using objZip As ZipArchive = ZipFile.Open(szZipFile, ZipArchiveMode.Create)
                For Each objEntry As cZipAddEntry In arrEntries
                    objZip.CreateEntryFromFile(objEntry.m_szFileName, objEntry.m_szEntryName, CompressionLevel.Optimal)
                Next
            End Using
            Return True
        Catch ex As Exception
            cUtilities.DeleteFile(szZipFile)
            Return False
        End Try
    End Function

    ''' <summary>Extracts every file of szZipFile into szFolder, replacing files of the same name.</summary>
    Public Function ExtractArchive(ByVal szZipFile As String, ByVal szFolder As String) As cExtractArchiveResult
        Dim objRet As New cExtractArchiveResult
        Try
            Dim szRoot As String = IO.Path.GetFullPath(szFolder)
            Using objZip As ZipArchive = ZipFile.OpenRead(szZipFile)
                For Each objEntry As ZipArchiveEntry In objZip.Entries
                    If String.IsNullOrEmpty(objEntry.Name) Then Continue For ' a folder
                    Dim szTarget As String = IO.Path.GetFullPath(IO.Path.Combine(szRoot, objEntry.FullName.Replace("\"c, "/"c).TrimStart("/"c)))
                    If Not szTarget.StartsWith(szRoot, StringComparison.Ordinal) Then Throw New IO.IOException("Entry outside folder: " & objEntry.FullName)
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(szTarget))
                    objEntry.ExtractToFile(szTarget, True)
                    objRet.m_arrFiles.Add(szTarget)
                Next
            End Using
        Catch ex As Exception
            objRet.m_bError = True
            objRet.m_szError = ex.Message
        End Try
        Return objRet
    End Function

    ''' <summary>The bytes of the first file in a zip archive held in arrZip.</summary>
    Public Function ExtractByteArray(ByVal arrZip() As Byte) As cExtractByteArrayResult
        Dim objRet As New cExtractByteArrayResult With {.m_szError = String.Empty}
        Try
            Using objZip As New ZipArchive(New IO.MemoryStream(arrZip), ZipArchiveMode.Read)
                Dim objEntry As ZipArchiveEntry = objZip.Entries.FirstOrDefault(Function(e) e.Name.Length > 0)
                If objEntry Is Nothing Then Throw New IO.InvalidDataException("Empty Archive")
                Using objIn As IO.Stream = objEntry.Open, objOut As New IO.MemoryStream
                    objIn.CopyTo(objOut)
                    objRet.m_arrRet = objOut.ToArray
                End Using
            End Using
        Catch ex As Exception
            objRet.m_bError = True
            objRet.m_szError = ex.Message
        End Try
        Return objRet
    End Function

End Class
