''' <summary>
''' Card-payment terminal session over serial or TCP/IP: status, prompts, receipts to print and the
''' end of each transaction are raised as events.
''' </summary>
Public Class ceServiceEFT

    Public Enum eCommsType
        eSerial
        eTCPIP
    End Enum

    Public Enum eTransType
        eRefund
    End Enum

    Public Enum eEftPromptType
        eTransactionPrompt
    End Enum

    Public Enum eNumButtonType
        eNONE
        eListOK
        eListCancel
    End Enum

    Public Class EftEventArgs
        Inherits EventArgs
    End Class

    Public Class StatusEventArgs
        Inherits EventArgs
    End Class

    Public Class EftPrintArgs
        Inherits EventArgs

        Public Enum ePrintErrorStage
            eNone
            eShowingError
        End Enum
    End Class

    Public Class EftPromptArgs
        Inherits EventArgs

        Public Enum ePromptFormat
            eAny
            eNumeric
            eNumericDecimal
            eAlphanumeric
            eSelection
        End Enum

        Public Enum ePromptType
            eOK
            eCancel
            eBACK
            eOK_CANCEL
            eBACK_OK
            eBACK_CANCEL
            eOK_BACK_CANCEL
        End Enum

        Public Class PromptRec
        End Class
    End Class

    Public Class EndTransactionArgs
        Inherits EventArgs

        Public Enum eTransactionResultCode
            eSuccess
            eTransactionRefused
        End Enum

        Public Enum eReceiptType
            eCustomer
            eMerchant
            eSignatureForMerchant
        End Enum

        Public Enum eReaderType
            eICC
            eContactless
        End Enum
    End Class

    Public Class cTransactionResult
    End Class

    Public Class cReportResult
    End Class

    Public Class cTerminalInfoData
    End Class

    Public Event OnStatus(ByVal sender As Object, ByVal e As EftEventArgs)
    Public Event OnPrompt(ByVal sender As Object, ByVal e As EftPromptArgs)
    Public Event OnEndTransaction(ByVal sender As Object, ByVal e As EndTransactionArgs)
    Public Event OnTransactionError(ByVal sender As Object, ByVal e As EndTransactionArgs)
    Public Event OnPrint(ByVal sender As Object, ByVal e As EftPrintArgs)
    Public Event OnAskPrint(ByVal sender As Object, ByVal e As EftPrintArgs)
    Public Event PreviewPrint(ByVal sender As Object, ByVal e As EftPrintArgs)
    Public Event UpdateStatus(ByVal sender As Object, ByVal e As StatusEventArgs)

End Class
