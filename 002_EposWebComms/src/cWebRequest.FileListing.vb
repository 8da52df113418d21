' Fetches a directory listing page with DoGETRequest and turns each listed file into a cFileInfo
' holding name, size and timestamp. GetFiles cuts the page into one line per entry at the "<br>"
' tags. In each line it finds the time by the first colon, takes the date before it, the size
' after it and the name from the A HREF attribute. Accepted entries are appended to
' cGetFilesResult.m_arrFiles one at a time, while request failures are reported through m_bError
' and m_szError instead.
Imports EposDatabase
Imports System.Windows.Forms

Partial Public Class cWebRequest

    ''' <summary>
    ''' One listed file: its name, byte size, and the date and time shown in the listing.
    ''' </summary>
    Public Class cFileInfo
        Public m_szFileName As String
        Public m_lSize As Long
        Public m_dtDateTime As Date
    End Class

    ''' <summary>
    ''' m_bError is set only when the GET itself fails. A page with no usable lines returns without
    ''' error, with m_arrFiles still Nothing.
    ''' </summary>
    Public Class cGetFilesResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrFiles As cFileInfo()
    End Class

    ''' <summary>
    ''' The signature matches UpdateProgressBar, so that method can pass itself to Control.Invoke.
    ''' </summary>
    Private Delegate Sub DelegateUpdateProgressBar(ByVal objControl As System.Windows.Forms.ProgressBar, ByVal iVal As Integer)

    ''' <summary>
    ''' Parses an HTML listing in which entries are separated by "&lt;br&gt;", the last one ended
    ''' by "&lt;/p&gt;" where there is one. Lines without a ":" or without a positive size are
    ''' skipped. m_arrFiles stays Nothing when no entry qualifies.
    ''' </summary>
    Public Function GetFiles(ByVal szURL As String) As cGetFilesResult

        Dim objRet As New cGetFilesResult

        Dim objResp As cWebRequestResult = DoGETRequest(szURL, Nothing, "", "")

        If objResp.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

            If objResp.m_szData.Length > 0 Then

                Dim szFiles As String = objResp.m_szData

                ' Line breaks are removed, so entries are bounded only by the tags and a tag
                ' broken across lines is joined again.
                szFiles = szFiles.Replace(vbLf, "")
                szFiles = szFiles.Replace(vbCr, "")

                Dim p1 As Integer = 0
                While p1 >= 0

                    ' The match is case-sensitive, so "<BR>" does not split entries. Text after
                    ' the last "<br>" is parsed only up to a "</p>".
                    p1 = szFiles.IndexOf("<br>")
                    If p1 = -1 Then
                        p1 = szFiles.IndexOf("</p>")
                    End If

                    If p1 > -1 Then

                        Dim szLine As String = Mid(szFiles, 1, p1)

                        If szLine.Length > 0 Then

                            Dim szDate As String = String.Empty
                            Dim szTime As String = String.Empty
                            Dim szSize As String = String.Empty
                            Dim szName As String = String.Empty

                            Dim pSp As Integer = szLine.IndexOf(":")
                            If pSp > -1 Then
                                ' Positions follow from the 0-based colon index. With the colon at
                                ' 12, the time is the nine characters at 0-based 9 to 17, three
                                ' before the colon and five after. The date is the first nine
                                ' characters, everything before that time window.
                                szTime = Mid(szLine, pSp - 2, 9)
                                szDate = Mid(szLine, 1, pSp - 3)

                                ' The size starts six characters after the colon, past the minutes
                                ' and AM/PM marker. Cutting at the next "<" keeps pTag - 1
                                ' characters, which also drops the one character just before the
                                ' tag.
                                szSize = Mid(szLine, pSp + 7)
                                Dim pTag As Integer = szSize.IndexOf("<")
                                If pTag > -1 Then
                                    szSize = Mid(szSize, 1, pTag - 1)
                                End If

                                szTime = Trim(szTime)
                                szDate = Trim(szDate)
                                szSize = Trim(szSize)

                                Dim pN As Integer = szLine.IndexOf("<A HREF=")
                                If pN > -1 Then
                                    ' pN + 10 as a 1-based start skips the nine characters of <A
                                    ' HREF=" and the name then runs up to the closing quote before
                                    ' ">".
                                    szName = Mid(szLine, pN + 10)
                                    pTag = szName.IndexOf(Chr(34) + ">")
                                    If pTag > -1 Then
                                        szName = Mid(szName, 1, pTag)
                                    End If
                                End If

                                If szTime.Length > 0 Then
                                    If szFiles.Length > 0 Then
                                        Dim lSize As Long = cUtilities.StringToLong(szSize)
                                        ' Only entries whose size converts to a positive number
                                        ' are kept.
                                        If lSize > 0 Then

                                            Dim objFile As New cFileInfo
                                            ' The date text goes through a US-format parse, and
                                            ' the time text is then applied to that date.
                                            Dim dtDate As Date = cUtilities.StringToDate_USFormatString(szDate)

                                            objFile.m_dtDateTime = cUtilities.StringToTime(dtDate, szTime)
                                            objFile.m_lSize = lSize
                                            objFile.m_szFileName = cUtilities.GetFileName(szName)

                                            Dim iFiles As Integer = 0
                                            If objRet.m_arrFiles Is Nothing Then
                                                iFiles = 0
                                            Else
                                                iFiles = objRet.m_arrFiles.Length
                                            End If

                                            ' Grows the array by exactly one slot per accepted
                                            ' entry, so entries keep their listing order.
                                            ReDim Preserve objRet.m_arrFiles(iFiles + 1 - 1)
                                            objRet.m_arrFiles(iFiles) = objFile
                                        End If
                                    End If
                                End If

                            End If
                        End If
                        ' Mid is 1-based, so p1 + 5 starts just after the 4-character "<br>" or
                        ' "</p>".
                        szFiles = Mid(szFiles, p1 + 5)
                    End If
                End While

            End If

        Else
            objRet.m_bError = True
            objRet.m_szError = objResp.m_szError
        End If

        Return objRet
    End Function

End Class
