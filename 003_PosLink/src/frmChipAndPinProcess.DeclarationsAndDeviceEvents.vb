' Holds the chip-and-pin form's nested helper types, enums and delegate signatures, and handles
' events raised by its payment device objects. Each device handler turns status, question, print
' or result events into label text, button sets, printed documents or entries in m_objResult.
' Cancel and abort buttons are shown only when m_objDevice.DisableCancelTransaction is False, and
' merchant receipts are offered or printed according to m_objDevice.PromptForEFTMerchantReceipt.
' Successful results close the form with DialogResult.OK, while failures record the error, log it
' and leave the form open with a timed OK button. Keypad control events complete
' m_objKeyPadResult, which releases whichever thread is blocked in KeyPadDialogResult.Wait.
Option Explicit On
Option Strict On

Imports PosLink
Imports EposDatabase
Imports CustomControl
Imports SagePayGuardianHosp
Imports EposComms
Imports Speech.Synthesis
Imports NWMLModule
Imports WorldPayHosp
Imports EposWebComms
Imports System.Threading
Imports zxing
Imports System.Drawing.Text
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports SoapApis
Imports System.ServiceProcess
Imports System.Net.WebSockets
Imports Newtonsoft.Json.Schema
Imports WindowsServices
Imports System.Net.Sockets
Imports WindowsServices.cTCPServer

Namespace Global.PosLink
Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Private Classes"


    ''' <summary>
    ''' Individual Receipt Line Data
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ReceiptDataRec
        ''' <summary>
        ''' Only one line kind exists, so every decoded or encoded line carries eText (0) unless the
        ''' JSON holds another integer.
        ''' </summary>
        Public Enum eLineType
            eText
        End Enum

        ''' <summary>
        ''' Values run from 0 upward in declaration order, so eNone is 0 and eCentre is 3; these
        ''' integers are what SendString writes and Decode reads.
        ''' </summary>
        Public Enum eJustify
            eNone
            eLeft
            eRight
            eCentre
        End Enum


        ''' <summary>
        ''' Field names are the public contract for Decode and SendString; each maps to a fixed JSON
        ''' key.
        ''' </summary>
        Public m_szText As String
        Public m_bBold As Boolean
        Public m_bDblWidth As Boolean
        Public m_bDblHeight As Boolean
        Public m_bUnderLine As Boolean
        Public m_eLineType As eLineType
        Public m_eJustification As eJustify

        Public Sub New()
        End Sub


        ''' <summary>
        ''' Update Object from JSON 
        ''' </summary>
        ''' <param name="szLine">Base64 Encoded JSON object</param>
        ''' <remarks></remarks>
        Public Sub Decode(ByVal szLine As String)
            ' The incoming line is Base64 text wrapping a JSON object, so it is decoded to plain
            ' JSON before parsing.
            Dim szData As String = cUtilities.FromBase64String(szLine)

            Dim objJSON As New cSimpleJSONRead(szData)

            ' decode line data
            m_eLineType = CType(objJSON.GetInteger("lineType"), ReceiptDataRec.eLineType)
            ' CType on an integer does not check the value against the enum, so an unknown number
            ' such as 7 is stored as-is rather than rejected.
            m_eJustification = CType(objJSON.GetInteger("justification"), ReceiptDataRec.eJustify)
            m_bBold = objJSON.GetBool("IsBold")
            m_bDblWidth = objJSON.GetBool("IsDblWidth")
            m_bDblHeight = objJSON.GetBool("IsDblHeight")
            m_bUnderLine = objJSON.GetBool("IsUnderLine")
            m_szText = objJSON.GetString("lineText")

        End Sub

        ''' <summary>
        ''' Encoded JSON object 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SendString() As String
            Get
                ' Builds the JSON by string concatenation with the same keys that Decode reads;
                ' the result is plain JSON, not Base64.
                Dim szMsg As String = ""

                ' encode line data
                szMsg &= "{"

                ' Enum values are written as their integer form, for example eCentre becomes "3".
                szMsg &= cUtilities.AddJSONField("lineType", CStr(CInt(m_eLineType)), False, True)
                szMsg &= cUtilities.AddJSONField("justification", CStr(CInt(m_eJustification)), False, True)
                ' Booleans go through CStr, giving "True" or "False".
                szMsg &= cUtilities.AddJSONField("IsBold", CStr(m_bBold), False, True)
                szMsg &= cUtilities.AddJSONField("IsDblWidth", CStr(m_bDblWidth), False, True)
                szMsg &= cUtilities.AddJSONField("IsDblHeight", CStr(m_bDblHeight), False, True)
                szMsg &= cUtilities.AddJSONField("IsUnderLine", CStr(m_bUnderLine), False, True)
                ' lineText is the last field, and its flag arguments differ from the earlier
                ' fields.
                szMsg &= cUtilities.AddJSONField("lineText", m_szText, True, False)

                szMsg &= "}"

                Return szMsg
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Object to pass to display keypad thread
    ''' </summary>
    ''' <remarks></remarks>
    Private Class KeyPadDialogResult
        ''' <summary>
        ''' Sizes captured at construction; none of this class's own methods read them.
        ''' </summary>
        Public m_objOrigSize As Size
        Public m_objOrigKeypadSize As Size
        ''' <summary>
        ''' Signalled once by Complete and waited on once by Wait, which then closes and clears it.
        ''' </summary>
        Public m_objKeyPadWait As Threading.AutoResetEvent

        Public m_szVal As String
        Public m_bCancel As Boolean

        Public Sub New(ByVal origSize As Size, ByVal objKeypadSize As Size)
            m_objOrigSize = origSize
            m_objOrigKeypadSize = objKeypadSize

            m_objKeyPadWait = New Threading.AutoResetEvent(False)
        End Sub
        ''' <summary>
        ''' Called from the keypad Enter and Cancel handlers on the UI side; stores the outcome
        ''' before setting the event so the waiting thread sees both values.
        ''' </summary>
        Public Sub Complete(ByVal szVal As String, ByVal bCancel As Boolean)
            m_szVal = szVal
            m_bCancel = bCancel
            m_objKeyPadWait.Set()
        End Sub
        ''' <summary>
        ''' Blocks the calling thread until Complete runs, then releases the event. Because the
        ''' event is closed and set to Nothing afterwards, each instance serves a single prompt; a
        ''' second Wait or Complete would hit a Nothing reference.
        ''' </summary>
        Public Function Wait() As String
            m_szVal = ""
            m_objKeyPadWait.WaitOne()

            m_objKeyPadWait.Close()
            m_objKeyPadWait = Nothing

            ' Only the entered text is returned; the cancel flag stays in m_bCancel for the caller
            ' to read from the object.
            Wait = m_szVal
        End Function
    End Class

    ''' <summary>
    ''' Button text and the action it triggers
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ButtonTextAction
        ''' <summary>
        ''' Pairs a caption with the action the dialog performs when that button is pressed; lists
        ''' of these feed SafeShowDialogButton.
        ''' </summary>
        Public m_szButtonText As String
        Public m_eButtonAction As eEnumButtonAction

        Public Sub New(ByVal szText As String, ByVal eAction As eEnumButtonAction)
            m_szButtonText = szText
            m_eButtonAction = eAction
        End Sub
    End Class

    ''' <summary>
    ''' reply object
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ReprintEFTReceiptResult
        Public m_bError As Boolean
        Public m_szError As String


        Public Sub New()
            ' Starts as an empty string rather than Nothing, so callers can test its length
            ' without a null check.
            m_szError = String.Empty
        End Sub
    End Class
