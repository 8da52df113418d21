' Wraps a subclass of the generated file-import service proxy and exposes its connection settings
' as properties. The subclass changes each outgoing HTTP request: it applies keep-alive, chunked
' sending and an optional Basic authorization header, and caps connections on the shared
' ServicePoint. The property wrappers return default values and ignore assignments once Dispose
' has cleared the proxy. Several setters, and Abort, swallow exceptions.
Option Strict On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.Net

Partial Public Class cFileImportSoapRequests
    ''' <summary>
    ''' Created in the constructor and set to Nothing only by Dispose. After Dispose the getters
    ''' return String.Empty, 0, False or Nothing, and the setters do nothing.
    ''' </summary>
    Private m_objService As cFileImportService = Nothing

    Public Sub New()

        m_objService = New cFileImportService()

    End Sub

    Public Property Url() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Url
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If m_objService IsNot Nothing Then
                m_objService.Url = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any exception from the proxy's Abort is discarded, so this can be called at any time,
    ''' including when no request is pending.
    ''' </summary>
    Public Sub Abort()

        If m_objService IsNot Nothing Then
            Try
                m_objService.Abort()
            Catch ex As System.Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Unlike Abort, this has no Try block, so an exception from the inner KillConnections reaches
    ''' the caller.
    ''' </summary>
    Public Sub KillConnections()

        If m_objService IsNot Nothing Then
            m_objService.KillConnections()
        End If

    End Sub

    Public Property UserAgent() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.UserAgent
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.UserAgent = value
                Catch ex As System.Exception
                End Try
            End If
        End Set
    End Property

    Public Property AuthHeader() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.AuthHeader = value
                Catch ex As System.Exception
                End Try
            End If
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Timeout
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Timeout = value
                Catch ex As System.Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike Url's neighbours UserAgent and Timeout, this setter and KeepAliveService's have no
    ''' Try block. They only store a field that takes effect on the next request.
    ''' </summary>
    Public Property SendChunked() As Boolean
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.SendChunked
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If m_objService IsNot Nothing Then
                m_objService.SendChunked = value
            End If
        End Set
    End Property

    Public Property KeepAliveService() As Boolean
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.KeepAliveService
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If m_objService IsNot Nothing Then
                m_objService.KeepAliveService = value
            End If
        End Set
    End Property

    Public Property Proxy() As IWebProxy
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Proxy
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As IWebProxy)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Proxy = value
                Catch ex As System.Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clearing the reference makes a second Dispose do nothing, but every later service call in
    ''' the ServiceCalls half will throw.
    ''' </summary>
    Public Sub Dispose()

        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If

    End Sub

    'this code is not generated, this is custom code...
    Public Class cFileImportService
        Inherits EposFileImportService.FileImportService

        ''' <summary>
        ''' Stores settings that GetWebRequest copies onto each new request. Keep-alive starts as
        ''' True in the constructor, and the connection limit defaults to 6.
        ''' </summary>
        Private m_bKeepAlive As Boolean
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Holds the ServicePoint of the most recent request. KillConnections works through it, so
        ''' it does nothing before the first call.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint
        Private m_objRequest As System.Net.HttpWebRequest

        ''' <summary>
        ''' Runs once per service call, before the request is sent. A request that is not an
        ''' HttpWebRequest is returned unchanged, without these settings applied.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest

            Dim request As System.Net.WebRequest = MyBase.GetWebRequest(uri)
            Dim requestHttp As System.Net.HttpWebRequest

            If request IsNot Nothing AndAlso TypeOf request Is System.Net.HttpWebRequest Then

                requestHttp = DirectCast(request, System.Net.HttpWebRequest)
                requestHttp.KeepAlive = m_bKeepAlive
                requestHttp.SendChunked = m_bSendChunked

                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    ' If the header cannot be added, the error is passed on to the caller.
                    Try
                        ' The stored value is appended after "Basic " without any encoding, so
                        ' AuthHeader must already hold the encoded credentials. For example, a
                        ' value of "abc" sends "Authorization: Basic abc".
                        requestHttp.Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' The ServicePoint is shared by every request from this process to the same host,
                ' so changing its ConnectionLimit affects other clients of that endpoint as well.
                ' A ConnectionLimit of 0 or less leaves it untouched.
                m_objSerivePoint = requestHttp.ServicePoint
                If ConnectionLimit > 0 AndAlso Not m_objSerivePoint Is Nothing Then
                    If m_objSerivePoint.ConnectionLimit <> ConnectionLimit Then m_objSerivePoint.ConnectionLimit = ConnectionLimit

                    If m_objSerivePoint.CurrentConnections = ConnectionLimit Then
                        ' Sleep(0) only gives up the rest of the time slice once. It does not wait
                        ' for a connection to free up, and the request proceeds either way.
                        System.Threading.Thread.Sleep(0)
                    End If
                End If

                m_objRequest = requestHttp
            End If


            Return request
        End Function

        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse

            Return MyBase.GetWebResponse(request)

        End Function

        Public Sub KillConnections()

            If m_objSerivePoint IsNot Nothing Then
                If m_objSerivePoint.CurrentConnections > 0 Then
                    ' MaxIdleTime is in milliseconds. Dropping it to 100 lets connections close
                    ' after 100 ms idle, but it does not close connections that are busy.
                    m_objSerivePoint.MaxIdleTime = 100
                End If
            End If

        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        Public Property KeepAliveService() As Boolean
            Get
                Return m_bKeepAlive
            End Get
            Set(ByVal value As Boolean)
                m_bKeepAlive = value
            End Set
        End Property

        ''' <summary>
        ''' The outer wrapper has no ConnectionLimit property, so the limit stays at 6 unless code
        ''' sets it on this nested class directly.
        ''' </summary>
        Public Property ConnectionLimit() As Integer
            Get
                Return m_iConnectionLimit
            End Get
            Set(ByVal value As Integer)
                m_iConnectionLimit = value
            End Set
        End Property

        Public Property SendChunked() As Boolean
            Get
                Return m_bSendChunked
            End Get
            Set(ByVal value As Boolean)
                m_bSendChunked = value
            End Set
        End Property

        Public Property AuthHeader() As String
            Get
                Return m_szAuthHeader
            End Get
            Set(ByVal value As String)
                m_szAuthHeader = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()

            m_bKeepAlive = True

        End Sub

    End Class

End Class
