''' <summary>
''' A status message from the card terminal's integration service: its status ID and the data that
''' came with it.
''' </summary>
Public Class cOciusStatusRec
    Implements ICloneable

    Public Enum eStatusIDs
        eAVSHouseNumberRequired
        eAVSPostCodeRequired
        eAuthResultReceived
        eAuthorisingTxn
        eCSCRequired
        eCancellingTransaction
        eCardAppSelection
        eCardDataRetrieval
        eCardInserted
        eCardNotAccepted
        eCardPresented
        eCardProcessing
        eCardRemoved
        eCardSchemeDoesNotAllowedKeyedTransaction
        eCardSwiped
        eChangeCard
        eConfirmAuthCode
        eConfirmingTxn
        eContactTxnRequired
        eContinueRequired
        eCustomerNotPresentOptionSelectionRequired
        eCustomerPresentNotPresentSelectionRequired
        eCustomerReceipt
        eCustomerReceiptRequired
        eDisplayCapture
        eDownloadComplete
        eDownloadingFile
        eExpiryDateRequired
        eFinalResultReceived
        eGratuityBeingEntered
        eGratuitySelectionRequired
        eInitialisingPED
        eInputCapture
        eInvalidAmount
        eInvalidCard
        eIssueNumberRequired
        eKeyInCardDetails
        eLicenceConfirm
        eLoginRequired
        eMerchantReceipt
        eMerchantReferenceRequired
        eMustInsertCard
        eOutOfPaperConfirmationRequired
        ePEDUnavailable
        ePINEntered
        ePerformingDownload
        ePinBlocked
        ePinEntry
        ePresentCard
        ePrintingCustomerReceipt
        ePrintingMerchantReceipt
        ePrintingReport
        eProcessingTxn
        eReady
        eRegisterForAccountOnFileDecision
        eRejectingTxn
        eRemoveCard
        eRequestingReport
        eRestartAfterSoftwareUpdate
        eRetryDownload
        eRiskManagementComplete
        eServerConnectionFailed
        eSignatureConfirmationRequired
        eStartDateRequired
        eStartingTransaction
        eSubmittingOfflineTxns
        eSwipeCard
        eTransactionCancelled
        eTransactionTypeNotAllowed
        eUnexpectedLogin
        eUnsafeDownload
        eUpdatingPED
        eVoiceReferral
        eWaitingForCashback
        eWaitingForDonation
        eWaitingForGratuity
        eWaitingForResult
        eXMLReportData
    End Enum

    Private m_eStatusID As eStatusIDs
    Private m_bHandleMessage As Boolean
    Private m_szStatus As String = String.Empty
    Private m_szParameterString As String = String.Empty
    Private m_arrParameters As String() = New String() {}
    Private m_eCurrentPrinterStatus As eStatusIDs = eStatusIDs.eReady

    ''' <summary>
    ''' Reads a progress message: comma fields holding the status text (matched to a status by its
    ''' words, so "PIN Entry" is ePinEntry) and, after it, the message's parameters. A message whose
    ''' status isn't known is kept as text with HandleMessage False.
    ''' </summary>
    Public Sub DecodeReply(ByVal szData As String)
        Dim arrFields() As String = EposDatabase.cUtilities.StringtoString(szData).Replace(ChrW(6), String.Empty).TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(","c)
        m_bHandleMessage = False
        m_szStatus = String.Empty
        m_szParameterString = String.Empty
        m_arrParameters = New String() {}
        For iField As Integer = 0 To arrFields.Length - 1
            Dim szKey As String = "e" & New String(arrFields(iField).Where(Function(c) Char.IsLetterOrDigit(c)).ToArray())
            Dim eID As eStatusIDs
            If szKey.Length > 1 AndAlso Not IsNumeric(arrFields(iField)) AndAlso [Enum].TryParse(szKey, True, eID) Then
                m_eStatusID = eID
                m_bHandleMessage = True
                m_szStatus = arrFields(iField)
                m_szParameterString = String.Join(",", arrFields, iField + 1, arrFields.Length - iField - 1)
                m_arrParameters = arrFields.Skip(iField + 1).ToArray()
                If eID = eStatusIDs.ePrintingMerchantReceipt OrElse eID = eStatusIDs.ePrintingCustomerReceipt Then m_eCurrentPrinterStatus = eID
                Exit Sub
            End If
        Next
        m_szStatus = String.Join(",", arrFields)
    End Sub

    Public ReadOnly Property StatusID As eStatusIDs
        Get
            Return m_eStatusID
        End Get
    End Property

    ''' <summary>The status as the service words it.</summary>
    Public ReadOnly Property Status As String
        Get
            Return m_szStatus
        End Get
    End Property

    ''' <summary>The message's status is one the till knows.</summary>
    Public ReadOnly Property HandleMessage As Boolean
        Get
            Return m_bHandleMessage
        End Get
    End Property

    ''' <summary>What came after the status (parameters, or a receipt's XML).</summary>
    Public ReadOnly Property ParameterString As String
        Get
            Return m_szParameterString
        End Get
    End Property

    ''' <summary>The message's parameters, one per comma field after the status.</summary>
    Public ReadOnly Property Parameters As String()
        Get
            Return m_arrParameters
        End Get
    End Property

    ''' <summary>Parameter iIndex (from 0), or an empty string past the end.</summary>
    Public Function GetParameter(ByVal iIndex As Integer) As String
        If iIndex < 0 OrElse iIndex >= m_arrParameters.Length Then Return String.Empty
        Return m_arrParameters(iIndex)
    End Function

    ''' <summary>
    ''' The receipt the terminal was last printing (merchant or customer) among the messages this
    ''' record has read; eReady before any.
    ''' </summary>
    Public ReadOnly Property CurrentPrinterStatus As eStatusIDs
        Get
            Return m_eCurrentPrinterStatus
        End Get
    End Property

    ''' <summary>
    ''' A parameter's value from "NAME=value" pairs (separated by commas, ";" or "|"), matched
    ''' whatever its case; empty when absent.
    ''' </summary>
    Public Function GetParameterByName(ByVal szName As String) As String
        For Each szPair As String In m_szParameterString.Split(New Char() {","c, ";"c, "|"c})
            Dim iEquals As Integer = szPair.IndexOf("="c)
            If iEquals > 0 AndAlso String.Equals(szPair.Substring(0, iEquals).Trim, szName, StringComparison.OrdinalIgnoreCase) Then
                Return szPair.Substring(iEquals + 1).Trim
            End If
        Next
        Return String.Empty
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class