#End Region

#Region "Declarations"

    ''' <summary>
    ''' Order to display the receipt types 
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ReceiptType
        ''' <summary>
        ''' Implicit numbering continues from 0, so MERCHANT is 1 and DOCUMENT is 2.
        ''' </summary>
        CUSTOMER = 0
        MERCHANT
        DOCUMENT
    End Enum

    Public Enum SAGEPAY_GUARDIAN_TASKTYPE
        TASK_UPLOADOFFLINETRANSACTIONS = 0
        TASK_DOTIMSCALL = 1
        TASK_CLOSEBATCH = 2
    End Enum

    Public Enum SAGEPAY_REPORTHOOK_REPORTTYPE
        REPORTHOOK_RT_ZREPORT = 0
        REPORTHOOK_RT_XREPORT = 1
    End Enum

    ''' <summary>
    ''' Numbering skips 16, so a member added after eClickOK without an explicit value would take
    ''' 16, not 19.
    ''' </summary>
    Private Enum eEnumButtonAction
        eStandard = 0
        eAbortTransaction = 1
        eRebootButton = 2
        eOKButton = 3
        eCancel = 4
        eConfirmSignature = 5
        eDuplicateTransacrion = 6
        eCancelTransaction = 7
        ePrintCustomerReceipt = 8
        ePrintMerchantReceipt = 9
        eCallAuthCentre = 10
        eForceTransaction = 11
        eCheckFailed = 12
        eeServiceButton = 13
        eAbortWPTransaction = 14
        eClickOK = 15
        eQuestion = 17
        eUserMessageOK = 18
        eKeyPad = 19
        eSafeShowButtonPrompt = 20
        eSafeShowAlphaPrompt = 21
    End Enum

    ''' <summary>
    ''' The kind of text an entry keyboard takes.
    ''' </summary>
    Private Enum eKeyBoardTextType
        eUpperAlpha
    End Enum

    ''' <summary>
    ''' The small values 0 to 4 and the 9991 to 9999 range are separate groups; 9996 is not
    ''' assigned.
    ''' </summary>
    Public Enum eInstructionType
        DisplayMessage = 0
        AskQuestion = 1
        GetValue = 2
        PrintData = 3
        DisplayMessageWithOkButton = 4
        TransactionSent = 9991
        TransactionProcessed = 9992
        PATEnquiry = 9993
        ShowButtonPrompt = 9994
        CardPresented = 9995
        ReceiptData = 9997
        ReportResult = 9998
        TransactionResult = 9999
    End Enum

    Public Enum eNumZFunctions
        eNone = 0
        eActivateReader = 11
        eDeActivateReader = 12
        eReadTrack2Data = 15
    End Enum

    ''' <summary>
    ''' Values 1 and 4 are not assigned.
    ''' </summary>
    Private Enum eOciusOperation
        eLogon = 0
        eLogoff = 2
        eSendTRecord = 3
        eSendZRecord = 5
        eRequestInfo = 6
        eRequestLastMessage = 7
    End Enum

    Private Enum ePayScenceEFTOperation
        eNone = 0
        eSendTransaction = 1
        GetReport = 2
    End Enum

    Public Enum ePaySenseReports
        eBanking = 0
        eEod = 1
        eXbal = 2
        eZbal = 3
    End Enum

    Public Enum eSagePayGetValueType
        Numeric = 0
        AlphaNumeric = 1
        Currency = 2
    End Enum

    Public Enum eSagePayTransType
        INT_TT_SALE = 0
        INT_TT_REFUND = 1
        INT_TT_PREAUTH = 2
        INT_TT_FINALAUTH = 3
        INT_TT_PREAUTHPARTIAL = 4
        INT_TT_FINALAUTHADVISE = 5
        INT_TT_SALEWITHCASH = 6
        INT_TT_ACCOUNTVERIFCATION = 7
    End Enum

    ''' <summary>
    ''' Holds an index string together with its description text.
    ''' </summary>
    Private Class cIndexDescription
        Public m_szIndex As String
        Public m_szDescription As String



        Public Sub New(ByVal szIndex As String, ByVal szDesc As String)
            m_szIndex = szIndex
            m_szDescription = szDesc

        End Sub
    End Class

    ''' <summary>
    ''' Delegate signatures for the form's helpers. Any method bound to one of them must keep an
    ''' identical parameter list and return type, so a change to a helper's parameters needs its
    ''' delegate changed too.
    ''' </summary>
    Private Delegate Sub DelegateClearOciusButtons()
    Private Delegate Sub DelegateCloseDevices()
    Private Delegate Function DelegateGetDoJoTID(ByVal objTerminalRes As cDojoApiRequests.GetTerminalsResult) As cDojoApiRequests.TerminalRec
    Private Delegate Function DelegateGetGuestPayDeviceTID(ByVal objTerminalRes As cGuestPayRequests.GetApplicableDevicesResult) As cGuestPayRequests.GuestPayDevice
    Private Delegate Function DelegateGetPaymentSenseTID(ByVal objTerminalRes As cPaymentSenseRequests.cGetTerminalsResult) As cPaymentSenseRequests.cTerminalRec
    Private Delegate Function DelegateInstallEFT(ByVal eInstallType As frmInstallSoftware.eInstallType, ByVal bReboot As Boolean) As Boolean
    Private Delegate Function DelegateSafeHandleSage(ByVal iMessage As eInstructionType, ByVal eValueType As eSagePayGetValueType, ByVal iMaxValueLength As Integer, ByVal iMinValueLength As Integer, ByVal szMessage1 As String, ByVal szMessage2 As String, ByVal szMessage3 As String, ByVal szMessage4 As String, ByVal szRespomseMessage As String, ByVal szItemData As String, ByVal szIP As String, ByVal iEftNo As Integer) As String
    Private Delegate Sub DelegateSafeRefresh()
    Private Delegate Sub DelegateSafeSetKeyPadVisible(ByVal bVisible As Boolean)
    Private Delegate Sub DelegateSafeSetKeyPadVisibleWithTimeout(ByVal bVisible As Boolean, ByVal iTimeOut As Integer, ByVal iTimeOutButtonCol As Integer, ByVal iTimeOutButtonRow As Integer)
    Private Delegate Sub DelegateSafeShowAlphaPrompt(ByVal szTitle As String, ByVal szPrompt As String, ByVal iTimeOut As Integer, ByVal iMaxValueLength As Integer)
    Private Delegate Sub DelegateSafeShowButton(ByVal szText As String, ByVal eActionType As eEnumButtonAction)
    Private Delegate Sub DelegateSafeShowButtonPrompt(ByVal szTitle As String, ByVal szPrompt As String, ByVal iTimeOut As Integer, ByVal eDefaultButton As eButtonSelected, ByVal arrButtonText As String())
    Private Delegate Sub DelegateSafeShowCallAuthCentreButton()
    Private Delegate Sub DelegateSafeShowDialogButton(ByVal szTitle As String, ByVal szLabelText As String, ByVal iTimeOut As Integer, ByVal arrButtons As List(Of ButtonTextAction))
    Private Delegate Sub DelegateSafeShowDuplicateTransButton(ByVal iTimeOut As Integer)
    Private Delegate Sub DelegateSafeShowForceDuplicateButton()
    Private Delegate Sub DelegateSafeShowKeypad(ByVal iDp As Integer, ByVal iMaxEntryLength As Integer, ByVal iMaxValue As Integer, ByVal szTitle As String, ByVal iTimeOut As Integer)
    Private Delegate Sub DelegateSafeShowPrintCustomerReceipt(ByVal szText As String, ByVal eActionType As eEnumButtonAction)
    Private Delegate Sub DelegateSafeShowPrintMerchantReceipt(ByVal szTitle As String, ByVal eAction As eEnumButtonAction)
    Private Delegate Sub DelegateSafeShowSignatureButton(ByVal szTitle As String, ByVal iTimeOut As Integer)
    Private Delegate Function DelegateSelectRefundReference(ByVal objTrans As cTransaction, ByVal dValue As Decimal) As cGuestPayRequests.GuestPayMaxRefundAmount
    Private Delegate Sub DelegateSetOrigLocation()
    Private Delegate Sub DelegateShowAbortButton()
    Private Delegate Sub DelegateShowCancelButton()
    Private Delegate Sub DelegateShowCancelTransactionButton()
    Private Delegate Sub DelegateShowCheckTransactionButton()
    Private Delegate Sub DelegateShowContinueButton()
    Private Delegate Sub DelegateShowEFTNotAllowedButtons()
    ''' <summary>
    ''' Takes a title, message, timeout, up to four button captions and a default, and returns the
    ''' button pressed.
    ''' </summary>
    Private Delegate Function DelegateShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal szButton1Txt As String, ByVal szButton2Txt As String, ByVal szButton3Txt As String, ByVal szButton4Txt As String, ByVal eDefaultButton As eButtonSelected) As eButtonSelected
    Private Delegate Sub DelegateShowOKButton(ByVal iTimeOut As Integer)
    Private Delegate Sub DelegateShowOciusButtons(ByVal objReply As cOciusStatusRec, ByVal szTraceMsg As String)
    Private Delegate Sub DelegateShowOnQuestionButtons(ByVal arrButtons As ArrayList, ByVal szTitle As String, ByVal szPrompt As String, ByVal iQuestionID As Integer)
    Private Delegate Sub DelegateShowPayScenceButtons(ByVal objButtons As cGetPayScenceResult.cQuestionMsg)
    Private Delegate Sub DelegateShowRetryAbortButtons(ByVal iTimeOut As Integer)
    Private Delegate Sub DelegateShowTimeOutButton(ByVal bShow As Boolean, ByVal iNumClicksToCancel As Integer)
    Private Delegate Sub DelegateShowTimeOutButtons()
    Private Delegate Sub DelegateShowWorldPayAbortButton(ByVal eCommand As cWorldPayHosp.StatusEventArgs.eCommand)
    Private Delegate Sub DelegateShowWorldPayButtons(ByVal objReply As cWorldPayStatusRec)
    Private Delegate Sub DelegateShoweServiceAskPrintErrorButtons(ByVal e As ceServiceEFT.EftPrintArgs)
    Private Delegate Sub DelegateShoweServiceButtons(ByVal e As ceServiceEFT.EftPromptArgs)
    Private Delegate Sub DelegateShoweServicePrintErrorButtons(ByVal objDoc As cPrintDocument, ByVal e As ceServiceEFT.EftPrintArgs, ByVal szError As String)
    Private Delegate Sub DelegateUpdateLabel(ByVal szTitle As String, ByVal szText As String)







#End Region



    ''' <summary>
    ''' Get event from adyen that the card is inserted.
    ''' We can now turn off the cancel button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_objAdyenNotifications_onMsg(ByVal sender As Object, ByVal e As cWebSocket.WebStocketEventArgs) Handles m_objAdyenNotifications.onMsg
        ' Any exception while parsing or updating ends the handler without changing the label
        ' further.
        Try
            If m_objAdyenRequest IsNot Nothing Then
                ' Every incoming notification restarts the pending request's timeout, so a
                ' terminal that keeps reporting progress is not timed out.
                m_objAdyenRequest.ResetTimeout()
            End If

            ' Notifications are processed when no request exists or before its final result
            ' arrives; later display messages are ignored so they cannot overwrite the result
            ' screen.
            If m_objAdyenRequest Is Nothing OrElse Not m_objAdyenRequest.m_bTransactionResultReceived Then
                Dim objJSON As New cSimpleJSONRead(e.m_szData)
                Dim objMsg As New cAdyenRequests.cPredefinedContent

                ' DisplayOutput is an array; m_iMaxArray gives its last index.
                Dim objField As cSimpleJSONRead.cFieldRec = objJSON.GetValue("SaleToPOIRequest.DisplayRequest.DisplayOutput")

                If objField IsNot Nothing Then
                    If objField.m_iMaxArray > -1 Then
                        For iIndex As Integer = 0 To objField.m_iMaxArray
                            Dim szData As String = objJSON.GetString(objField.m_szField, iIndex, "OutputContent.PredefinedContent.ReferenceID")
                            ' All elements are decoded into the same objMsg, so the event
                            ' displayed depends on what Decode leaves after the last element.
                            objMsg.Decode(szData)
                        Next
                    End If
                End If

                If objMsg.m_szEvent = "CARD_INSERTED" Then
                    ' Once the card is in, the buttons are cleared so the cancel button is no
                    ' longer offered.
                    SafeClearOciusButtons()
                End If

                If objMsg.m_szEvent = "TENDER_CREATED" Then
                    objMsg.m_szEvent = "Waiting For Card"
                End If

                If objMsg.m_szEvent.Length > 0 Then
                    ' Underscores become spaces for display, so "CARD_INSERTED" shows as "CARD
                    ' INSERTED".
                    SafeUpdateLabel("Adyen", objMsg.m_szEvent.Replace("_", " "))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' New data to print received from Adyen Device
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_objAdyenRequest_OnPrintData(ByVal sender As Object, ByRef e As cAdyenRequests.PrintEventArgs) Handles m_objAdyenRequest.OnPrintData
        ' The transaction result, merchant receipt and any other receipt type are handled
        ' differently; other types fall through with no action.
        If e.m_eReceiptType = cAdyenRequests.enumReceiptType.eTransactionResult Then

            HandleAdyenConnectResult(e.m_objRes)

        ElseIf e.m_eReceiptType = cAdyenRequests.enumReceiptType.eMerchant Then
            If m_objDevice.PromptForEFTMerchantReceipt Then
                ' When prompting is enabled, the merchant copy waits for the operator's button
                ' press instead of printing immediately.
                SafeShowPrintMerchantReceipt("Adyen", eEnumButtonAction.ePrintMerchantReceipt)
            Else
                ' Without a prompt, printing is started straight away, passing both the customer
                ' and merchant receipt types.
                PrintAdyenConnectData(e.m_objRes, cAdyenRequests.enumReceiptType.eCustomer, cAdyenRequests.enumReceiptType.eMerchant)
            End If

        End If
    End Sub


