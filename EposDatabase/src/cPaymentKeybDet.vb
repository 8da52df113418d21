''' <summary>The keys of the payment keyboards (PaymentKeybDet table, the columns of KeyboardDet).</summary>
Public Class cPaymentKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("PaymentKeybDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPaymentsKeyboard, .Description = "Payment Keys", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "KeyboardNo"
    End Sub

End Class
