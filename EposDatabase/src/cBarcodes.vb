''' <summary>The barcodes of the PLUs: each row ties one barcode to one PLU number.</summary>
Public Class cBarcodes
    Inherits cRecordset

    Public Class cPriceFromBarCodeResult

        Public m_dPrice As Double

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cBarcodeRec)(Function() New cBarcodes, Function(objRec) objRec.m_szBarCode, Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    Public Sub New()
        MyBase.New("Barcodes")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Barcodes", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PLUNo"
    End Sub

    ''' <summary>Reads the barcodes again into the cache.</summary>
    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    ''' <summary>The barcode's record, or Nothing when no PLU carries it.</summary>
    Public Function FindCache(ByVal szBarCode As String) As cBarcodeRec
        Return m_objCache.Find(szBarCode)
    End Function

    ''' <summary>Deletes the bar code's row (by its ID, else by its text).</summary>
    Public Function DeleteBarCode(ByVal objRec As cBarcodeRec) As Boolean
        If objRec Is Nothing Then Return False
        m_objCache.Clear()
        If objRec.m_lID > 0 Then Return Query("DELETE FROM " & TableName & " WHERE ID=@p0", False, objRec.m_lID)
        Return Query("DELETE FROM " & TableName & " WHERE BarCode=@p0", False, objRec.m_szBarCode)
    End Function

    ''' <summary>Every barcode that starts with szBarCode.</summary>
    Public Function FindBarCodes(ByVal szBarCode As String) As ArrayList
        Dim arrRecs As New ArrayList
        For Each objRec As cBarcodeRec In m_objCache.Items.Values
            If objRec.m_szBarCode.StartsWith(szBarCode, StringComparison.OrdinalIgnoreCase) Then arrRecs.Add(objRec)
        Next
        Return arrRecs
    End Function

    ''' <summary>
    ''' The price or weight a barcode carries from iPosition (1 = first character) up to its check digit:
    ''' hundredths of a price, or thousandths of a weight.
    ''' </summary>
    Public Shared Function PriceFromBarCode(ByVal szAppPath As String, ByVal iPosition As Integer, ByVal szBarCode As String, ByVal lPluNo As Long, ByVal eType As cOptionsRec.eEmbeddedBarCodeType) As cPriceFromBarCodeResult
        Dim objResult As New cPriceFromBarCodeResult
        If iPosition < 1 OrElse szBarCode.Length <= iPosition Then Return objResult
        Dim szDigits As String = szBarCode.Substring(iPosition - 1, szBarCode.Length - iPosition)
        If Not IsNumeric(szDigits) Then
            cLog.Log(szAppPath, cLog.eLogType.eDebug, "Barcode " & szBarCode & " For Plu " & lPluNo & " Holds No Price At " & iPosition)
            Return objResult
        End If
        objResult.m_dPrice = CDbl(szDigits) / If(eType = cOptionsRec.eEmbeddedBarCodeType.Weight, 1000, 100)
        Return objResult
    End Function

End Class