#Region "Global Pay"

    ''' <summary>
    ''' The status text is always shown; the abort button appears only when the session asks for it
    ''' and the device allows cancelling, otherwise buttons are cleared.
    ''' </summary>
    Private Sub m_objGlobalPay_OnBroadCastPacketEvent(ByVal sender As Object, ByVal args As cIngenicoHosp.cSession.StatusArgs)
        SafeUpdateLabel("GlobalPay", args.StatusMessage)

        If args.ShowCancel Then
            If m_objDevice.DisableCancelTransaction = False Then
                SafeShowAbortButton()
            Else
                SafeClearOciusButtons()
            End If
        Else
            SafeClearOciusButtons()
        End If
    End Sub

    Private Sub m_objGlobalPay_OnTimeOut(ByVal sender As Object, ByVal args As cIngenicoHosp.cSession.TimeOutArgs)
        ' The current title and prompt are saved because the question overwrites what is shown,
        ' and are restored once it is answered.
        Dim szTitle As String = Title
        Dim szPrompt As String = Prompt

        ' The first button, "Wait", is the default over a 20 second prompt.
        Dim eReply As eButtonSelected = ShowButtonPrompt("GlobalPay", "No Response Keep Waiting ?", 20, eButtonSelected.eButton1, New String() {"Wait", "Abort"})

        ' Only the second button ("Abort") sets Aborted; any other reply leaves it unchanged, so
        ' the session keeps waiting.
        If eReply = eButtonSelected.eButton2 Then
            args.Aborted = True
        End If

        Title = szTitle
        Prompt = szPrompt
    End Sub

    Private Sub m_objGlobalPay_OnPrint(ByVal sender As Object, ByVal args As cIngenicoHosp.cSession.PrintArgs)
        Dim bPrint As Boolean

        ' A print event without lines produces no document.
        If args.m_arrLines Is Nothing Then
            bPrint = False
        Else
            bPrint = True

            Select Case args.m_szPrintType

                Case "MERCHANT"
                    'no option yet
                Case ("CUSTOMER")
                    'no option yet
            End Select

            If bPrint Then
                Dim objDoc As cPrintDocument = New cPrintDocument

                Dim objLine As cPrintDocLine

                objDoc.DocDesc = "GlobalPay EFT Receipt"
                objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                objDoc.SendLogo = False

                For Each objMsg As cIngenicoHosp.cSession.cPrintLine In args.m_arrLines
                    objLine = New cPrintDocLine
                    ' Every line is printed left-justified using the session's double width,
                    ' double height and bold flags.
                    objLine.AddLine(objMsg.m_szText, cPrintDocLine.enumJustify.eLeft, objMsg.m_bDblWidth, objMsg.m_bDblHeight, objMsg.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objDoc.AddLine = objLine
                Next


                ' Printing runs on a separate thread to the receipt printer configured for this
                ' ECR, without a logo.
                objDoc.PrintOnThread(m_szAppPath, gblOptions.cThisECR)
            End If

        End If

    End Sub

    Private Sub m_objGlobalPay_OnQuestion(ByVal sender As Object, ByVal args As cIngenicoHosp.cSession.QuestionArgs)
        ' Title and prompt are saved and restored around the question, as in the timeout handler.
        Dim szTitle As String = Title
        Dim szPrompt As String = Prompt

        Select Case args.m_ePromptType
            Case cIngenicoHosp.cSession.QuestionArgs.ePromptType.eDialog
                ' The button captions are copied into an array sized to the button count, for
                ' example three captions fill indexes 0 to 2.
                Dim arrS(args.m_arrButtons.Count - 1) As String
                Dim i As Integer
                For Each s As String In args.m_arrButtons
                    arrS(i) = s
                    i += 1
                Next
                args.m_eResponseBtn = ShowButtonPrompt(args.m_szTitle, args.m_szPrompt, args.m_iTimeOut, args.m_eDefaultBtn, arrS)

            Case cIngenicoHosp.cSession.QuestionArgs.ePromptType.eNumericKeyPad
                Dim objRes As KeyPadDialogResult

                ' Shows the numeric keypad and returns the keypad result object with the entry and
                ' cancel flag.
                objRes = ShowKeyPadPrompt(args.m_iDp, args.m_iMaxEntryLength, args.m_iMaxValue, args.m_szTitle, args.m_iTimeOut)

                args.m_bCancel = objRes.m_bCancel
                ' A response value is set only when the entry was not cancelled; a cancelled entry
                ' leaves m_dResponseVal untouched.
                If Not objRes.m_bCancel Then args.m_dResponseVal = cUtilities.StringToDecimal(objRes.m_szVal)
        End Select


        Title = szTitle
        Prompt = szPrompt

    End Sub


    Private Sub m_objGlobalPay_OnTransactionResultEvent(ByVal sender As Object, ByVal args As cIngenicoHosp.cSession.PacketArgs)
        ' Error results, a missing payment list and any count other than exactly one payment all
        ' record an error, log it and show a 20 second OK button without closing the form.
        If args.IsError Then
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = args.Message

            SafeUpdateLabel(cUsrTxt.Txt("GlobalPay Error"), m_objResult.ErrorText)
            SafeShowOKButton(20)

            Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)

        Else
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
            m_objResult.ErrorText = "OK"

            If (args.m_arrPayments Is Nothing) = False Then
                If (args.m_arrPayments.Length = 1) Then
                    Dim objPayment As cIngenicoHosp.cSession.PaymentResult = args.m_arrPayments(0)

                    m_objResult.AuthCode = objPayment.m_szAuthCode
                    ' Decimal amounts from the session are converted to Double for the result
                    ' object.
                    m_objResult.m_dValue = Convert.ToDouble(objPayment.m_dAuthValue)
                    m_objResult.TransRef = objPayment.m_szTransRef
                    m_objResult.m_dGratuityTotal = Convert.ToDouble(objPayment.m_dGratuity)
                    m_objResult.m_dCashBackTotal = Convert.ToDouble(args.m_dCashBackTotal)
                    m_objResult.CardType = objPayment.m_szCardType
                    m_objResult.MaskedCardNo = objPayment.m_szMaskedCardNo
                    m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                    m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                    m_objResult.EFTType = m_eEFTType    ' store the type of EFT used.

                    ' Refunds negate value, cash back and gratuity, so an auth value of 12.50 is
                    ' stored as -12.50.
                    If args.m_bIsRefund Then ' if amaorg transaction is -ve then so is the sale.
                        m_objResult.m_dValue *= -1
                        m_objResult.m_dCashBackTotal *= -1
                        m_objResult.m_dGratuityTotal *= -1
                    End If

                    Log(m_szAppPath, m_objResult.m_eLogID, " GlobalPay Payment OK CardType = " & objPayment.m_szCardType & " Value = " & m_objResult.m_dValue)

                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Transaction Complete") & ": " & FormatVal(m_objResult.m_dValue))

                    ' Only this path closes the form with DialogResult.OK.
                    CloseForm(DialogResult.OK)

                Else
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = "No Payments Received"

                    SafeUpdateLabel(cUsrTxt.Txt("GlobalPay Error"), m_objResult.ErrorText)
                    SafeShowOKButton(20)

                    Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)
                End If

            Else
                ' A Nothing payment list is reported as "Aborted".
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = "Aborted"

                SafeUpdateLabel(cUsrTxt.Txt("GlobalPay Error"), m_objResult.ErrorText)
                SafeShowOKButton(20)

                Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)

            End If
        End If
    End Sub


