''' <summary>
''' Dialog that adds or edits one text line of a receipt voucher design. OK keeps the line, Abort
''' (delete) removes it from the list.
''' </summary>
Partial Public Class frmChangeVoucherDetail
    Private m_objCurrentRec As EposDatabase.cReceiptVoucherDetailRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As EposDatabase.cReceiptVoucherDetailRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset

        ' A new record has not been stored yet, so there is nothing to delete.
        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If
    End Sub
End Class
