' Sends the mail in a fixed order: check that a mail interface with an SMTP server exists and that
' there is a recipient, zip the file into the temp folder when asked, add the site details to the
' subject and body, then send. Every failure comes back in the result object rather than as an
' exception. The temporary zip is removed afterwards.
Imports System.Net.Mail

''' <summary>
''' Mails a file from the site to support (a backup, a remote support key ...) through the mail
''' interface's SMTP server, the site and terminal named in the subject.
''' </summary>
Public Class cErrorSending

    ''' <summary>
    ''' On success m_bError is False and m_szError empty; on failure m_bError is True and m_szError
    ''' holds the message.
    ''' </summary>
    Public Class cSendErrorResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty

    End Class

    ''' <summary>Sends szFile to szTo (zipped first when bZipAttachment); m_szError says why it failed.</summary>
    Public Shared Function SendError(ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal iEcrNo As Integer, ByVal lLicenceNo As Long,
                                     ByVal szSubject As String, ByVal szBody As String, ByVal szFile As String, ByVal szVersion As String,
                                     ByVal szTo As String, ByVal bZipAttachment As Boolean) As cSendErrorResult
        Dim objRet As New cSendErrorResult
        Dim objMailSettings As cInterfaces.ceMailInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eMailOption), cInterfaces.ceMailInterface)
        ' Nothing is tested before SMTPServer is read; either failure returns before any file is
        ' touched.
        If objMailSettings Is Nothing OrElse objMailSettings.SMTPServer.Length = 0 Then
            objRet.m_bError = True
            objRet.m_szError = cUsrTxt.Txt("No Mail Server Set Up")
            Return objRet
        End If
        If String.IsNullOrEmpty(szTo) Then
            objRet.m_bError = True
            objRet.m_szError = cUsrTxt.Txt("No E-Mail Address")
            Return objRet
        End If
        ' szAttach starts as the file itself, so without zipping the original is attached.
        Dim szAttach As String = szFile
        Try
            If bZipAttachment AndAlso Not String.IsNullOrEmpty(szFile) Then
                ' For a file "backup.bak", the zip is "backup.zip" in the temp folder, so two
                ' files with the same base name share this path.
                szAttach = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(szFile) & ".zip")
                ' If zipping fails, the original file is attached instead.
                If Not (New cZIPUtilitiy).CreateZIP(szAttach, String.Empty, New ArrayList From {New cZIPUtilitiy.cZipAddEntry(szFile, IO.Path.GetFileName(szFile))}) Then szAttach = szFile
            End If
            Using objMail As New MailMessage(objMailSettings.FromAddress, szTo)
                objMail.Subject = szSubject & " - " & szCompanyCode & "/" & szLocationCode & " Till " & iEcrNo & " Licence " & lLicenceNo
                objMail.Body = szBody & vbCrLf & vbCrLf & "Company: " & szCompanyCode & vbCrLf & "Location: " & szLocationCode & vbCrLf &
                               "Terminal: " & iEcrNo & vbCrLf & "Licence: " & lLicenceNo & vbCrLf & "Version: " & szVersion
                ' A missing or unnamed file means the mail goes without an attachment, and this is
                ' not reported as an error.
                If Not String.IsNullOrEmpty(szAttach) AndAlso IO.File.Exists(szAttach) Then objMail.Attachments.Add(New Attachment(szAttach))
                ' A port of 0 or less falls back to 25.
                Using objSmtp As New SmtpClient(objMailSettings.SMTPServer, If(objMailSettings.Port > 0, objMailSettings.Port, 25))
                    ' Either the TLS flag or the SSL flag turns on EnableSsl.
                    objSmtp.EnableSsl = objMailSettings.Flag1(cInterfaces.ceMailInterface.eEmailFlags.eTLS) OrElse objMailSettings.Flag1(cInterfaces.ceMailInterface.eEmailFlags.msgFlg_SSL)
                    ' Credentials are set only when a user name is configured.
                    If objMailSettings.UserName.Length > 0 Then objSmtp.Credentials = New Net.NetworkCredential(objMailSettings.UserName, objMailSettings.Password)
                    objSmtp.Send(objMail)
                End Using
            End Using
        Catch ex As Exception
            objRet.m_bError = True
            objRet.m_szError = ex.Message
        Finally
            ' Runs whether or not the send succeeded. When szAttach still equals szFile (no zip,
            ' or zipping failed), the original is never deleted.
            If szAttach <> szFile Then cUtilities.DeleteFile(szAttach)
        End Try
        Return objRet
    End Function

End Class