#End Region

#Region "AdyenConnect"


    Private Sub m_objAdyenNotifications_onClose(sender As Object, e As cWebSocket.WebSocketErrorArgs) Handles m_objAdyenNotifications.onClose
        ' Yields the current time slice and takes no other action on close.
        Thread.Sleep(0)
    End Sub

    Private Sub m_objAdyenNotifications_onOpen(sender As Object, e As cWebSocket.WebSocketErrorArgs) Handles m_objAdyenNotifications.onOpen
        Thread.Sleep(0)
    End Sub

#End Region


#Region "Guest Pay"


    ''' <summary>
    ''' A request error, a "success" status (compared case-insensitively) and any other status are
    ''' the three outcomes; only success closes the form.
    ''' </summary>
    Private Sub m_objGuestPay_OnTransactionComplete(sender As Object, ByRef e As cGuestPayRequests.GetTransactionDetailsResult) Handles m_objGuestPay.OnTransactionComplete
        If e.m_bError Then
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = e.m_szError

            SafeUpdateLabel(cUsrTxt.Txt("GuestPay Error"), m_objResult.ErrorText)
            SafeShowOKButton(20)

            Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)

        ElseIf e.m_objGuestPayTransactionDetails.Status.ToLower() = "success" Then
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
            m_objResult.ErrorText = "OK"

            m_objResult.AuthCode = e.m_objGuestPayTransactionDetails.AuthCode
            m_objResult.m_dValue = e.m_objGuestPayTransactionDetails.FinalAmount
            m_objResult.TransRef = e.m_objGuestPayTransactionDetails.TransactionId
            ' Gratuity and cash back are always zero here, so the refund negation leaves them at
            ' zero.
            m_objResult.m_dGratuityTotal = 0.0
            m_objResult.m_dCashBackTotal = 0.0

            m_objResult.CardType = e.m_objGuestPayTransactionDetails.CardType
            m_objResult.MaskedCardNo = String.Empty
            m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
            m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
            m_objResult.EFTType = m_eEFTType    ' store the type of EFT used.

            If e.m_bIsRefund Then ' if amaorg transaction is -ve then so is the sale.
                ' Refunds use Amount rather than FinalAmount before negating, so a refund of 20.00
                ' is stored as -20.00.
                m_objResult.m_dValue = e.m_objGuestPayTransactionDetails.Amount
                m_objResult.m_dValue *= -1
                m_objResult.m_dCashBackTotal *= -1
                m_objResult.m_dGratuityTotal *= -1
            End If

            Log(m_szAppPath, m_objResult.m_eLogID, " GuestPay Payment OK CardType = " & m_objResult.CardType & " Value = " & m_objResult.m_dValue)

            SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Transaction Complete") & ": " & FormatVal(m_objResult.m_dValue))

            CloseForm(DialogResult.OK)

        Else
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            ' An ErrorCode of "unknown" is left out, so the message shows only the ResultCode;
            ' otherwise both appear on separate lines.
            If e.m_objGuestPayTransactionDetails.ErrorCode.ToLower() <> "unknown" Then
                m_objResult.ErrorText = e.m_objGuestPayTransactionDetails.ResultCode & vbNewLine & e.m_objGuestPayTransactionDetails.ErrorCode
            Else
                m_objResult.ErrorText = e.m_objGuestPayTransactionDetails.ResultCode
            End If

            Log(m_szAppPath, m_objResult.m_eLogID, " GuestPay Payment Error CardType = " & m_objResult.ErrorText)

            SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
            SafeShowOKButton(20)

        End If
    End Sub
