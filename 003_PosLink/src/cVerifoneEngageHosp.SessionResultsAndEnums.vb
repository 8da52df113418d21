' Declares the result records, bill records, enums and delegates that the hospitality payment
' session passes around, plus the handler that reacts to status lines from the progress client.
' The two Decode methods split a comma-separated reply and keep only field 0 as a numeric code and
' field 17 as the message text. BillItemRec builds a list of BillRec entries, and each entry
' copies the parent's ID and file name as they stand when AddBill runs, so those properties must
' be set first. The status handler splits incoming data on carriage returns, decodes each
' non-empty record and resets the transaction timeout according to the reported status.
Imports System
Imports System.Threading
Imports EposDatabase

Partial Public Class cVerifoneEngageHosp

    Partial Class cSession

        ''' <summary>
        ''' Decode sets only Code and Message; IsError is left for the caller to set.
        ''' </summary>
        Public Class LogonResult
            Public Message As String = String.Empty
            Public IsError As Boolean
            Public Code As Integer

            ''' <summary>
            ''' Every field other than index 0 and index 17 is ignored. A reply with fewer than 18
            ''' fields leaves Message unchanged, so a fresh instance keeps it empty; for example
            ''' "5,x,y" sets Code from "5" and nothing else.
            ''' </summary>
            Public Sub Decode(ByVal szData As String)
                Dim arrData() As String = szData.Split(CChar(","))

                For iIndex As Integer = 0 To arrData.Length - 1
                    Select Case iIndex
                        Case 0
                            Code = cUtilities.StringToInt(arrData(iIndex))
                        Case 17
                            Message = arrData(iIndex)
                    End Select
                Next
            End Sub

        End Class

        ''' <summary>
        ''' Uses the same reply layout and Decode logic as LogonResult: code in field 0, message in
        ''' field 17.
        ''' </summary>
        Public Class REQINFOResult
            Public Code As Integer
            Public Message As String = String.Empty
            Public IsError As Boolean

            Public Sub Decode(ByVal szData As String)
                Dim arrData() As String = szData.Split(CChar(","))

                For iIndex As Integer = 0 To arrData.Length - 1
                    Select Case iIndex
                        Case 0
                            Code = cUtilities.StringToInt(arrData(iIndex))
                        Case 17
                            Message = arrData(iIndex)
                    End Select
                Next
            End Sub

        End Class

        Public Class BillItemRec

            ''' <summary>
            ''' One payable bill within a track. AddBill fills in its fields from the parent
            ''' BillItemRec.
            ''' </summary>
            Public Class BillRec
                Public m_iTransPos As Integer
                Public m_dTotalToPay As Decimal
                Public m_lID As Long
                Public m_szFileName As String
                Public m_szDescription As String
                Public m_bRefund As Boolean

                ''' <summary>
                ''' Returns the amount still owed after the given payments. For example, a total of
                ''' 50.00 with 20.00 paid gives 30.00. No lower bound is applied, so overpayment
                ''' gives a negative result.
                ''' </summary>
                Public Function OutStanding(ByVal dPayments As Decimal) As Decimal
                    Return m_dTotalToPay - dPayments
                End Function

                ''' <summary>
                ''' The m_bRefund flag is the only input to the label.
                ''' </summary>
                Public ReadOnly Property SaleText() As String
                    Get
                        If m_bRefund = True Then
                            Return "Refund"
                        Else
                            Return "Sale"
                        End If
                    End Get
                End Property

                ''' <summary>
                ''' Combines the description with the total, which is converted to Double and passed
                ''' to cUtilities.FormatNumber with 2 as the second argument, inside brackets.
                ''' </summary>
                Public ReadOnly Property DisplayText() As String
                    Get
                        Return m_szDescription & " (" & cUtilities.FormatNumber(CDbl(m_dTotalToPay), 2) & ")"
                    End Get
                End Property

            End Class

            Private m_szFileName As String = String.Empty
            Private m_szTrackDescription As String = String.Empty
            Private m_lID As Long
            Private m_eTrackType As EposDatabase.cTransaction.eTrackType

            ''' <summary>
            ''' Holds BillRec objects in an untyped ArrayList, so readers must cast each item back
            ''' to BillRec. Entries are only added, by AddBill.
            ''' </summary>
            Public m_arrBills As New ArrayList

            Public Property TrackType() As EposDatabase.cTransaction.eTrackType
                Get
                    Return m_eTrackType
                End Get
                Set(ByVal Value As EposDatabase.cTransaction.eTrackType)
                    m_eTrackType = Value
                End Set
            End Property

            Public Property ID() As Long
                Get
                    Return m_lID
                End Get
                Set(ByVal Value As Long)
                    m_lID = Value
                End Set
            End Property

            Public Property TrackDescription() As String
                Get
                    Return m_szTrackDescription
                End Get
                Set(ByVal Value As String)
                    m_szTrackDescription = Value
                End Set
            End Property

            Public Property FileName() As String
                Get
                    Return m_szFileName
                End Get
                Set(ByVal Value As String)
                    m_szFileName = Value
                End Set
            End Property

            ''' <summary>
            ''' Creates a BillRec and appends it to m_arrBills. The bill takes its ID and file name
            ''' from this object at call time, so changing ID or FileName later does not update
            ''' bills that were already added.
            ''' </summary>
            Public Sub AddBill(ByVal iTransPos As Integer, ByVal dTotalToPay As Decimal, ByVal szTrackName As String, ByVal bRefund As Boolean)
                Dim objBill As New BillRec

                objBill.m_bRefund = bRefund
                objBill.m_iTransPos = iTransPos
                objBill.m_dTotalToPay = dTotalToPay
                objBill.m_lID = m_lID
                objBill.m_szFileName = m_szFileName
                ' A non-empty track name is used as the description as given.
                If szTrackName.Length > 0 Then
                    objBill.m_szDescription = szTrackName
                Else
                    ' With no track name, the description uses a 1-based position: iTransPos 0
                    ' gives "Bill 1", and iTransPos 2 gives "Bill 3".
                    objBill.m_szDescription = "Bill " & (iTransPos + 1)
                End If

                m_arrBills.Add(objBill)
            End Sub


        End Class

        ''' <summary>
        ''' m_objSelected is typed as Object, so the caller must cast it to whatever the list held.
        ''' m_bConnectError is a separate flag from m_bError.
        ''' </summary>
        Public Class DisplayListResult
            Public m_bIsCancel As Boolean
            Public m_objSelected As Object
            Public m_bError As Boolean
            Public m_szError As String = String.Empty
            Public m_bConnectError As Boolean

        End Class

        ''' <summary>
        ''' Holds the result of a text input. m_szValue has no initial value, unlike m_szError.
        ''' </summary>
        Public Class DisplayInputResult
            Public m_bIsCancel As Boolean
            Public m_szValue As String
            Public m_bError As Boolean
            Public m_szError As String = String.Empty
            Public m_bConnectError As Boolean
        End Class

        ''' <summary>
        ''' Holds the result of a decimal input. m_dValue defaults to zero, so check m_bIsCancel and
        ''' m_bError before using it.
        ''' </summary>
        Public Class DisplayInputDecimalResult
            Public m_bIsCancel As Boolean
            Public m_dValue As Decimal
            Public m_bError As Boolean
            Public m_szError As String = String.Empty
            Public m_bConnectError As Boolean
        End Class

        ''' <summary>
        ''' m_bLoggedon is a separate flag from m_bError and m_bCancel, so each one needs its own
        ''' check.
        ''' </summary>
        Public Class DoLogonResult
            Public m_bError As Boolean
            Public m_szError As String = String.Empty
            Public m_bCancel As Boolean
            Public m_bLoggedon As Boolean
        End Class

        ''' <summary>
        ''' m_objTrans defaults to Nothing, so it should only be read once m_bLocked or the error
        ''' text has been checked.
        ''' </summary>
        Public Class LockTransactionResult
            Public m_bLocked As Boolean
            Public m_objTrans As EposDatabase.cTransaction
            Public m_lID As Long
            Public m_szError As String = String.Empty
        End Class

        ''' <summary>
        ''' m_eResult uses eResultCode. In that enum eNone and eSuccess share the value 0, so the
        ''' two cannot be told apart.
        ''' </summary>
        Public Class ConfirmationResult
            Public m_bError As Boolean
            Public m_szError As String = String.Empty
            Public m_eResult As eResultCode
            Public m_bConnectError As Boolean

        End Class

        ''' <summary>
        ''' Values follow declaration order from 0: eNone is 0 and eManualEntry is 5.
        ''' </summary>
        Private Enum eGratuityOptions
            eNone
            e5Perc
            e10Perc
            e12HalfPerc
            e15Perc
            eManualEntry
        End Enum

        Private Enum ePayInFullOption
            eNone
            ePayInFull
            ePartPay
            eCancel
        End Enum

        ''' <summary>
        ''' Running money totals for a session. Total adds all four amounts: payments 20, gratuity
        ''' 2, cash back 0 and donation 1 give 23.
        ''' </summary>
        Private Class TotalsRec
            Public m_dPayments As Decimal
            Public m_dGratuity As Decimal
            Public m_dCashBack As Decimal
            Public m_dCharityDonation As Decimal

            ''' <summary>
            ''' Sets every amount back to zero, so Total returns 0 afterwards.
            ''' </summary>
            Public Sub Reset()
                m_dPayments = 0.0
                m_dGratuity = 0.0
                m_dCashBack = 0.0
                m_dCharityDonation = 0.0
            End Sub

            Public ReadOnly Property Total() As Decimal
                Get
                    Return (m_dPayments + m_dGratuity + m_dCashBack + m_dCharityDonation)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' One argument type shared by all five event delegates below. Each event fills in only the
        ''' fields it needs, and the rest keep their defaults (Nothing, empty string, False or 0).
        ''' </summary>
        Public Class PacketArgs
            Public m_objTransactionResult As cChipPinResult
            Public m_ePaymentType As cVerifoneEngageHosp.cSession.ePaymentTypeOptions
            Public m_objBillRec As cVerifoneEngageHosp.cSession.BillItemRec.BillRec
            Public m_szClientIP As String = String.Empty
            Public m_szReceiptText As String = String.Empty
            Public m_bSaleComplete As Boolean = False
            Public m_objTransaction As EposDatabase.cTransaction = Nothing
            Public m_objTrackRec As EposDatabase.cTrackMasterRec
            Public m_dSubTotal As Decimal
            Public m_bAfterContinue As Boolean
        End Class

        ''' <summary>
        ''' All five delegates have the same signature, so a single handler method can be attached
        ''' to any of them.
        ''' </summary>
        Public Delegate Sub OnPacketRecievedEventHandler(ByVal sender As Object, ByVal args As PacketArgs)
        Public Delegate Sub OnPrepareSubTotalEventHandler(ByVal sender As Object, ByVal args As PacketArgs)
        Public Delegate Sub OnSessionEndEventHandler(ByVal sender As Object, ByVal args As PacketArgs)
        Public Delegate Sub OnTransactionResultEventHandler(ByVal sender As Object, ByVal args As PacketArgs)
        Public Delegate Sub OnTransactionLockEventHandler(ByVal sender As Object, ByVal args As PacketArgs)

        Public Enum ePaymentTypeOptions
            eNone
            eCard
            eCash
        End Enum

        ''' <summary>
        ''' Members take the values 0 to 12 in declaration order.
        ''' </summary>
        Private Enum eStage
            eNone
            eLogonDevice
            eSelectTransaction
            eLockTransaction
            eTransactionPayPrompt
            eEnterPaymentAmount
            ePromptForGratuity
            eEnterGratuityValue
            eConfimBillAmount
            eSelectPaymentType
            eProcessTransaction
            eContinueTransaction
            eComplete
        End Enum

        ''' <summary>
        ''' eSuccess is explicitly 0, the same value as eNone, so a comparison against eSuccess also
        ''' matches eNone. eCancel, eYes and eNo take the values 1, 2 and 3.
        ''' </summary>
        Public Enum eResultCode
            eNone
            eCancel
            eYes
            eNo
            eSuccess = 0
        End Enum

        ''' <summary>
        ''' Each instance creates its own SaleToPOIResponse, so m_objResponseRec is not Nothing
        ''' unless it is replaced.
        ''' </summary>
        Public Class NpasResponse
            Public m_bError As Boolean
            Public m_bConnectError As Boolean
            Public m_szError As String = String.Empty
            Public m_objResponseRec As New cVerifoneEngageHosp.SaleToPOIResponse
        End Class

        ''' <summary>
        ''' Runs for each status packet from the progress client. It reports back only through
        ''' SetTransTimeout and the two receipt-printed flags.
        ''' </summary>
        Private Sub m_objProgressClient_onStatusDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs) Handles m_objProgressClient.onStatusDataRecieved
            Dim arrRecs As String()

            ' Sleep(0) gives up the rest of the current time slice to other ready threads before
            ' the packet is processed.
            Call Threading.Thread.Sleep(0)

            ' One packet can hold several records separated by carriage returns. Empty pieces,
            ' such as the one after a trailing carriage return, are skipped below.
            arrRecs = e.Data.Split(CChar(vbCr))
            For Each szRec As String In arrRecs
                If szRec Is Nothing OrElse szRec.Length = 0 Then
                Else
                    cLog.Log(m_szAppPath, m_eLogID, "ProgressClient Status: " & szRec)

                    Dim objOciusStatus As New cOciusStatusRec

                    objOciusStatus.DecodeReply(szRec)

                    ' Records that the decoder marks as not handled are only logged, and the
                    ' timeout stays as it is.
                    If objOciusStatus.HandleMessage = True Then

                        ' The value passed to SetTransTimeout depends on the status: 120 for card
                        ' inserted, card removal prompts and PIN entry, 220 for card presented and
                        ' auth result received, 60 for authorising and the decision prompts, and
                        ' 30 for the short steps.
                        Select Case objOciusStatus.StatusID
                            Case cOciusStatusRec.eStatusIDs.eOutOfPaperConfirmationRequired
                                Call SetTransTimeout(60)
                            Case cOciusStatusRec.eStatusIDs.eAuthorisingTxn
                                Call SetTransTimeout(60)
                            Case cOciusStatusRec.eStatusIDs.eRegisterForAccountOnFileDecision
                                Call SetTransTimeout(60)
                            Case cOciusStatusRec.eStatusIDs.eGratuityBeingEntered
                                Call SetTransTimeout(60)
                            Case cOciusStatusRec.eStatusIDs.eCardInserted
                                Call SetTransTimeout(120)
                            Case cOciusStatusRec.eStatusIDs.eCardRemoved
                                Call SetTransTimeout(30)
                            Case cOciusStatusRec.eStatusIDs.eRemoveCard
                                Call SetTransTimeout(120)
                            Case cOciusStatusRec.eStatusIDs.ePinEntry
                                Call SetTransTimeout(120)
                            Case cOciusStatusRec.eStatusIDs.eAuthResultReceived
                                Call SetTransTimeout(220)
                            Case cOciusStatusRec.eStatusIDs.eCardPresented
                                Call SetTransTimeout(220)
                            ' Receipt statuses only set their flag and leave the timeout
                            ' unchanged.
                            Case cOciusStatusRec.eStatusIDs.ePrintingCustomerReceipt
                                m_bCustomerReceiptPrinted = True
                            Case cOciusStatusRec.eStatusIDs.ePrintingMerchantReceipt
                                m_bMerchantReceiptPrinted = True
                            Case cOciusStatusRec.eStatusIDs.eStartingTransaction
                                Call SetTransTimeout(30)
                            Case cOciusStatusRec.eStatusIDs.ePresentCard
                                Call SetTransTimeout(30)
                            Case cOciusStatusRec.eStatusIDs.ePINEntered
                                Call SetTransTimeout(30)
                            Case cOciusStatusRec.eStatusIDs.eSwipeCard
                                Call SetTransTimeout(30)
                            Case cOciusStatusRec.eStatusIDs.eCardAppSelection
                                Call SetTransTimeout(30)
                            Case cOciusStatusRec.eStatusIDs.eCardNotAccepted
                                Call SetTransTimeout(30)
                            Case cOciusStatusRec.eStatusIDs.eCardSwiped
                                Call SetTransTimeout(30)

                            ' These four statuses match empty cases, so they are neither logged
                            ' nor change the timeout.
                            Case cOciusStatusRec.eStatusIDs.eInputCapture
                            Case cOciusStatusRec.eStatusIDs.eDisplayCapture
                            Case cOciusStatusRec.eStatusIDs.eReady
                            Case cOciusStatusRec.eStatusIDs.eLoginRequired
                            ' Any other status is logged with its numeric ID and resets the
                            ' timeout to 30.
                            Case Else
                                cLog.Log(m_szAppPath, m_eLogID, "ProgressClient Not Handling This StatusID: " & CInt(objOciusStatus.StatusID))
                                Call SetTransTimeout(30)

                        End Select
                    Else
                        cLog.Log(m_szAppPath, m_eLogID, "ProgressClient Not Handling This Message")
                    End If

                End If
            Next
        End Sub


    End Class

#Region " Enums "

    ''' <summary>
    ''' Values follow declaration order, so eNone is 0, the default for an unset field.
    ''' </summary>
    Public Enum eInputCommand
        eNone
        eGetAnyKey
        eGetConfirmation
        eSiteManager
        eTextString
        eDigitString
        eDecimalString
        eGetFunctionKey
        eGetMenuEntry
        ePassword

    End Enum

    Public Enum eOutputFormat

        eNone
        eText
        eMenuEntry

    End Enum

    ''' <summary>
    ''' NotSet is 0, so a colour field that is never assigned reads as NotSet.
    ''' </summary>
    Public Enum eColour
        NotSet
        White
        Black
        Red
        Green
        Blue
        Yellow
        Magenta
        Cyan
    End Enum

    Public Enum eAlignment
        Left
        Right
        Centred
        Justified
    End Enum

    ''' <summary>
    ''' SingleHeight is 0 and is the default value.
    ''' </summary>
    Public Enum eCharacterHeight
        SingleHeight
        DoubleHeight
        HalfHeight
    End Enum

    Public Enum eCharacterWidth
        SingleWidth
        DoubleWidth
    End Enum

    ''' <summary>
    ''' Each member is a single value, not a flag, so styles cannot be combined through this enum.
    ''' </summary>
    Public Enum eCharacterStyle
        Normal
        Bold
        Italic
        Underline
    End Enum


#End Region


End Class
