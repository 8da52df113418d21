''' <summary>
''' Shared conversions, encodings and clean-up helpers. Conversions return 0 or Date.MinValue for
''' text that does not convert; clean-up swallows failures and leaves the caller's variable Nothing.
''' </summary>
Partial Public Class cUtilities

    ''' <summary>
    ''' Base64 of the text's UTF-8 bytes, as used for HTTP Basic credentials: "user:pass" gives
    ''' "dXNlcjpwYXNz".
    ''' </summary>
    Public Shared Function BaseEncode(ByVal szText As String) As String
        If szText Is Nothing Then
            Return String.Empty
        End If
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(szText))
    End Function

    ''' <summary>
    ''' Percent-encodes every UTF-8 byte except letters, digits and "-_.~", so the value is safe in a
    ''' query string or a form body: "a b&amp;c" gives "a%20b%26c".
    ''' </summary>
    Public Shared Function UrlEncode2(ByVal szText As String) As String
        If szText Is Nothing Then
            Return String.Empty
        End If
        Dim objRet As New System.Text.StringBuilder
        For Each b As Byte In System.Text.Encoding.UTF8.GetBytes(szText)
            Dim c As Char = ChrW(b)
            If (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "0"c AndAlso c <= "9"c) OrElse "-_.~".IndexOf(c) > -1 Then
                objRet.Append(c)
            Else
                objRet.Append("%" + b.ToString("X2"))
            End If
        Next
        Return objRet.ToString()
    End Function

    ''' <summary>
    ''' True when the file is gone afterwards, including when it never existed.
    ''' </summary>
    Public Shared Function DeleteFile(ByVal szFile As String) As Boolean
        Try
            If System.IO.File.Exists(szFile) Then
                System.IO.File.Delete(szFile)
            End If
            Return System.IO.File.Exists(szFile) = False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The part after the last "/" or "\": "/files/a.txt" gives "a.txt".
    ''' </summary>
    Public Shared Function GetFileName(ByVal szPath As String) As String
        If szPath Is Nothing Then
            Return String.Empty
        End If
        Return szPath.Substring(szPath.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
    End Function

    ''' <summary>
    ''' Reads a US month/day/year date such as "3/13/2014" or "03/13/2014".
    ''' </summary>
    Public Shared Function StringToDate_USFormatString(ByVal szDate As String) As Date
        Dim dtRet As Date
        If Date.TryParseExact(Trim(szDate), New String() {"M/d/yyyy", "M/d/yy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtRet) Then
            Return dtRet
        End If
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Whole number in the text, or 0: " 1234 " gives 1234, "12a" gives 0.
    ''' </summary>
    Public Shared Function StringToLong(ByVal szValue As String) As Long
        Dim lRet As Long
        If Long.TryParse(Trim(szValue), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, lRet) Then
            Return lRet
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The given day at the time in the text: 13 Mar 2014 and "3:04 PM" give 13 Mar 2014 15:04.
    ''' A time that does not read gives the day at midnight.
    ''' </summary>
    Public Shared Function StringToTime(ByVal dtDate As Date, ByVal szTime As String) As Date
        Dim dtTime As Date
        If Date.TryParse(Trim(szTime), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.NoCurrentDateDefault, dtTime) Then
            Return dtDate.Date.Add(dtTime.TimeOfDay)
        End If
        Return dtDate.Date
    End Function

    Public Shared Sub CloseMemoryStream(ByRef objStream As System.IO.MemoryStream)
        If objStream Is Nothing = False Then
            Try
                objStream.Close()
                objStream.Dispose()
            Catch ex As Exception

            End Try
            objStream = Nothing
        End If
    End Sub

    Public Shared Sub CloseStreamReader(ByRef objReader As System.IO.StreamReader)
        If objReader Is Nothing = False Then
            Try
                objReader.Close()
                objReader.Dispose()
            Catch ex As Exception

            End Try
            objReader = Nothing
        End If
    End Sub

End Class
