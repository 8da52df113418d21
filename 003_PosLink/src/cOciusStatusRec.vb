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

    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class
