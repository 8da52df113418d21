Public Class cControl

    Public Enum ControlTypes
        BillNo
        cControlNextBillNumber
        cOrderNumber
        cOrderNumberCamefrom
        eAdyenTxSequence
        eBillingNumbers
        eBillNumbers
        eControlTillRoll
        eEFTSeqNo
        eFeedBackID
        eFiscalDocNo
        EFT_Refund7
        eNextFidelioPostingID
        eNextKioskOrderNo
        eNextKV
        enFidelioSequenceNo
        ePepperTxNo
        eTableWaitTime
        eTicket
        eTransactionId
        eWastage
        eWastageNumber
        KioskOrdersRef
        ManagerOrderNo
        NeonTransactionRefNo
        NetworkCommsID
        RoomPostingSequence
        SATN
        SeatingWebOrderNo
    End Enum

End Class
