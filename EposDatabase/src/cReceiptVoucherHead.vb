''' <summary>The receipt vouchers (ReceiptVoucherHead table), by voucher number; their lines are cReceiptVoucherDetail's.</summary>
Public Class cReceiptVoucherHead
    Inherits cRecordset

    ''' <summary>
    ''' One shared cache of voucher records serves every instance. It is keyed by m_lVoucherNo and
    ''' filled through cReceiptVoucherHeadRec.InitFromDatabase on a new cReceiptVoucherHead.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cReceiptVoucherHeadRec)(Function() New cReceiptVoucherHead, Function(objRec) objRec.m_lVoucherNo,
                                                                                    Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("ReceiptVoucherHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramVoucherDesign, .Description = "Voucher Design", .SetupForm = "frmVoucherDesign", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        ' VoucherNo is the offset field, so one voucher's row can be picked on its own;
        ' cReceiptVoucherDetail uses the same field, so both tables are picked by one voucher
        ' number.
        m_szOffsetField = "VoucherNo"
    End Sub

    ''' <summary>
    ''' Clears the whole cache whatever objKey names, rather than dropping a single voucher.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ' The row of a voucher, to read or change.
    Public Overloads Function Find(ByVal lVoucherNo As Long) As Boolean
        ' Query leaves the matching row current. AndAlso Not EOF makes the result False both when
        ' the query fails and when no voucher has that number.
        Return Query("SELECT * FROM ReceiptVoucherHead WHERE VoucherNo = @p0", False, lVoucherNo) AndAlso Not EOF
    End Function

    ' The vouchers in use, by number.
    Public Function SortedCache() As SortedList
        ' A SortedList orders by key, so the enabled vouchers come out by voucher number; disabled
        ' ones are left out.
        Dim colRet As New SortedList
        For Each objEntry As DictionaryEntry In m_objCache.Items
            If CType(objEntry.Value, cReceiptVoucherHeadRec).m_bEnabled Then colRet.Add(objEntry.Key, objEntry.Value)
        Next
        Return colRet
    End Function

    Public Shared Sub initIssueTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        FillCombo(objCombo, GetType(cReceiptVoucherHeadRec.eVoucherIssueType))
    End Sub

    Public Shared Sub initVoucherTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        ' Lists the programming screen's names. Each equals a stored type (VoucherIssue is
        ' eVoucherDiscount, and so on), so the number saved is unchanged.
        For Each eType As cReceiptVoucherHeadRec.eVoucherType In {cReceiptVoucherHeadRec.eVoucherType.eVoucherNotSet, cReceiptVoucherHeadRec.eVoucherType.VoucherIssue,
                                                                  cReceiptVoucherHeadRec.eVoucherType.VoucherMedia, cReceiptVoucherHeadRec.eVoucherType.VoucherPLU}
            AddComboItem(objCombo.Items, EnumText(eType), CInt(eType))
        Next
    End Sub

    Public Shared Sub initTimeAllowedRulecombo(ByVal objCombo As CustomControl.ComboBoxEx)
        FillCombo(objCombo, GetType(cReceiptVoucherHeadRec.eTimesAllowedRule))
    End Sub

    Public Shared Sub initVoucherCodeTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        FillCombo(objCombo, GetType(cReceiptVoucherHeadRec.eVoucherCodeType))
    End Sub

    Public Shared Sub initVoucherMethodcombo(ByVal objCombo As CustomControl.ComboBoxEx)
        FillCombo(objCombo, GetType(cReceiptVoucherHeadRec.eVoucherMethod))
    End Sub

    Public Shared Sub initExpireTypecombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        ' ExpireDate is another name for ToDate (0), so the two values are added by hand, one
        ' entry each.
        AddComboItem(objCombo.Items, EnumText(cReceiptVoucherHeadRec.eExpireType.ToDate), CInt(cReceiptVoucherHeadRec.eExpireType.ToDate))
        AddComboItem(objCombo.Items, EnumText(cReceiptVoucherHeadRec.eExpireType.ByDays), CInt(cReceiptVoucherHeadRec.eExpireType.ByDays))
    End Sub

    ''' <summary>
    ''' Starts the combo with an empty first entry, then adds the enum's items.
    ''' </summary>
    Private Shared Sub FillCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal objEnum As Type)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, objEnum)
    End Sub

End Class
