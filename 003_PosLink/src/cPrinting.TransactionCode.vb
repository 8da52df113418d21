' Prints a loyalty or table transaction code on a receipt printer and can expand the code into a
' QR text built from the matching interface's format template. Placeholders for location, company,
' POS location and the code are put into a lowercased copy of that format. When the caller passes
' no print document, one is created here and printed on a thread once it has lines. Otherwise the
' lines are added to the caller's document, which this routine does not print.
Imports EposDatabase.cInterfaces
Imports System.Drawing.Printing
Imports EposDatabase.cGlobalOptions.eGlobalOption
Imports EposDatabase.cPrinter
Imports EposDatabase.cTransactionLine
Imports System.ServiceProcess

Partial Public Class cPrinting

    Shared Sub PrintTransactionCode(ByRef objPrintDoc As cPrintDocument, _
                                 ByVal iReceiptPrinterNo As Integer, _
                                 ByVal objTrans As EposDatabase.cTransaction, _
                                 ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                 ByVal objThisEcr As EposDatabase.cECRRec, _
                                 ByVal szTransCode As String, _
                                 ByVal szLocationDesc As String, _
                                 ByVal eLineType As EposDatabase.cTransItem.eLineTypes)

        Dim blnCreatedDoc As Boolean = False


        Dim iLineCount As Integer = 0
        Dim szFormattedCode As String = szTransCode

        ' A missing or empty code prints nothing and creates no document.
        If szTransCode IsNot Nothing AndAlso szTransCode.Length > 0 Then

            Dim cInterfaces As New EposDatabase.cInterfaces
            Dim szQRFormat As String = String.Empty
            ' For any other line type the format stays empty, so the raw code is what gets printed
            ' as the formatted code.
            Select Case eLineType
                Case EposDatabase.cTransItem.eLineTypes.Loyalty
                    szQRFormat = (CType(cInterfaces.GetInterFace(eInterfaceType.Loyalty, gblOptions.szAppPath), EposDatabase.cInterfaces.c5LoyaltyInterface).QRCodeFormat)
                Case EposDatabase.cTransItem.eLineTypes.TableCode
                    szQRFormat = (CType(cInterfaces.GetInterFace(eInterfaceType.TableCode, gblOptions.szAppPath), EposDatabase.cInterfaces.cTableCodeInterface).QRCodeFormat)
            End Select


            If szQRFormat.Length > 0 Then

                ' Lowering the format lets placeholders match in any case, but it also lowercases
                ' the template's literal text. Substituted values keep their case, so "Q{{Code}}"
                ' with code "AB12" gives "qAB12".
                Dim szNewFormat As String = szQRFormat.ToLower

                If szNewFormat.IndexOf("{{locationcode}}") > -1 Then
                    szNewFormat = szNewFormat.Replace("{{locationcode}}", EposDatabase.cGlobalOptions.GetOption.LocationCode)
                End If

                If szNewFormat.IndexOf("{{companycode}}") > -1 Then
                    szNewFormat = szNewFormat.Replace("{{companycode}}", EposDatabase.cGlobalOptions.GetOption.CompanyCode)
                End If


                If szNewFormat.IndexOf("{{poslocation}}") > -1 Then
                    szNewFormat = szNewFormat.Replace("{{poslocation}}", CStr(objThisEcr.EcrLocation))
                End If

                ' The template is used only when it contains {{code}}. Without it, any other
                ' substitutions are discarded and szFormattedCode stays the raw code.
                If szNewFormat.IndexOf("{{code}}") > -1 Then
                    szFormattedCode = szNewFormat.Replace("{{code}}", szTransCode)
                End If

            End If
            If objPrintDoc Is Nothing Then
                objPrintDoc = New cPrintDocument
                objPrintDoc.DocDesc = "Transaction Code"
                objPrintDoc.PrinterNo = iReceiptPrinterNo
                blnCreatedDoc = True
            End If

            ' Both the raw and the formatted code are passed on, and the count it returns decides
            ' whether a new document is printed.
            iLineCount = AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.TransCode, True, 0.0, objCurrentClerk, szTransCode, szFormattedCode, objTrans, szLocationDesc, objThisEcr)

        End If

        ' Only a document created here, and only one that received lines, is printed here.
        If blnCreatedDoc AndAlso iLineCount > 0 Then
            objPrintDoc.PrintCount = 1
            objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
        End If

    End Sub

End Class
