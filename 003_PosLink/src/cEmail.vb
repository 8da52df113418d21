' Builds and sends one plain-text email over SMTP from settings gathered on the object. Sender,
' server, port and SSL flag come from the constructor; recipients, subject, body, priority,
' optional credentials and attachment paths come through properties and Add methods. SendMail runs
' DoSendMail either on the calling thread, returning its success flag, or on a new thread,
' returning True at once. DoSendMail is the only place the message is assembled, and it records
' the outcome in m_bSentOK and a reason in m_szLastError, which GetLastError exposes. Attachments
' can be zipped, one archive per file, beside the original before they are attached.
Imports System.Threading
Imports System.Net.Mail
Imports System.IO
Imports EposDatabase

Public Class cEMail

#Region "Private Member Variables"

    ''' <summary>
    ''' Joins the directory and the zip file name when building the archive path.
    ''' </summary>
    Private Const PATHSEP As String = "\"

    ''' <summary>
    ''' Recipient strings are kept unparsed; invalid or empty ones are dropped only when the message
    ''' is built.
    ''' </summary>
    Private m_arrAddresses As ArrayList = New ArrayList()
    Private m_szMessage As String = String.Empty
    Private m_iTimeOut As Integer = 0
    Private m_bZipAttachments As Boolean = False
    Private m_szSubject As String = String.Empty
    Private m_szMailServer As String = String.Empty
    Private m_iPort As Integer
    Private m_bEnableSSL As Boolean
    Private m_szFromAddress As String = String.Empty
    ''' <summary>
    ''' Holds the worker from the last threaded send; nothing in this class waits on it.
    ''' </summary>
    Private m_objThread As Thread = Nothing
    ''' <summary>
    ''' Written by DoSendMail, possibly from the worker thread, and reset at the start of each send.
    ''' After a threaded send it describes that send only once the worker has finished.
    ''' </summary>
    Private m_bSentOK As Boolean = False
    Private m_ePriority As MailPriority
    Private m_szMailServerUserName As String = String.Empty
    Private m_szMailServerPassword As String = String.Empty
    Private m_arrFiles As ArrayList = New ArrayList()
    Private m_szLastError As String = String.Empty

#End Region

