' Sends this terminal's identity and credentials as JSON to two web service endpoints and turns
' each reply into a typed result. Test and APICheck follow the same path: fill a PosInfo from the
' constructor values, replace the user name and password with SHA-512 hex digests, serialize it,
' POST it, and on HTTP 200 deserialize the body. Either method returns Nothing when the request or
' deserialization fails and leaves the reason in LastException, so callers must check for Nothing
' before reading the result.
Imports EposComms
Imports EposDatabase
Imports EposWebComms
Imports System.Security.Cryptography

Public Class CoreAPI

    Private m_szCompanyCode As String
    Private m_szLocationCode As String
    Private m_iTerminalNo As Integer
    Private m_szUserName As String
    Private m_szPassWord As String
    Private m_szURL As String

    Private m_szLastException As String
    ''' <summary>
    ''' The getter turns an unset value into an empty string. A successful call does not reset it,
    ''' so it can still hold a message from an earlier failure.
    ''' </summary>
    Public Property LastException() As String
        Get
            Return If(m_szLastException Is Nothing, String.Empty, m_szLastException)
        End Get
        Set(ByVal value As String)
            m_szLastException = value
        End Set
    End Property

    ''' <summary>
    ''' Request body shared by both endpoints. The two credential fields are filled only with
    ''' GenerateHash output, never with the raw values.
    ''' </summary>
    Private Class PosInfo

        Public Companycode As String
        Public Location As String
        Public TerminalNo As Integer
        Public WebUser As String
        Public WebPassword As String

    End Class

    Public Sub New(ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal iTerminalNo As Integer,
                   ByVal szUserName As String, ByVal szPassword As String, ByVal szURL As String)

        m_szCompanyCode = szCompanyCode
        m_szLocationCode = szLocationCode
        m_iTerminalNo = iTerminalNo
        m_szUserName = szUserName
        m_szPassWord = szPassword
        m_szURL = szURL

    End Sub

    ''' <summary>
    ''' Trims the text, encodes it as UTF-8, hashes it with SHA-512 and writes each of the 64 digest
    ''' bytes as two uppercase hex digits, giving 128 characters. A byte of 10 becomes "0A". Because
    ''' of the trim, " admin " and "admin" give the same hash.
    ''' </summary>
    Private Function GenerateHash(ByVal strText As String) As String

        strText = strText.Trim()

        Dim hashKey As SHA512 = SHA512.Create

        Dim utf8ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(strText)
        Dim hashValue() As Byte = hashKey.ComputeHash(utf8ByteArray)

        Dim hashedText As New System.Text.StringBuilder

        For index As Integer = 0 To hashValue.Length - 1
            hashedText.Append(hashValue(index).ToString("X2"))
        Next

        hashKey.Clear()

        Return hashedText.ToString

    End Function


    ''' <summary>
    ''' Reply shape for the test endpoint. Its string properties start as empty strings and its
    ''' flags start as False.
    ''' </summary>
    Public Class ServiceTestResult

        Public Sub New()
        End Sub

        Private _Version As String = String.Empty
        Public Property Version As String
            Get
                Return _Version
            End Get
            Set(value As String)
                _Version = value
            End Set
        End Property

        Private _Servicedomain As String = String.Empty
        Public Property Servicedomain As String
            Get
                Return _Servicedomain
            End Get
            Set(value As String)
                _Servicedomain = value
            End Set
        End Property

        Private _IsError As Boolean
        Public Property IsError As Boolean
            Get
                Return _IsError
            End Get
            Set(value As Boolean)
                _IsError = value
            End Set
        End Property

        Private _webservicecredentialsvalid As Boolean
        Public Property Webservicecredentialsvalid As Boolean
            Get
                Return _webservicecredentialsvalid
            End Get
            Set(value As Boolean)
                _webservicecredentialsvalid = value
            End Set
        End Property

        Private _ErrorMessage As String = String.Empty
        Public Property ErrorMessage As String
            Get
                Return _ErrorMessage
            End Get
            Set(value As String)
                _ErrorMessage = value
            End Set
        End Property

    End Class


    Public Class ApiCheckResult

        ''' <summary>
        ''' A newly built instance reads as no error, old API and an empty message.
        ''' </summary>
        Public Sub New()
            UseNewAPI = False
            IsError = False
            ErrorMessage = String.Empty
        End Sub


        Private _UseNewAPI As Boolean
        Public Property UseNewAPI As Boolean
            Get
                Return _UseNewAPI
            End Get
            Set(value As Boolean)
                _UseNewAPI = value
            End Set
        End Property

        Private _IsError As Boolean
        Public Property IsError As Boolean
            Get
                Return _IsError
            End Get
            Set(value As Boolean)
                _IsError = value
            End Set
        End Property

        Private _ErrorMessage As String
        Public Property ErrorMessage As String
            Get
                Return _ErrorMessage
            End Get
            Set(value As String)
                _ErrorMessage = value
            End Set
        End Property
    End Class

    Public Function Test() As ServiceTestResult

        Dim objPosWebRequest As New cWebRequest(mainModule.gblOptions.szAppPath, mainModule.gblOptions.szVersionString)
        Dim Result As cWebRequest.cWebRequestResult

        ' The local name hides the nested type inside this method. Lines below set fields on this
        ' instance.
        Dim PosInfo As New PosInfo

        PosInfo.Companycode = m_szCompanyCode
        PosInfo.Location = m_szLocationCode
        PosInfo.TerminalNo = m_iTerminalNo
        PosInfo.WebUser = GenerateHash(m_szUserName)
        PosInfo.WebPassword = GenerateHash(m_szPassWord)

        Dim szPostData As String = ""

        ' If serialization throws, the exception is dropped and szPostData stays empty, so an
        ' empty body is still posted.
        Try
            szPostData = cSimpleJSONRead.SerializeJsonObject(PosInfo)
        Catch ex As Exception
        End Try

        Dim ServiceTestResult As ServiceTestResult = Nothing

        ' The test call uses a 5 second limit, while APICheck uses 15.
        objPosWebRequest.TimeOutSeconds = 5

        Result = objPosWebRequest.DoPostRequest(m_szURL + "test", Nothing, szPostData, "application/json", "application/json")

        ' Only status 200 counts as success. Any other code, including other 2xx codes, stores the
        ' request's error text and returns Nothing.
        If Result.m_iStatusCode = Net.HttpStatusCode.OK Then
            Try
                ServiceTestResult = cSimpleJSONRead.DeserializeJsonObject(Of ServiceTestResult)(Result.m_szData)
            Catch ex As Exception
                ' A reply that cannot be deserialized also returns Nothing, with the parser's
                ' message kept here.
                Me.LastException = ex.Message
            End Try
        Else
            Me.LastException = Result.m_szError
        End If

        Return ServiceTestResult

    End Function

    ''' <summary>
    ''' With no access modifier, this method is Public, like Test.
    ''' </summary>
    Function APICheck() As ApiCheckResult

        Dim objPosWebRequest As New cWebRequest(mainModule.gblOptions.szAppPath, mainModule.gblOptions.szVersionString)
        Dim Result As cWebRequest.cWebRequestResult

        Dim PosInfo As New PosInfo

        PosInfo.Companycode = m_szCompanyCode
        PosInfo.Location = m_szLocationCode
        PosInfo.TerminalNo = m_iTerminalNo
        PosInfo.WebUser = GenerateHash(m_szUserName)
        PosInfo.WebPassword = GenerateHash(m_szPassWord)

        Dim szPostData As String = ""

        Try
            szPostData = cSimpleJSONRead.SerializeJsonObject(PosInfo)
        Catch ex As Exception
        End Try

        Dim ApiCheckResult As ApiCheckResult = Nothing

        objPosWebRequest.TimeOutSeconds = 15

        Result = objPosWebRequest.DoPostRequest(m_szURL + "apicheck", Nothing, szPostData, "application/json", "application/json")

        ' When the first attempt reports a TLS error, the same request is sent once more. The
        ' second result is used whatever its outcome.
        If Result.m_bTLSError Then
            Result = objPosWebRequest.DoPostRequest(m_szURL + "apicheck", Nothing, szPostData, "application/json", "application/json")
        End If

        If Result.m_iStatusCode = Net.HttpStatusCode.OK Then
            Try
                ApiCheckResult = cSimpleJSONRead.DeserializeJsonObject(Of ApiCheckResult)(Result.m_szData)
            Catch ex As Exception
                Me.LastException = ex.Message
            End Try
        Else
            Me.LastException = Result.m_szError
        End If

        Return ApiCheckResult

    End Function


End Class
