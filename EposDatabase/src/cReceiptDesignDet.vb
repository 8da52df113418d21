''' <summary>
''' Recordset of the ReceiptDesignDet template fields, registered as a linked, sendable item of the
''' receipt design program and offset by TemplateNo.
''' </summary>
Public Class cReceiptDesignDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptDesignDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramReceiptDesign, .Description = "Receipt Design Fields", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "TemplateNo"
    End Sub

End Class
