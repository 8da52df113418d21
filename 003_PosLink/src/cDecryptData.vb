''' <summary>
''' cCompanyResultCheck keeps one shared, process-wide record of the last company code checked,
''' whether it was valid and the domain it came from, and uses it to decide whether a code needs
''' checking again. SetCompanyCodeValid records an outcome, and CompanyCodeValid reads that record.
''' cDecodeData works on its own: its constructor decrypts a key to get a timestamp and a company
''' code and checks that the timestamp is recent. Decode then decrypts the data, using the encrypted
''' key as the cipher key, into a list of fields. The typed getters and MakeDate read that list by
''' index and fall back to defaults.
''' </summary>
Public Class cCompanyResultCheck
    Private Shared m_bCompanyCodeValid As Boolean
    Private Shared m_dtTimeOut As Date
    Private Shared m_szLastCompanyCodeChecked As String = String.Empty
    Private Shared m_szURL As String = String.Empty

    Public Shared Function DomainFromURL(ByVal szURL As String) As String
        'returns the domain name from the URL path
        Dim szResult As String = szURL
        Dim iPos As Integer = 0
        iPos = szResult.IndexOf("//")

        If iPos > -1 Then
            szResult = Mid(szResult, iPos + 3)
            iPos = szResult.IndexOf("/")
            If iPos > -1 Then
                szResult = Mid(szResult, 1, iPos)
            End If
        End If
        Return szResult
    End Function

    Public Shared Function DomainAndHttpFromURL(ByVal szURL As String) As String
        'returns the domain name from the URL path
        Dim szResult As String = szURL
        Dim iPos As Integer = 0
        Dim szHttp As String = String.Empty
        iPos = szResult.IndexOf("//")

        If iPos > -1 Then
            szHttp = Mid(szResult, 1, iPos)
            szResult = Mid(szResult, iPos + 3)
            iPos = szResult.IndexOf("/")
            If iPos > -1 Then
                szResult = Mid(szResult, 1, iPos)
            End If
        End If
        Return szHttp & "//" & szResult
    End Function

    Public Shared Sub SetCompanyCodeValid(ByVal szCompanyCode As String, ByVal bValid As Boolean, ByVal szURL As String)
        m_szLastCompanyCodeChecked = szCompanyCode
        m_bCompanyCodeValid = bValid
        m_szURL = DomainFromURL(szURL)
        ' The two-hour timeout is only refreshed on a failed check. A success leaves any older
        ' timeout in place.
        If Not m_bCompanyCodeValid Then
            m_dtTimeOut = Date.Now.AddHours(2)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the code differs from the last one recorded. For the same code it returns
    ''' the recorded validity. A cached failure is overridden when the domain changes or the timeout
    ''' has passed. A Nothing code always gives False. An empty code skips the cache lookup but
    ''' still goes through the domain and timeout checks.
    ''' </summary>
    Public Shared Function CompanyCodeValid(ByVal szCompanyCode As String, ByVal szURL As String) As Boolean
        Dim bResult As Boolean = False

        If Not szCompanyCode Is Nothing Then
            If szCompanyCode.Length > 0 Then
                If m_szLastCompanyCodeChecked = szCompanyCode Then
                    bResult = m_bCompanyCodeValid
                Else
                    bResult = True
                End If
            End If


            If Not bResult Then
                If m_szURL <> DomainFromURL(szURL) Then
                    bResult = True
                End If
            End If

            If Not bResult Then
                ' m_dtTimeOut starts at Date.MinValue, so this passes until a failure has been
                ' recorded.
                If Date.Now > m_dtTimeOut Then
                    bResult = True
                End If
            End If
        End If

        Return bResult

    End Function
End Class

Public Class cDecodeData
    Private m_arrFields As New ArrayList
    Private m_szKey As String = String.Empty
    Private m_szData As String = String.Empty
    Private m_szCompanyCode As String = String.Empty
    Private m_bKeyValid As Boolean = False
    ''' <summary>
    ''' Captured once when the object is built, so both time comparisons in the constructor use the
    ''' same instant.
    ''' </summary>
    Private m_dtCurrentDate As Date = Date.Now
    Private m_iEcm As Integer


    Public Sub New(szKey As String, szData As String, iTokenExpireMins As Integer, ByVal iEcm As Integer)
        'key will be a validation key string seperated by chr(3)
        'first is the reversed ticks of the AccessToken
        'second is the CompanyCode
        m_szKey = szKey
        m_szData = szData
        m_iEcm = iEcm

        ' The decrypted key must split on Chr(3) into exactly three parts. Part 0 holds the ticks
        ' written backwards and part 1 holds the company code.
        Dim arrKeyParts() As String = EposDatabase.DesEncryption.Decrypt(m_szKey, "KEY_HERE").Split(Chr(3))
        If arrKeyParts.Length = 3 Then
            Dim lUTCTicks As Long = 0
            Dim szUTCTicks As String = arrKeyParts(0)
            Dim szUTCTickReversed As String = String.Empty
            ' Reverses the digits, e.g. "54321" becomes "12345", before parsing.
            For index = szUTCTicks.Length - 1 To 0 Step -1
                szUTCTickReversed &= szUTCTicks(index)
            Next
            Try
                lUTCTicks = CLng(szUTCTickReversed)
            Catch ex As Exception
                ' An unparsable value becomes tick 0, which is year 1, so the Year > 1900 test
                ' below rejects it.
                lUTCTicks = 0
            End Try

            Dim dtKey As Date
            Try
                ' Ticks out of Date's range throw here. dtKey then stays at its default in year 1
                ' and is rejected in the same way.
                dtKey = New Date(lUTCTicks)
            Catch ex As Exception
            End Try

            If dtKey.Year > 1900 Then
                ' The key is valid only if now falls strictly after dtKey and no later than the
                ' window end computed here, and the company code is non-empty.
                If m_dtCurrentDate <= dtKey.AddSeconds(iTokenExpireMins) Then
                    'we have a valid time in the date key
                    If (m_dtCurrentDate - dtKey).TotalSeconds > 0 Then
                        'We have a valid time based on comparing the ticks inside the Key
                        m_szCompanyCode = arrKeyParts(1)
                        If m_szCompanyCode.Length > 0 Then
                            m_bKeyValid = True
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills m_arrFields for the getters. This method does not check KeyValid. On success the
    ''' result has m_bError False and an empty m_szData, because the fields are read through the
    ''' getters, not from the result.
    ''' </summary>
    Public Function Decode() As cDecryptResult
        Dim DecryptResult As New cDecryptResult
        Dim sz As String = EposDatabase.DesEncryption.Decrypt(m_szData, m_szKey)
        If Not String.IsNullOrEmpty(sz) Then
            Dim arr() As String = sz.Split(Chr(3))
            For Each szField As String In arr
                m_arrFields.Add(szField)
            Next
        Else
            DecryptResult.m_bError = True
            DecryptResult.m_szData = "Failed To Decrypt"
        End If
        Return DecryptResult
    End Function

    Public ReadOnly Property KeyValid() As Boolean
        Get
            Return m_bKeyValid
        End Get
    End Property

    Public ReadOnly Property CompanyCode As String
        Get
            If m_szCompanyCode Is Nothing Then
                Return String.Empty
            Else
                Return m_szCompanyCode
            End If

        End Get
    End Property

    Public Function GetString(ByVal iField As Integer) As String
        ' An index past the end, or a call before Decode, gives an empty string.
        If m_arrFields.Count > iField Then
            Return CStr(m_arrFields(iField))
        Else
            Return String.Empty
        End If
    End Function

    Public Function GetLong(ByVal iField As Integer) As Long
        Dim lValue As Long = 0
        If m_arrFields.Count > iField Then
            Try
                ' Non-numeric text such as "abc" gives 0.
                lValue = CLng(m_arrFields(iField))
            Catch ex As Exception
                lValue = 0
            End Try
        End If
        Return lValue
    End Function


    Public Function GetBool(ByVal iField As Integer) As Boolean
        Dim bValue As Boolean = False
        If m_arrFields.Count > iField Then
            Dim szValue As String = CStr(m_arrFields(iField))
            ' Only "true" in any letter case, or "1", counts as True. Everything else is False.
            If szValue.ToUpper = "TRUE" Then
                bValue = True
            End If

            If szValue.ToUpper = "1" Then
                bValue = True
            End If
        End If
        Return bValue
    End Function

    Public Function GetDouble(ByVal iField As Integer) As Double
        Dim dblValue As Double = 0
        If m_arrFields.Count > iField Then
            Try
                dblValue = CDbl(m_arrFields(iField))
            Catch ex As Exception
                dblValue = 0
            End Try
        End If
        Return dblValue
    End Function

    Public Function MakeDate(ByVal iDayBit As Integer, ByVal iMonthBit As Integer, iYearBit As Integer) As Date
        Dim iDay As Integer = CInt(GetLong(iDayBit))
        Dim iMonth As Integer = CInt(GetLong(iMonthBit))
        Dim iYear As Integer = CInt(GetLong(iYearBit))

        Dim dtOfBirthNew As New Date
        Try
            ' An impossible date, e.g. day 31 with month 2, throws and leaves the default Date of
            ' 1 January in year 1.
            dtOfBirthNew = New Date(iYear, iMonth, iDay)
        Catch ex As Exception
            'just ignore
        End Try

        Return dtOfBirthNew
    End Function

    Public Class cDecryptResult
        Public m_bError As Boolean
        Public m_szData As String = String.Empty
    End Class

End Class
