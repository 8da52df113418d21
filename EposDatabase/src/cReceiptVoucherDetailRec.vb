''' <summary>A printed line of a receipt voucher (a row of ReceiptVoucherDetail): its text and how it is printed.</summary>
Public Class cReceiptVoucherDetailRec

    Public m_bBold As Boolean
    Public m_bDblHeight As Boolean
    Public m_bDblWidth As Boolean
    Public m_bUnderLine As Boolean
    Public m_eJustification As StringAlignment

    ''' <summary>
    ''' The text printed on the line, read from ReceiptText; it is empty rather than Nothing until
    ''' InitFromDatabase runs.
    ''' </summary>
    Public Property TextLine As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        TextLine = objRs.StringValue("ReceiptText")
        m_bDblHeight = objRs.BoolValue("IsDoubleHeight")
        m_bDblWidth = objRs.BoolValue("IsDoubleWidth")
        m_bBold = objRs.BoolValue("IsBold")
        m_bUnderLine = objRs.BoolValue("IsUnderLine")
        ' The stored number is cast straight to StringAlignment (0 Near, 1 Center, 2 Far); a
        ' number outside these is kept as it is, and JustifyString then shows it as Left.
        m_eJustification = CType(objRs.IntValue("Justification"), StringAlignment)
    End Sub

    ' The line's settings in words, as the design list shows them.
    Public ReadOnly Property BoldString As String
        Get
            Return YesNo(m_bBold)
        End Get
    End Property

    Public ReadOnly Property DoubleHeightString As String
        Get
            Return YesNo(m_bDblHeight)
        End Get
    End Property

    Public ReadOnly Property DoubleWidthString As String
        Get
            Return YesNo(m_bDblWidth)
        End Get
    End Property

    Public ReadOnly Property UnderLineString As String
        Get
            Return YesNo(m_bUnderLine)
        End Get
    End Property

    Public ReadOnly Property JustifyString As String
        Get
            ' Center reads as Centre and Far as Right; any other value, Near included, falls to
            ' Left.
            Select Case m_eJustification
                Case StringAlignment.Center : Return cUsrTxt.Txt("Centre")
                Case StringAlignment.Far : Return cUsrTxt.Txt("Right")
                Case Else : Return cUsrTxt.Txt("Left")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The four flag properties share this, so each shows the same Yes or No wording through
    ''' cUsrTxt.Txt.
    ''' </summary>
    Private Shared Function YesNo(ByVal bValue As Boolean) As String
        Return cUsrTxt.Txt(If(bValue, "Yes", "No"))
    End Function

End Class