#Region "Methods"
    ''' <summary>
    ''' Appends to the recipient list, whereas SetToAddress replaces it.
    ''' </summary>
    Public Sub AddAddress(ByVal szAddress As String)

        m_arrAddresses.Add(szAddress)

    End Sub

    Public Sub New(ByVal szFromAddress As String, ByVal szMailServer As String, ByVal iPort As Integer, ByVal bEnableSSL As Boolean)

        MyBase.New()

        m_szFromAddress = szFromAddress
        m_szMailServer = szMailServer
        m_iPort = iPort
        m_bEnableSSL = bEnableSSL

    End Sub

    Public Property MailServerUserName() As String
        Get
            Return m_szMailServerUserName
        End Get
        Set(ByVal Value As String)
            m_szMailServerUserName = Value
        End Set
    End Property

    Public Property MailServerPassword() As String
        Get
            Return m_szMailServerPassword
        End Get
        Set(ByVal Value As String)
            m_szMailServerPassword = Value
        End Set
    End Property

    Public Sub AddAttachment(ByVal szFile As String)

        m_arrFiles.Add(szFile)

    End Sub

    Public Property Priority() As MailPriority
        Get
            Return m_ePriority
        End Get
        Set(ByVal Value As MailPriority)
            m_ePriority = Value
        End Set
    End Property


    Public Property Subject() As String
        Get
            Return m_szSubject
        End Get
        Set(ByVal Value As String)
            m_szSubject = Value
        End Set
    End Property


    ''' <summary>
    ''' Replaces the recipients by splitting on ";" or "," with no trimming. For example, "a@x;;b@y"
    ''' gives "a@x", "" and "b@y", and the empty entry is skipped when sending. A trailing separator
    ''' adds nothing.
    ''' </summary>
    Public Sub SetToAddress(ByVal value As String)

        Dim szAddress As String = String.Empty

        Dim bAddAddress As Boolean

        m_arrAddresses.Clear()

        If Not value Is Nothing AndAlso value.Length > 0 Then

            szAddress = String.Empty

            For Each c As Char In value

                bAddAddress = False

                If c = ";" Then bAddAddress = True
                If c = "," Then bAddAddress = True

                If bAddAddress Then
                    m_arrAddresses.Add(szAddress)
                    szAddress = String.Empty
                Else
                    szAddress = szAddress & c
                End If

            Next

            If szAddress.Length > 0 Then
                m_arrAddresses.Add(szAddress)
                szAddress = String.Empty
            End If

        End If
    End Sub

    ''' <summary>
    ''' Text of the last failure; empty after a successful send.
    ''' </summary>
    ReadOnly Property GetLastError() As String
        Get
            If m_szLastError Is Nothing Then
                Return String.Empty
            Else
                Return m_szLastError
            End If
        End Get
    End Property


    Public Property Message() As String
        Get
            Return m_szMessage
        End Get
        Set(ByVal Value As String)
            m_szMessage = Value
        End Set
    End Property


    ''' <summary>
    ''' When bOnThread is True, the True result only means the thread started. Whether the mail went
    ''' must be read later, for example through GetLastError being empty.
    ''' </summary>
    Public Function SendMail(ByVal bOnThread As Boolean) As Boolean

        If Not bOnThread Then

            DoSendMail()
            Return m_bSentOK
        Else
            m_objThread = New Thread(AddressOf DoSendMail)
            m_objThread.Name = "DoSendMail"
            m_objThread.Start()
            Return True

        End If

    End Function

    Public Property TimeOut() As Integer
        Get
            ' Reads never report less than 10, though DoSendMail uses the stored value directly.
            If m_iTimeOut < 10 Then
                Return 10
            Else
                Return m_iTimeOut
            End If
        End Get
        Set(ByVal Value As Integer)
            m_iTimeOut = Value
        End Set
    End Property


    Public Property ZipAttachments() As Boolean
        Get
            Return m_bZipAttachments
        End Get
        Set(ByVal Value As Boolean)
            m_bZipAttachments = Value
        End Set
    End Property

    Private Sub DoSendMail()
        m_bSentOK = False
        m_szLastError = String.Empty

        ' With no recipients the send stops before any message object exists.
        If m_arrAddresses.Count = 0 Then
            m_szLastError = "No To Address"
            Exit Sub
        End If
        Dim objMail As MailMessage = New MailMessage()

        Dim szAddress As String
        Dim szFile As String

        Dim m_objAttachData As Attachment
        Dim bOK As Boolean = True


        Try
            objMail.From = New MailAddress(m_szFromAddress)
        Catch objExcept As Exception
            m_szLastError = "From Address Error: " & objExcept.Message
            bOK = False
        End Try


        If bOK Then

            For Each szAddress In m_arrAddresses

                If Not szAddress Is Nothing AndAlso szAddress.Length > 0 Then
                    Try
                        ' A malformed recipient is skipped silently, so the message can still go
                        ' to the others.
                        objMail.To.Add(New MailAddress(szAddress))
                    Catch objExcept As Exception

                    End Try

                End If

            Next

            Dim iAttachments As Integer = 0
            Dim szAttachError As String = String.Empty

            For Each szFile In m_arrFiles
                If Not szFile Is Nothing AndAlso szFile.Length > 0 Then


                    ' Each file gets its own archive in the same folder, for example
                    ' C:\out\report.csv becomes C:\out\report.ZIP. If CreateZIP returns False, the
                    ' original file is attached instead.
                    If m_bZipAttachments Then

                        Dim util As cZIPUtilitiy = New cZIPUtilitiy
                        Dim arr As ArrayList = New ArrayList()
                        Dim entry As cZIPUtilitiy.cZipAddEntry

                        entry = New cZIPUtilitiy.cZipAddEntry(szFile, Path.GetFileName(szFile))
                        arr.Add(entry)
                        Dim szZipFname As String = Path.GetDirectoryName(szFile) & PATHSEP & Path.GetFileNameWithoutExtension(szFile) & ".ZIP"

                        If util.CreateZIP(szZipFname, String.Empty, arr) Then
                            szFile = szZipFname
                        End If

                    End If

                    Try
                        m_objAttachData = New Attachment(szFile)
                        objMail.Attachments.Add(m_objAttachData)
                        iAttachments = iAttachments + 1
                    Catch objExcept As Exception
                        szAttachError = objExcept.Message
                    End Try
                End If

            Next

            ' Sending is abandoned only when every attachment failed. With three files of which
            ' one fails, the mail goes with two attachments and no error is recorded. Only the
            ' last failure's message is kept.
            If iAttachments = 0 AndAlso szAttachError.Length > 0 Then
                m_szLastError = szAttachError
                bOK = False
            End If


            If bOK Then

                objMail.Subject = m_szSubject

                objMail.Body = m_szMessage

                objMail.Priority = m_ePriority

                objMail.IsBodyHtml = False

                Dim objSMTPData As System.Net.NetworkCredential = Nothing
                Dim objSMTP As SmtpClient = New SmtpClient()


                ' Without a user name, the process's default network credentials are used. With
                ' one, explicit credentials replace the defaults.
                If MailServerUserName.Length = 0 Then
                    Try
                        objSMTPData = System.Net.CredentialCache.DefaultNetworkCredentials
                    Catch objExcept As Exception

                    End Try
                Else
                    Try
                        objSMTPData = New Net.NetworkCredential(MailServerUserName, MailServerPassword)
                    Catch objExcept As Exception

                    End Try
                    objSMTP.UseDefaultCredentials = False
                End If

                Try
                    objSMTP.Host = m_szMailServer

                Catch objExcept As Exception
                End Try

                Try
                    objSMTP.Port = m_iPort

                Catch objExcept As Exception
                    ' Port throws for values outside the valid range, in which case the standard
                    ' SMTP port 25 is used.
                    objSMTP.Port = 25
                End Try

                ' Zero leaves the client's default timeout. Any other stored value is passed
                ' through as milliseconds, without the minimum the TimeOut property reports.
                If m_iTimeOut <> 0 Then
                    objSMTP.Timeout = m_iTimeOut
                End If

                Try

                    objSMTP.EnableSsl = m_bEnableSSL
                Catch objExcept As Exception

                End Try


                If Not objSMTPData Is Nothing Then
                    Try
                        objSMTP.Credentials = objSMTPData
                    Catch objexcept As Exception

                    End Try
                End If

                Try
                    ' Send throws on connection, authentication or server refusal, and that
                    ' exception's message becomes the last error.
                    objSMTP.Send(objMail)
                    m_bSentOK = True
                Catch objExcept As Exception
                    m_szLastError = objExcept.Message
                    m_bSentOK = False
                End Try

                objSMTP.Dispose()

            End If

        End If

        ' Disposing the message also releases the attachment files, including any zip just
        ' written.
        objMail.Dispose()
        objMail = Nothing


    End Sub

#End Region

End Class
