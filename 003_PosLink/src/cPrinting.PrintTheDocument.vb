' Shared helpers for the printing class: one routes a finished document to the printer, to email
' or to both, and the others build parts of a receipt. PrintTheDocument reports the outcome
' through a new cPrintResult; when printing is sent to a thread, the print branch does not set
' Printed or ErrorMessage. ConsolidatedItems filters a transaction's items before consolidating
' them. AddYourServerIs, AddClerkTillHeader and OutPutDRSLines each append lines to the document
' they are given, so the order in which they are called is the order of the lines on the receipt.
Imports EposDatabase
Partial Public Class cPrinting


    ''' <summary>
    ''' The result starts as a fresh cPrintResult, so any flag a branch does not set keeps its
    ''' default. The synchronous Print call passes iTrys through as its retry count, and its return
    ''' value becomes Printed.
    ''' </summary>
    Public Shared Function PrintTheDocument(ByVal objPrintDoc As cPrintDocument, ByVal bPrintOnThread As Boolean, ByVal eSendType As eNumSendType, ByVal szEmailAddress As String, ByVal objThisEcr As cECRRec, ByVal iTrys As Integer) As cPrintResult

        PrintTheDocument = New cPrintResult

        Select Case eSendType

            Case eNumSendType.ePrinter

                If bPrintOnThread = True Then
                    objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                Else
                    With PrintTheDocument
                        .Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, .ErrorMessage, iTrys)
                    End With
                End If

            ' Email is tried first. If it fails, EmailFailed is set and the document is printed
            ' instead, by the same thread or synchronous path as ePrinter.
            Case eNumSendType.eEmail

                If EmailDocument(gblOptions.szAppPath, objPrintDoc, szEmailAddress) = True Then
                    PrintTheDocument.Printed = True
                Else
                    PrintTheDocument.EmailFailed = True
                    If bPrintOnThread = True Then
                        objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                    Else
                        With PrintTheDocument
                            .Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, .ErrorMessage, iTrys)
                        End With
                    End If
                End If

            ' Printing always runs here, and emailing follows it. A successful email sets Printed
            ' to True whatever Print returned, and a failed email leaves the print result as it
            ' was.
            Case eNumSendType.ePrinterAndEmail

                If bPrintOnThread = True Then
                    objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                Else
                    With PrintTheDocument
                        .Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, .ErrorMessage, iTrys)
                    End With
                End If

                If EmailDocument(gblOptions.szAppPath, objPrintDoc, szEmailAddress) = False Then
                    PrintTheDocument.EmailFailed = True
                Else
                    PrintTheDocument.Printed = True
                End If

            ' Any send type not listed above is handled exactly like ePrinter.
            Case Else

                If bPrintOnThread = True Then
                    objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                Else
                    With PrintTheDocument
                        .Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, .ErrorMessage, iTrys)
                    End With
                End If

        End Select


    End Function


    ''' <summary>
    ''' Items that are Nothing are skipped, and each surviving item passes two filters before
    ''' reaching ProcessItem. CompleteItemBasket runs once, after every item has been processed.
    ''' </summary>
    Private Shared Function ConsolidatedItems(ByVal objTrans As cTransaction, ByVal bDontIncludeZeroValueItems As Boolean, ByVal dtBillItemsDate As Date) As cPluConsolidator

        'build up all the items and consolidate
        ConsolidatedItems = New cPluConsolidator(True, False, False, True, False, True)

        Dim bIsCompCode As Boolean
        Dim bShowLine As Boolean
        For Each objItem As cTransItem In objTrans.TransItems.Items


            If Not objItem Is Nothing Then

                ' Items with a positive CompCode are exempt from the zero-value filter below, so a
                ' zero-value comp item is still consolidated.
                If objItem.CompCode > 0 Then
                    bIsCompCode = True
                Else
                    bIsCompCode = False
                End If

                bShowLine = True

                'bill items for this bill print only ??
                If dtBillItemsDate.Year > 1900 Then
                    ' The bill-date filter applies only when the date's year is after 1900, so a
                    ' default Date (year 1) includes every item. The match must be exact: an item
                    ' whose LastBillPrintTime differs by even a second is left out.
                    If objItem.LastBillPrintTime <> dtBillItemsDate Then bShowLine = False
                End If

                If bShowLine = True Then
                    ' An item is dropped only if all four conditions hold: the caller asked to
                    ' drop zero-value items, the item's total is 0, the item is flagged to hide at
                    ' zero, and it is not a comp item.
                    If bDontIncludeZeroValueItems = True AndAlso objItem.TotalValue = 0 AndAlso objItem.DontShowOnReceiptIfZeroValue = True AndAlso bIsCompCode = False Then
                        bShowLine = False
                    End If
                End If

                If bShowLine = True Then
                    ConsolidatedItems.ProcessItem(objItem)
                End If

            End If


        Next
        ConsolidatedItems.CompleteItemBasket()



    End Function

    ''' <summary>
    ''' Near maps to left, Far to right, and Center or any other value to centre.
    ''' </summary>
    Private Shared Function ToJustify(ByVal eStringAl As System.Drawing.StringAlignment) As cPrintDocLine.enumJustify

        Select Case eStringAl

            Case System.Drawing.StringAlignment.Center
                ToJustify = cPrintDocLine.enumJustify.eCentre

            Case System.Drawing.StringAlignment.Far
                ToJustify = cPrintDocLine.enumJustify.eRight

            Case System.Drawing.StringAlignment.Near
                ToJustify = cPrintDocLine.enumJustify.eLeft

            Case Else
                ToJustify = cPrintDocLine.enumJustify.eCentre
        End Select

    End Function

    ''' <summary>
    ''' Nothing is added if clerk names are suppressed, if the "your server is" option is off, or if
    ''' no clerk name can be found.
    ''' </summary>
    Private Shared Sub AddYourServerIs(ByRef PrintDoc As cPrintDocument, ByVal objCurrentClerk As cClerkRec, ByVal objTrans As cTransaction, ByVal bUseTrackCreatedClerkNameForBillsReceipt As Boolean, ByVal bPrintYourServerIsOnReceipt As Boolean, ByVal bDontPrintClerkNameOnReceipts As Boolean)

        If bDontPrintClerkNameOnReceipts = True Then Exit Sub

        If bPrintYourServerIsOnReceipt = True Then
            Dim szClerk As String = String.Empty
            If Not objCurrentClerk Is Nothing Then
                szClerk = objCurrentClerk.ClerkNumberAndName
            End If

            If Not objTrans Is Nothing Then
                If bUseTrackCreatedClerkNameForBillsReceipt = True Then
                    ' The clerk who created the sale is looked up through the cache. If the lookup
                    ' returns Nothing, the current clerk's name is kept.
                    Dim objClrk As cClerkRec = New cClerk().FindCache(objTrans.ClerkCreatedSale)
                    If Not objClrk Is Nothing Then
                        szClerk = objClrk.ClerkNumberAndName
                    End If
                End If
            End If


            If szClerk.Length > 0 Then
                PrintDoc.AddBlankLine()
                Dim objPD As New cPrintDocLine
                objPD.AddFooter(cGlobalOptions.GetOption.YourServerIsTextLine1, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                PrintDoc.AddLine = objPD
                objPD = New cPrintDocLine
                objPD.AddFooter(cGlobalOptions.GetOption.YourServerIsTextLine2 & szClerk, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                PrintDoc.AddLine = objPD
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike AddYourServerIs, this always adds the header line. When clerk names are suppressed or
    ''' no clerk is found, the clerk part is passed as an empty string.
    ''' </summary>
    Private Shared Sub AddClerkTillHeader(ByRef PrintDoc As cPrintDocument, ByVal objCurrentClerk As cClerkRec, ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec, ByVal bUseTrackCreatedClerkNameForBillsReceipt As Boolean, ByVal bDontPrintClerkNameOnReceipts As Boolean)

        Dim szClerk As String = String.Empty
        Dim szDisplayClerk As String = String.Empty
        If bDontPrintClerkNameOnReceipts = False Then
            If Not objCurrentClerk Is Nothing Then
                szClerk = objCurrentClerk.Description
                szDisplayClerk = objCurrentClerk.ClerkNumberAndName
            End If

            If Not objTrans Is Nothing Then
                If bUseTrackCreatedClerkNameForBillsReceipt = True Then
                    Dim objClrk As cClerkRec = New cClerk().FindCache(objTrans.ClerkCreatedSale)
                    If Not objClrk Is Nothing Then
                        szClerk = objClrk.Description
                        szDisplayClerk = objClrk.ClerkNumberAndName
                    End If
                End If
            End If
        End If
        Dim szTill As String = String.Empty
        ' The till part is empty when no ECR record is supplied.
        If Not objThisEcr Is Nothing Then szTill = objThisEcr.Description

        Dim objPD As New cPrintDocLine
        objPD.AddClerkTillHeader(szClerk, szTill)
        PrintDoc.AddLine = objPD

    End Sub


    ''' <summary>
    ''' Only deposit lines that are not error-corrected and have a non-empty description are
    ''' printed. bFirst brackets the block with a single blank line before and after it, so two
    ''' deposits give blank, deposit, deposit, blank, and no qualifying deposits add nothing.
    ''' </summary>
    Private Shared Sub OutPutDRSLines(ByVal objCurrencySettings As cGlobalSettings.cCurrencySettings, ByVal objTrans As cTransaction, ByVal PrintDoc As cPrintDocument)

        Dim bFirst As Boolean = True

        For Each objLine As cTransItem In objTrans.TransItems.Items
            If Not objLine Is Nothing Then
                If objLine.ErrorCorrected = False Then
                    If objLine.LineType = cTransItem.eLineTypes.Deposit Then
                        If objLine.Description.Length > 0 Then
                            If bFirst = True Then PrintDoc.AddBlankLine() : bFirst = False
                            Dim objPD As New cPrintDocLine
                            objPD.AddDRSItem(objCurrencySettings.CurrencySymbol, objLine.Quantity, objLine.Description, objLine.TotalValue, False)
                            PrintDoc.AddLine = objPD
                        End If
                    End If
                End If
            End If
        Next

        ' bFirst is still True only if no deposit line was written, so the closing blank line
        ' appears only when the opening one did.
        If bFirst = False Then PrintDoc.AddBlankLine()
    End Sub


End Class