#End Region

#Region "Payment Sense Cloud"
    Private Sub m_objGuestPay_OnStatus(ByVal sender As Object, ByRef e As cGuestPayRequests.StatusEventArgs) Handles m_objGuestPay.OnStatus
        ' Shows the message with the stage on the following line under the event's title.
        SafeUpdateLabel(e.Title, e.Message & vbNewLine & e.Stage)
    End Sub

    Private Sub m_objPaySenseConnectRequest_OnUserMessage(ByVal sender As Object, ByVal e As cPaymentSenseRequests.StatusEventArgs) Handles m_objPaySenseConnectRequest.OnUserMessage
        Dim arr As New List(Of ButtonTextAction)
        ' A single OK button tagged eUserMessageOK is offered for the user message.
        arr.Add(New ButtonTextAction("OK", eEnumButtonAction.eUserMessageOK))

        SafeShowDialogButton(e.m_szTitle, e.m_szMessage, 0, arr)
    End Sub

    Private Sub m_objPaySenseConnectRequest_OnSignature(ByVal sender As Object, ByVal e As cPaymentSenseRequests.StatusEventArgs) Handles m_objPaySenseConnectRequest.OnSignature
        ' Shows the signature confirmation button titled "Paymentsense Cloud" with a timeout of
        ' 65.
        SafeShowSignatureButton("Paymentsense Cloud", 65)
    End Sub

