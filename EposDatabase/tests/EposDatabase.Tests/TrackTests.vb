''' <summary>Tracks: a stored sale read back from its file, and its row found by kind and number.</summary>
Public Class TrackTests
    Inherits TestDatabase

    ' Table 12 stored to its track file reads back as the same track, with its lines, total and taxes.
    <Fact>
    Public Sub StoredSaleReadsBackWithItsLinesTotalAndTaxes()
        Row(New cTaxRates, "TaxNo", 11, "Description", "VAT", "TaxRate", 20)
        Row(New cPlu, "PLUNo", 211, "Description", "Steak", "TaxCode", 11)
        Dim objTrans As New cTransaction(cTransaction.eTrackType.Table, 12, 1, 1, False, 0, False, 0)
        Sell(objTrans, New cECRRec With {.EcrNo = 1}, 211, 6, 2)
        Dim szFile As String = objTrans.TrackFileName(Folder)
        Assert.True(objTrans.Serialize(szFile) > 0)

        Dim objRead As cTransaction = cTransaction.Deserialize(szFile)

        Assert.True(objRead.IsTrack(cTransaction.eTrackType.Table, 12))
        Assert.Equal(1, objRead.ItemsCount(False))
        Assert.Equal(12D, objRead.TotalToPay)
        Assert.Equal(2.0, Math.Round(objRead.TaxTotal(False).TotalTax, 2))
    End Sub

    ' A track's row is found by its kind and number among live tracks of its kind (training or not).
    <Fact>
    Public Sub TrackRowFoundByKindAndNumber()
        Row(New cTrackingMaster, "TrackFileName", "T14", "TrackType", CInt(cTransaction.eTrackType.Table), "Offset", 14, "Training", False, "IsBackup", False)
        Dim objRs As New cTrackingMaster

        Assert.True(objRs.FindTrack(False, 0, cTransaction.eTrackType.Table, 14).m_bFound)
        Assert.Equal("T14", objRs.StringValue("TrackFileName"))
        Assert.False(objRs.FindTrack(False, 0, cTransaction.eTrackType.Tab, 14).m_bFound)
        Assert.False(objRs.FindTrack(False, 0, cTransaction.eTrackType.Table, 14, bTraining:=True).m_bFound)
    End Sub

End Class
