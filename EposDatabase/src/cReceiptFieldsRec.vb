''' <summary>A field the receipt designer offers: the kind of line it goes on, what it prints, how it is laid out and an example.</summary>
Public Class cReceiptFieldsRec

    Public m_szColWidth As String
    Public m_szDesc As String
    Public m_szExampleText As String
    Public m_eFieldType As CustomControl.ReceiptDesign.eFieldType
    Public m_eLineType As CustomControl.ReceiptDesign.eLineType
    Public m_eJustfiy As StringAlignment

End Class