#End Region

#Region "KeyPad"
    Private Sub KeyPadControl1_OnButtonEnter(sender As Object, e As Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ' With no pending prompt the press is ignored; otherwise the entered value completes it
        ' and releases the waiting thread.
        If m_objKeyPadResult Is Nothing = False Then m_objKeyPadResult.Complete(KeyPadControl1.Value, False)

    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(sender As Object, e As Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ' The current value is passed even on cancel, but the cancel flag tells the waiter to
        ' disregard it.
        If m_objKeyPadResult Is Nothing = False Then m_objKeyPadResult.Complete(KeyPadControl1.Value, True)

    End Sub
#End Region

#Region "DoJo Api"

    Private Sub m_objDojoApiRequest_OnUpdateStatus(ByVal sender As System.Object, ByVal e As cDojoApiRequests.StatusEventArgs) Handles m_objDojoApiRequest.OnUpdateStatus
        ' The raw message is formatted for display, while the unformatted text drives the button
        ' choice below.
        Dim szMsg = cDojoApiRequests.FormatMessage(e.m_szMessage)

        SafeUpdateLabel(e.m_szTitle, szMsg)

        ' The match is case-insensitive; messages not listed leave the buttons as they are.
        Select Case e.m_szMessage.ToLower()
            Case "connecting"
                SafeClearOciusButtons()

            Case "enterpin"


                SafeClearOciusButtons()

            Case "removecard"

                SafeClearOciusButtons()

            Case "presentcard"
                ' Abort is offered only while waiting for the card to be presented or inserted,
                ' and only if the device allows cancelling.
                If Not m_objDevice.DisableCancelTransaction Then
                    SafeShowAbortButton()
                End If


            Case "insertcard"
                If Not m_objDevice.DisableCancelTransaction Then
                    SafeShowAbortButton()
                End If

        End Select

    End Sub


    Private Sub m_objDojoApiRequest_OnSignature(ByVal sender As Object, ByVal e As cDojoApiRequests.StatusEventArgs) Handles m_objDojoApiRequest.OnSignature
        ' Shows the signature confirmation button titled "DoJo" with a timeout of 65.
        SafeShowSignatureButton("DoJo", 65)
    End Sub

#End Region

#Region "PayScence Print Server"

    ''' <summary>
    ''' Bound through Handles but takes no action, so a disconnect leaves the form unchanged.
    ''' </summary>
    Private Sub m_objPayScencePrintServer_OnDisconnect(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs) Handles m_objPayScencePrintServer.OnDisconnect
    End Sub

#End Region


    ''' <summary>
    ''' Bound through Handles but takes no action, so received data leaves the form unchanged.
    ''' </summary>
    Private Sub m_objEFTConnectv3Transaction_OnRecieveData(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs) Handles m_objEFTConnectv3Transaction.OnRecieveData
    End Sub

End Class
End Namespace
