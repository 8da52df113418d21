''' <summary>
''' A table cashed off, as a sales file line of type RPT_CASH_OFF_TABLE carries it: fields separated by
''' Chr(31), field 0 the type, then TransGUID, TableNo, Covers, TimeOn, TimeOff, TotalSale, TotalMins,
''' ClerkCreated, ClerkCashedOff, EcrCashedOff, BillNo, ItemCount and TrackDesc (times as
''' "yyyy-MM-dd HH:mm:ss").
''' </summary>
Public Class cCashOffTablesRec

    Private Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

    Public Property TransGUID As String = String.Empty
    Public Property TableNo As Long
    Public Property Covers As Integer
    Public Property TimeOn As Date
    Public Property TimeOff As Date
    Public Property TotalSale As Double
    Public Property TotalMins As Long
    Public Property ClerkCreated As Long
    Public Property ClerkCashedOff As Long
    Public Property EcrCashedOff As Integer
    Public Property BillNo As Long
    Public Property ItemCount As Long
    Public Property TrackDesc As String = String.Empty

    Private Shared Function Field(ByVal arrFields() As String, ByVal iIndex As Integer) As String
        If arrFields Is Nothing OrElse iIndex >= arrFields.Length Then Return String.Empty
        Return arrFields(iIndex)
    End Function

    Private Shared Function DateField(ByVal szValue As String) As Date
        Dim dtValue As Date
        Date.TryParseExact(szValue, DATE_FORMAT, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue)
        Return dtValue
    End Function

    Public Sub InitFromReportTotalsString(ByVal arrFields() As String)
        TransGUID = Field(arrFields, 1)
        TableNo = CLng(Val(Field(arrFields, 2)))
        Covers = CInt(Val(Field(arrFields, 3)))
        TimeOn = DateField(Field(arrFields, 4))
        TimeOff = DateField(Field(arrFields, 5))
        TotalSale = Val(Field(arrFields, 6))
        TotalMins = CLng(Val(Field(arrFields, 7)))
        ClerkCreated = CLng(Val(Field(arrFields, 8)))
        ClerkCashedOff = CLng(Val(Field(arrFields, 9)))
        EcrCashedOff = CInt(Val(Field(arrFields, 10)))
        BillNo = CLng(Val(Field(arrFields, 11)))
        ItemCount = CLng(Val(Field(arrFields, 12)))
        TrackDesc = Field(arrFields, 13)
    End Sub

    ''' <summary>The record for the back office: its fields from TransGUID on, each ended by Chr(31).</summary>
    Public ReadOnly Property BackOfficeReplyString() As String
        Get
            Dim arrValues() As Object = {TransGUID, TableNo, Covers, TimeOn.ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture),
                TimeOff.ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture), TotalSale.ToString(Globalization.CultureInfo.InvariantCulture),
                TotalMins, ClerkCreated, ClerkCashedOff, EcrCashedOff, BillNo, ItemCount, TrackDesc}
            Return String.Concat(arrValues.Select(Function(objValue) CStr(objValue) & Chr(31)))
        End Get
    End Property

End Class
