' Builds receipt-printer slips for clerk time and attendance, employee points and value-card
' balances, gift card balance enquiries and Givex transactions, and queues them for printing. Each
' routine exits early when no receipt printer number is set. It then fills a cPrintDocument by
' assigning cPrintDocLine objects to its AddLine property, and ends with AddFooterLine and
' PrintOnThread. Routines that take a cPrintDocument create one only when the caller passes
' Nothing. PrintEmployeeSale and PrintEmployeeInfo print only a document they created themselves,
' while PrintGiftCardBalance and PrintGivex always print the document they end with. Employee
' print text is stored as segments separated by character code 30 and decoded through
' cTransaction.cPrintText.
Option Strict Off
Option Explicit On

Imports PosLink.mainModule
Imports EposDatabase
Imports EposDatabase.cRecordSet.FuncFlags
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cGlobalOptions

Partial Public Class cPrinting

    ''' <summary>
    ''' objCurrentClerk is only used for the receipt header. The clerk named on the slip and in the
    ''' footer is looked up from the record's own clerk ID, so one clerk can print another clerk's
    ''' slip.
    ''' </summary>
    Public Shared Sub PrintTAData(ByVal objRec As cTimeAttendanceRec, ByVal objThisEcr As cECRRec, ByRef objCurrentClerk As EposDatabase.cClerkRec)
        '-------------------------------------------------------------------
        ' Purpose: Prints out the Clerk Time & Attendance slip.
        '-------------------------------------------------------------------
        Dim objDoc As cPrintDocument
        Dim objLine As cPrintDocLine
        Dim objClerk As EposDatabase.cClerkRec
        Dim objReasonCodes As EposDatabase.cReasonCodes
        Dim objReasonCodeRec As EposDatabase.cReasonCodesRec

        ' A missing record, or an ECR with a receipt printer number of zero or below, ends the
        ' routine before any document is built.
        If objRec Is Nothing Then Exit Sub
        If objThisEcr.ReceiptPrinter <= 0 Then Exit Sub

        objDoc = New cPrintDocument
        objReasonCodes = New EposDatabase.cReasonCodes
        ' If the record's clerk ID is not in the clerk cache, FindCache's result fails the IsNot
        ' Nothing test and no slip is produced at all, including header and footer.
        objClerk = New EposDatabase.cClerk().FindCache(objRec.m_lClerkID)
        If objClerk IsNot Nothing Then
            objDoc.DocDesc = "Time Attendance"
            objDoc.PrinterNo = objThisEcr.ReceiptPrinter
            ' Both copy settings are fixed at 2 for every time and attendance slip; how
            ' cPrintDocument acts on them is decided inside that class.
            objDoc.NoOfCopies = 2
            objDoc.OnlyPrintCopyNo = 2

            Call PrintHeaderText(objDoc, cPrinting.ePrintType.eReceipt, objThisEcr, objCurrentClerk, False)

            ' The two global flag options are passed straight through and decide whether the clerk
            ' ID and the clerk name appear in the clerk/till header.
            Call AddClerkTillHeader(objDoc, objClerk, Nothing, objThisEcr, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ClerkOns_ID), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ClerkOns_Name))

            objDoc.AddBlankLine()

            '---------------------
            objLine = New cPrintDocLine
            objLine.AddLine(cUsrTxt.Txt("Time And Attendance"), cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objDoc.AddLine = objLine

            'Now add current stats
            '---------------------
            objDoc.AddBlankLine()
            objDoc.SendLogo = False

            ' Null employee code and name are replaced by empty strings so that the Length tests
            ' below cannot throw. An empty value simply leaves out its line.
            If objRec.m_szEmployeeCode Is Nothing Then objRec.m_szEmployeeCode = String.Empty
            If objRec.m_szEmployeeName Is Nothing Then objRec.m_szEmployeeName = String.Empty

            If objRec.m_szEmployeeCode.Length > 0 Then
                objLine = New cPrintDocLine
                objLine.AddLine(objRec.m_szEmployeeCode, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objDoc.AddLine = objLine
            End If

            If objRec.m_szEmployeeName.Length > 0 Then
                objLine = New cPrintDocLine
                objLine.AddLine(objRec.m_szEmployeeName, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objDoc.AddLine = objLine
            End If

            ' Only the clocked-on and clocked-off states add status lines. Any other state still
            ' gets the header, title, signature line and footer, but no times.
            Select Case objRec.m_eCurrentType
                Case cTimeAttendanceRec.eLogonLogOffType.eClockedOn
                    objLine = New cPrintDocLine
                    objLine.AddLine(objClerk.Description & " " & cUsrTxt.Txt("Clocked On"), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objDoc.AddLine = objLine

                    ' A job code of zero or below means no job, so the reason code cache is only
                    ' searched for positive codes. An unknown code is skipped silently.
                    If objRec.m_lJobCode > 0 Then
                        objReasonCodeRec = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eRCJobTypes, objRec.m_lJobCode)
                        If objReasonCodeRec IsNot Nothing Then
                            objLine = New cPrintDocLine
                            objLine.AddLine(EposDatabase.cUsrTxt.Txt("Job") & ": " & objReasonCodeRec.Description, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                            objDoc.AddLine = objLine
                        End If
                    End If

                    ' A year of 1900 or earlier is treated as "no clock-on time recorded". An
                    ' unset Date has year 1, so it fails this test and its line is left out.
                    If objRec.m_dtTimeOn.Year > 1900 Then
                        objLine = New cPrintDocLine
                        objLine.AddLine(cUsrTxt.Txt("Time On") & ": " & objRec.FormattedClockOn, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objDoc.AddLine = objLine
                    End If

                ' The clocked-off branch repeats the clocked-on lines and adds the off time and
                ' the time worked.
                Case cTimeAttendanceRec.eLogonLogOffType.eClockedOff
                    objLine = New cPrintDocLine
                    objLine.AddLine(objClerk.Description & " " & cUsrTxt.Txt("Clocked Off"), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objDoc.AddLine = objLine

                    If objRec.m_lJobCode > 0 Then
                        objReasonCodeRec = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eRCJobTypes, objRec.m_lJobCode)
                        If objReasonCodeRec IsNot Nothing Then
                            objLine = New cPrintDocLine
                            objLine.AddLine(EposDatabase.cUsrTxt.Txt("Job") & ": " & objReasonCodeRec.Description, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                            objDoc.AddLine = objLine
                        End If
                    End If

                    If objRec.m_dtTimeOn.Year > 1900 Then
                        objLine = New cPrintDocLine
                        objLine.AddLine(cUsrTxt.Txt("Time  On") & ": " & objRec.FormattedClockOn, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objDoc.AddLine = objLine
                    End If
                    'Time off is mandatory
                    objLine = New cPrintDocLine
                    ' The off time is printed without a year check because a clocked-off record is
                    ' expected to carry one.
                    objLine.AddLine(cUsrTxt.Txt("Time Off") & ": " & objRec.FormattedClockOff, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objDoc.AddLine = objLine

                    ' Time worked is derived from both times, so it is only printed when the on
                    ' time passed the same year check used above.
                    If objRec.m_dtTimeOn.Year > 1900 Then
                        objLine = New cPrintDocLine
                        objLine.AddLine(cUsrTxt.Txt("Time Worked") & ": " & objRec.FormattedHoursMinsWorked, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objDoc.AddLine = objLine
                    End If

            End Select

            objDoc.AddBlankLine()
            objDoc.AddBlankLine()

            objLine = New cPrintDocLine
            ' The signature line sits between pairs of blank lines, which leaves space on the
            ' paper for a handwritten signature.
            objLine.AddSignatureLine()
            objDoc.AddLine = objLine

            objDoc.AddBlankLine()
            objDoc.AddBlankLine()

            ' The "TA" tag passed to the footer distinguishes this slip from the "R" receipt-style
            ' footers used by the other routines in this file.
            objDoc.AddFooterLine(objClerk, objThisEcr, "TA")

            ' The slip is queued on a background print thread only when the document holds at
            ' least one line.
            If objDoc.Lines > 0 Then
                Call objDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends a points block and a value-card block for the sale's employee to objPrintDoc. A
    ''' document passed in is left for the caller to print; one created here is printed here. Nothing is
    ''' added when there is no receipt printer or no employee points line item.
    ''' </summary>
    Private Shared Sub PrintEmployeeSale(ByVal objTrans As cTransaction, ByVal szReceiptNo As String, ByVal objPrintDoc As cPrintDocument, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As cECRRec, ByVal iReceiptPrinterNo As Integer)
        '-------------------------------------------------------------------
        'Purpose: Prints otu employee and Car Balance
        '
        'Date; 25/04/02
        '-------------------------------------------------------------------
        Dim objEmp As cTransItem
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings
        Dim objLine As cPrintDocLine
        Dim objTotals As cTotals
        Dim objPointsTotals As cTotals
        Dim objPrintText As cTransaction.cPrintText
        Dim szarrLines As String()
        Dim dTotalBalance As Double
        Dim dCardBalance As Double
        Dim dNewCardBalance As Double
        Dim blnInternalPrintDocCreated As Boolean = False

        ' A printer number of zero or below, or a transaction with no employee points line item,
        ' ends the routine. In those cases nothing is created or printed.
        If iReceiptPrinterNo <= 0 Then Exit Sub

        objEmp = objTrans.GetLineItem(cTransItem.eLineTypes.eEmployeePoints)
        If objEmp Is Nothing Then Exit Sub

        ' The currency settings supply the symbol used both on a newly created document and in the
        ' value-card balance lines.
        objCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)

        'get media totals 
        objPointsTotals = objTrans.getMediaTotal(cMediaRec.eNumMediaTypes.ePoints, True, True)
        ' Points and value media totals are gathered separately. Each total's quantity decides on
        ' its own whether its block is printed, so a sale can show either block, both or neither.
        objTotals = objTrans.getMediaTotal(cMediaRec.eNumMediaTypes.eValue, True, True)


        If objPointsTotals.dQty <> 0 Then

            ' objPrintDoc is passed ByVal, so a document created here never reaches the caller.
            ' The flag records that this routine owns the document and must print it at the end.
            If objPrintDoc Is Nothing Then
                blnInternalPrintDocCreated = True
                objPrintDoc = New cPrintDocument
                objPrintDoc.DocDesc = "PrintEmployeeSale"
                objPrintDoc.PrinterNo = iReceiptPrinterNo
                objPrintDoc.CurrencyChar = objCurrencySettings.CurrencySymbol
            End If

            '------
            objLine = New cPrintDocLine
            objLine.BlankLine()
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            If objEmp.PrintText1.Length > 0 Then
                ' PrintText1 holds one or more encoded segments separated by character code 30,
                ' the ASCII record separator. Empty segments, such as one produced by a trailing
                ' separator, are skipped.
                szarrLines = objEmp.PrintText1.Split(ChrW(30))
                For Each xLine As String In szarrLines
                    If (Not ((xLine Is Nothing)) AndAlso xLine.Length > 0) Then
                        objPrintText = New cTransaction.cPrintText
                        ' Each segment decodes into its text plus double-width, double-height and
                        ' bold flags, which are passed straight to AddLine with centred
                        ' justification.
                        objPrintText.DecodeDataString(xLine)
                        objLine = New cPrintDocLine
                        objLine.AddLine(objPrintText.m_szText, cPrintDocLine.enumJustify.eCentre, objPrintText.m_bDBLWidth, objPrintText.m_bDBLHeight, objPrintText.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objLine
                    End If
                Next
            Else
                objLine = New cPrintDocLine
                ' When no custom print text is stored, the points description alone is printed as
                ' the block title.
                objLine.AddLine(objEmp.PointsDescription, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objLine
            End If

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            'Employee code - print employee code nad name
            objLine = New cPrintDocLine
            objLine.AddLine("Customer: " & objEmp.Description, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            '------ Print Receipt No

            If szReceiptNo.Length <> 0 Then
                objLine = New cPrintDocLine
                objLine.AddLine("Receipt No: " & szReceiptNo, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objLine
            End If

            objLine = New cPrintDocLine
            objLine.AddLine("Date and Time: " & cUtilities.FormatDateTime(Now), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            '------
            objLine = New cPrintDocLine
            objLine.AddLine("Employee Number: " & objEmp.CardNoUsed, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.BlankLine()
            objPrintDoc.AddLine = objLine

            ' The new points balance is the opening balance less the points used in this
            ' transaction. For example, an opening balance of 500 with 120 points used gives 380.
            dTotalBalance = objEmp.OpeningBalance - objTrans.getEmployeePointsUsedTotal(True)

            objLine = New cPrintDocLine
            ' The points figures are formatted with zero decimals, unlike the value-card figures,
            ' which go through FormatVal with the currency symbol.
            objLine.AddLine("Previous Balance: " & cUtilities.FormatNumber(objEmp.OpeningBalance, 0), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddLine("This Sale: " & cUtilities.FormatNumber(objTrans.getEmployeePointsUsedTotal(True), 0), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            '------
            objLine = New cPrintDocLine
            objLine.AddLine("New Balance: " & cUtilities.FormatNumber(dTotalBalance, 0), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

        End If

        '------- Cash Card Value Media

        If objTotals.dQty <> 0 Then

            ' This repeats the creation check so that the value block can start its own document
            ' when the points block did not run. When the points block already created one, it is
            ' reused and both blocks print as one document.
            If objPrintDoc Is Nothing Then
                blnInternalPrintDocCreated = True
                objPrintDoc = New cPrintDocument
                objPrintDoc.DocDesc = "PrintEmployeeSale"
                objPrintDoc.PrinterNo = iReceiptPrinterNo
                objPrintDoc.CurrencyChar = objCurrencySettings.CurrencySymbol
            End If

            objLine = New cPrintDocLine
            objLine.BlankLine()
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            ' PrintText2 is decoded in the same way as PrintText1 but titles the value-card block.
            ' ValueDescription is the fallback title.
            If objEmp.PrintText2.Length > 0 Then
                szarrLines = objEmp.PrintText2.Split(ChrW(30))
                For Each xLine As String In szarrLines
                    If (Not ((xLine Is Nothing)) AndAlso xLine.Length > 0) Then
                        objPrintText = New cTransaction.cPrintText
                        objPrintText.DecodeDataString(xLine)
                        objLine = New cPrintDocLine
                        objLine.AddLine(objPrintText.m_szText, cPrintDocLine.enumJustify.eCentre, objPrintText.m_bDBLWidth, objPrintText.m_bDBLHeight, objPrintText.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objLine
                    End If
                Next
            Else
                objLine = New cPrintDocLine
                objLine.AddLine(objEmp.ValueDescription, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objLine
            End If

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            'Employee code - print employee code nad name
            objLine = New cPrintDocLine
            objLine.AddLine("Customer: " & objEmp.Description, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            '------ Print Receipt No

            If szReceiptNo.Length <> 0 Then
                objLine = New cPrintDocLine
                objLine.AddLine("Receipt No: " & szReceiptNo, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objLine
            End If

            objLine = New cPrintDocLine
            objLine.AddLine("Date and Time: " & cUtilities.FormatDateTime(Now), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddLine("Employee Number: " & objEmp.CardNoUsed, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.BlankLine()
            objPrintDoc.AddLine = objLine

            dCardBalance = objEmp.CardBalance
            ' The new card balance is the stored card balance less the value media tendered in
            ' this sale. For example, 50.00 on the card with 12.50 spent leaves 37.50.
            dNewCardBalance = dCardBalance - objTotals.dValue

            objLine = New cPrintDocLine
            objLine.AddLine("Previous Balance: " & cUtilities.FormatVal(objCurrencySettings.CurrencySymbol, dCardBalance), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddLine("This Sale: " & cUtilities.FormatVal(objCurrencySettings.CurrencySymbol, objTotals.dValue), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            '------
            objLine = New cPrintDocLine
            objLine.AddLine("New Balance: " & cUtilities.FormatVal(objCurrencySettings.CurrencySymbol, dNewCardBalance), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine

        End If

        ' Only a document created in this routine gets a footer and is printed here. A document
        ' passed in is left for the caller to finish.
        If blnInternalPrintDocCreated Then
            objPrintDoc.AddFooterLine(objCurrentClerk, objThisEcr, "R")
            objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
        End If

    End Sub

    ''' <summary>
    ''' Unlike the employee routines, this prints even when the caller supplies the document. iType
    ''' chooses how the card number is shown, and eGiftCardType chooses where the gift card
    ''' description comes from.
    ''' </summary>
    Public Shared Sub PrintGiftCardBalance(ByVal szCardNo As String, ByVal objPrintDoc As cPrintDocument, ByVal dBalance As Double, ByVal dtExpireDate As Date, ByVal iReceiptPrinterNo As Integer, ByVal iType As Integer, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal eGiftCardType As FunctionFlags.cCheckGiftCardBalance.eGiftCardSystem, ByVal objThisEcr As cECRRec)
        '-------------------------------------------------------------------
        'Purpose: Prints out the gift card balance
        '-------------------------------------------------------------------
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings
        Dim objLine As cPrintDocLine

        If iReceiptPrinterNo <= 0 Then Exit Sub

        objCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)

        ' A document passed in keeps its existing DocDesc, printer and currency. Only a new one is
        ' given the balance-enquiry settings.
        If objPrintDoc Is Nothing Then
            objPrintDoc = New cPrintDocument
            objPrintDoc.DocDesc = "GiftCardBalance"
            objPrintDoc.PrinterNo = iReceiptPrinterNo
            objPrintDoc.CurrencyChar = objCurrencySettings.CurrencySymbol
        End If

        Call PrintHeaderText(objPrintDoc, cPrinting.ePrintType.eReceipt, objThisEcr, objCurrentClerk, False)

        ' Givex cards take their description from the Givex interface, and every other card system
        ' uses the global option. Either way, an empty description adds no heading or blank lines.
        Select Case eGiftCardType
            Case FunctionFlags.cCheckGiftCardBalance.eGiftCardSystem.eGivex
                Dim objGivex As cInterfaces.cGivexInterface

                objGivex = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eGivex)

                ' If the Givex interface cannot be obtained, the heading is skipped and the
                ' enquiry still prints.
                If (objGivex IsNot Nothing) Then
                    If objGivex.GiftCardDescription.Length > 0 Then
                        objPrintDoc.AddBlankLine()
                        objLine = New cPrintDocLine
                        objLine.AddHeader(objGivex.GiftCardDescription, False, False, False, cPrintDocLine.enumJustify.eCentre)
                        objPrintDoc.AddLine = objLine
                        objPrintDoc.AddBlankLine()
                    End If
                End If

            Case Else
                If cGlobalOptions.GetOption.GiftCardDescription.Length > 0 Then
                    objPrintDoc.AddBlankLine()
                    objLine = New cPrintDocLine
                    objLine.AddHeader(cGlobalOptions.GetOption.GiftCardDescription, False, False, False, cPrintDocLine.enumJustify.eCentre)
                    objPrintDoc.AddLine = objLine
                    objPrintDoc.AddBlankLine()
                End If
        End Select


        objLine = New cPrintDocLine
        objLine.BlankLine()
        objPrintDoc.AddLine = objLine

        objLine = New cPrintDocLine
        ' Date and time are built by hand with zero padding, giving day/month/year order and a
        ' 24-hour clock. For example, 9 hours 5 minutes 3 seconds prints as 09:05:03, whatever the
        ' culture settings are.
        objLine.AddGivexDateTime("Date: " & Date.Now.Day.ToString.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.PadLeft(2, "0"c) & "/" & Date.Now.Year.ToString, "Time: " & Date.Now.Hour.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.PadLeft(2, "0"c))
        objPrintDoc.AddLine = objLine

        objLine = New cPrintDocLine
        objLine.AddLine("Txn Type: Balance Enquiry", cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objLine

        objLine = New cPrintDocLine
        objLine.BlankLine()
        objPrintDoc.AddLine = objLine

        objLine = New cPrintDocLine
        ' iType 0 prints the full card number, 1 uses MaskCard, and 2 uses MaskCardShowLast4. Any
        ' other value adds no card number line, and the new line object is left unused.
        Select Case iType
            Case 0
                objLine.AddLine("Card #: " & szCardNo, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objLine

            Case 1
                objLine.AddLine("Card #: " & cUtilities.MaskCard(szCardNo), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objLine

            Case 2
                objLine.AddLine("Card #: " & cUtilities.MaskCardShowLast4(szCardNo), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objLine

        End Select

        ' The expiry line is left out for an unset date, using the same year-1900 test as the
        ' attendance slip. The date is converted to text by the default Date-to-String conversion,
        ' so its format follows the current culture.
        If dtExpireDate.Year > 1900 Then
            objLine = New cPrintDocLine
            objLine.AddLine("Expiry: " & dtExpireDate, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine
        End If

        objLine = New cPrintDocLine
        ' The balance is right-justified and formatted with the currency symbol from the global
        ' currency settings.
        objLine.AddLine("Gift Balance: " & FormatVal(objCurrencySettings.CurrencySymbol, dBalance), cPrintDocLine.enumJustify.eRight, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objLine

        objLine = New cPrintDocLine
        objLine.BlankLine()
        objPrintDoc.AddLine = objLine

        objLine = New cPrintDocLine
        ' "APPROVED" is printed unconditionally. The routine itself does not check the enquiry
        ' result, so callers should only invoke it for a successful balance response.
        objLine.AddLine("APPROVED", cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objLine

        objPrintDoc.AddFooterLine(objCurrentClerk, objThisEcr, "R")
        objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)

    End Sub

    ''' <summary>
    ''' The caller supplies the finished Givex receipt body as a list of cPrintDocLine objects. This
    ''' routine wraps it with the standard header, the Givex description, and a footer, then prints.
    ''' </summary>
    Public Shared Sub PrintGivex(ByVal objPrintDoc As cPrintDocument, ByVal arrPrintDocLines As ArrayList, ByVal iReceiptPrinterNo As Integer, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As cECRRec)
        Dim objLine As cPrintDocLine
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings
        Dim objGivex As cInterfaces.cGivexInterface

        ' A missing or empty line list ends the routine before any document or header is created,
        ' so no empty Givex slip is ever printed.
        If iReceiptPrinterNo <= 0 OrElse arrPrintDocLines Is Nothing OrElse arrPrintDocLines.Count = 0 Then Exit Sub

        objCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)

        If objPrintDoc Is Nothing Then
            objPrintDoc = New cPrintDocument
            objPrintDoc.PrinterNo = iReceiptPrinterNo
            objPrintDoc.CurrencyChar = objCurrencySettings.CurrencySymbol
        End If

        Call PrintHeaderText(objPrintDoc, cPrinting.ePrintType.eReceipt, objThisEcr, objCurrentClerk, False)

        objGivex = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eGivex)

        ' The Givex heading is added only when the interface is available and its description is
        ' non-empty.
        If (objGivex IsNot Nothing) Then
            If objGivex.GiftCardDescription.Length > 0 Then
                objPrintDoc.AddBlankLine()
                objLine = New cPrintDocLine
                objLine.AddHeader(objGivex.GiftCardDescription, False, False, False, cPrintDocLine.enumJustify.eCentre)
                objPrintDoc.AddLine = objLine
                objPrintDoc.AddBlankLine()
            End If
        End If


        'Now loop through the arraylist and add them to the PrintDocument  
        For Each objLine In arrPrintDocLines
            objPrintDoc.AddLine = objLine
        Next

        ' DocDesc is set after the lines are added, and it overwrites any description already on a
        ' document the caller passed in.
        objPrintDoc.DocDesc = "Givex"

        objPrintDoc.AddFooterLine(objCurrentClerk, objThisEcr, "R")

        objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)

    End Sub

    ''' <summary>
    ''' objPrintDoc is ByRef here, so a document created in this routine is also handed back to the
    ''' caller. That document is then printed here as well. A document the caller supplied is only
    ''' filled, not printed.
    ''' </summary>
    Public Shared Sub PrintEmployeeInfo(ByRef objPrintDoc As cPrintDocument, ByVal objEmployee As cTransItem, ByVal iReceiptPrinterNo As Integer, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As cECRRec)
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings
        Dim objLine As cPrintDocLine
        Dim szarrLines() As String
        Dim iLineCount As Integer = 0
        Dim blnInternalPrintDocCreated As Boolean = False
        If iReceiptPrinterNo <= 0 Then Exit Sub
        objCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)
        If objPrintDoc Is Nothing Then
            objPrintDoc = New cPrintDocument
            objPrintDoc.DocDesc = "Employee Statement"
            objPrintDoc.PrinterNo = iReceiptPrinterNo
            objPrintDoc.CurrencyChar = objCurrencySettings.CurrencySymbol
            blnInternalPrintDocCreated = True
        End If

        ' ItemFlag1 packs option bits. ConvertDecimalToFlag unpacks them into the two named
        ' Booleans, and the remaining positions are passed literal False. Those two Booleans
        ' decide whether the "Available" points and value lines are shown.
        Dim lFlag As Long = objEmployee.ItemFlag1
        Dim bUseValueMedia, setEmpPoints As Boolean
        cRecordset.ConvertDecimalToFlag(lFlag, bUseValueMedia, setEmpPoints, False, False, False, False, False, False, False, False, False, False, False, False, False, False)

        objLine = New cPrintDocLine
        objLine.AddLine(objEmployee.Description, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objLine
        ' iLineCount counts only the bold summary lines (description, balances and available
        ' amounts), not blank lines or decoded print-text lines.
        iLineCount += 1

        objPrintDoc.AddBlankLine()

        ' Print text uses the same encoding as in PrintEmployeeSale: segments separated by
        ' character code 30, with empty segments skipped. PointsDescription is the fallback title
        ' when none is stored.
        If objEmployee.PrintText1.Length > 0 Then
            szarrLines = objEmployee.PrintText1.Split(ChrW(30))
            For Each szLine As String In szarrLines
                If (Not ((szLine Is Nothing)) AndAlso szLine.Length > 0) Then
                    Dim objPrintText As New cTransaction.cPrintText
                    objPrintText.DecodeDataString(szLine)
                    objLine = New cPrintDocLine
                    objLine.AddLine(objPrintText.m_szText, cPrintDocLine.enumJustify.eCentre, objPrintText.m_bDBLWidth, objPrintText.m_bDBLHeight, objPrintText.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objPrintDoc.AddLine = objLine
                End If
            Next
        Else
            objLine = New cPrintDocLine
            objLine.AddLine(objEmployee.PointsDescription, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine
        End If

        objLine = New cPrintDocLine
        ' The points balance is the raw OpeningBalance concatenated without any number formatting.
        ' The value balances below go through FormatNumber with two decimals.
        objLine.AddLine(objEmployee.PointsDescription & " Balance: " & objEmployee.OpeningBalance, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objLine
        iLineCount += 1

        ' The available points line appears only when the unpacked points flag is set. It shows
        ' BonusPoints rather than a figure derived from the balance.
        If setEmpPoints Then
            objLine = New cPrintDocLine
            objLine.AddLine(objEmployee.PointsDescription & " Available: " & objEmployee.BonusPoints, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine
            iLineCount += 1
        End If

        objPrintDoc.AddBlankLine()

        If objEmployee.PrintText2.Length > 0 Then
            szarrLines = objEmployee.PrintText2.Split(ChrW(30))
            For Each szLine As String In szarrLines
                If (Not ((szLine Is Nothing)) AndAlso szLine.Length > 0) Then
                    Dim objPrintText As New cTransaction.cPrintText
                    objPrintText.DecodeDataString(szLine)
                    objLine = New cPrintDocLine
                    objLine.AddLine(objPrintText.m_szText, cPrintDocLine.enumJustify.eCentre, objPrintText.m_bDBLWidth, objPrintText.m_bDBLHeight, objPrintText.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objPrintDoc.AddLine = objLine
                End If
            Next
        Else
            objLine = New cPrintDocLine
            objLine.AddLine(objEmployee.ValueDescription, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine
        End If

        objLine = New cPrintDocLine
        ' The value balance comes from CardBalance, and the optional "Available" line below shows
        ' TotalValue. These are two separate stored figures, not one calculated from the other.
        objLine.AddLine(objEmployee.ValueDescription & " Balance: " & cUtilities.FormatNumber(objEmployee.CardBalance, 2), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objLine
        iLineCount += 1

        If bUseValueMedia Then
            objLine = New cPrintDocLine
            objLine.AddLine(objEmployee.ValueDescription & " Available: " & cUtilities.FormatNumber(objEmployee.TotalValue, 2), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objLine
            iLineCount += 1
        End If

        ' A footer is added and printing is queued only for a document this routine created, and
        ' only when at least one summary line was counted.
        If blnInternalPrintDocCreated AndAlso iLineCount > 0 Then
            objPrintDoc.AddFooterLine(objCurrentClerk, objThisEcr, "R")

            objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
        End If

    End Sub

End Class
