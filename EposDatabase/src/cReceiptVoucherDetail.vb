''' <summary>
''' Recordset over the ReceiptVoucherDetail table that offers its rows as the linked Voucher Design
''' Lines program, picked per voucher by VoucherNo.
''' </summary>
Public Class cReceiptVoucherDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptVoucherDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramVoucherDesign, .Description = "Voucher Design Lines", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "VoucherNo"
    End Sub

End Class
