''' <summary>
''' Collects report lines made of fixed-width text columns and outputs them to a printer, to an
''' on-screen report view, or to both. Callers build each cPrintLine with AddCol, queue it with
''' AddLine, and then call Print once. For the printer, each line's columns are padded and joined
''' into one left-justified text line, and the document is printed on a thread. For the screen, the
''' view is cleared, a bold centred title is written, and each line is redefined as one view column
''' per cPrintCol. Lines with no columns are skipped on both outputs.
''' </summary>
Public Class cPrintReportEngine

    Public Class cPrintLine
        Public m_arrCols As New ArrayList

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The order of AddCol calls is the left-to-right column order. A negative iLen or a
        ''' Nothing szText will make Print throw when it pads the text.
        ''' </summary>
        Public Sub AddCol(ByVal iLen As Integer, ByVal szText As String, ByVal eAlign As StringAlignment)
            m_arrCols.Add(New cPrintCol(iLen, szText, eAlign))
        End Sub

        Public Class cPrintCol
            Public m_iLen As Integer
            Public m_szText As String = String.Empty
            Public m_eAlign As StringAlignment

            Public Sub New(ByVal iLen As Integer, ByVal szText As String, ByVal eAlign As StringAlignment)
                m_iLen = iLen
                m_szText = szText
                m_eAlign = eAlign
            End Sub

        End Class

    End Class

    Private m_arrLines As New ArrayList

    Public Sub New()

    End Sub

    Public Sub AddLine(ByVal objLine As cPrintLine)
        m_arrLines.Add(objLine)
    End Sub

    Public Sub Print(ByVal objReport As CustomControl.ReportView, ByVal iPrinterNo As Integer, ByVal szTitle As String)
        Dim objDoc As cPrintDocument
        Dim objDocLine As cPrintDocLine
        Dim objline As cPrintLine
        Dim szTextLine As String

        ' A printer number of zero or less skips printing, so a caller can send the report to the
        ' screen alone.
        If iPrinterNo > 0 Then

            objDoc = New cPrintDocument
            objDoc.DocDesc = "EFTReport"
            objDoc.PrinterNo = iPrinterNo
            objDoc.SendLogo = False

            For Each objline In m_arrLines

                If objline.m_arrCols.Count > 0 Then

                    szTextLine = String.Empty

                    For Each objCol As cPrintLine.cPrintCol In objline.m_arrCols

                        ' PadRight only widens the text and never cuts it, so a text longer than
                        ' m_iLen pushes every later column to the right. The printer line ignores
                        ' m_eAlign, which only affects the screen view.
                        szTextLine &= objCol.m_szText.PadRight(objCol.m_iLen)

                    Next

                    objDocLine = New cPrintDocLine

                    objDocLine.AddLine(szTextLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)

                    objDoc.AddLine = objDocLine

                End If

            Next

            objDoc.PrintOnThread(gblOptions.szAppPath, gblOptions.cThisECR)

        End If

        ' This is independent of the printer branch, so when both a printer and a view are given,
        ' the same lines go to both.
        If objReport IsNot Nothing Then

            Dim szReportFontName As String

            szReportFontName = EposDatabase.cGlobalOptions.GetOption.m_ReportFontName

            objReport.ClearReport()

            Dim arrLine(0) As String

            arrLine(0) = szTitle

            ' The title uses a single 400-wide column at font size 10; every data line below
            ' replaces these column definitions with its own.
            objReport.ColInfo(1, New CustomControl.ReportViewCol(0, 400, StringAlignment.Near, 10, szReportFontName))
            objReport.AddLine(arrLine, String.Empty, 10, FontStyle.Bold, EposDatabase.cGlobalOptions.GetOption.JournalTextColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eCentreNormal10Bold, False)

            For Each objline In m_arrLines

                If objline.m_arrCols.Count > 0 Then

                    Dim iColNo As Integer = 1

                    arrLine = Nothing

                    For Each objCol As cPrintLine.cPrintCol In objline.m_arrCols

                        ' The array grows by one element per column. It is reset to Nothing
                        ' beforehand, so a short line does not keep cells from a longer line
                        ' before it.
                        ReDim Preserve arrLine(iColNo - 1)
                        arrLine(iColNo - 1) = objCol.m_szText

                        Dim szCol As String = "X"

                        ' The column width is measured on a run of m_iLen "X" characters in the
                        ' report font. With m_iLen of 0 or 1 the string stays "X", so the column
                        ' is one character wide.
                        szCol = szCol.PadRight(objCol.m_iLen, "X"c)

                        Dim iWidth As Single = objReport.GetCharWidth(szCol, -1, FontStyle.Regular)

                        objReport.ColInfo(iColNo, New CustomControl.ReportViewCol(-1, iWidth, objCol.m_eAlign, 8, szReportFontName))

                        iColNo += 1

                    Next

                    objReport.AddLine(arrLine, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal8)

                End If

            Next

            ' The redraw is requested once, after all lines have been added.
            objReport.SafeInvalidate()

        End If

    End Sub

End Class
