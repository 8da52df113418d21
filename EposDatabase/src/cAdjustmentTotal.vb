''' <summary>
''' One adjustment's share on a sale line: which adjustment (line key and adjustment number), the
''' value it took off (or added, for a service charge) and what the line was worth at the time.
''' </summary>
Public Class cAdjustmentTotal

    Public szKey As String = String.Empty
    Public lLineKey As Long
    Public lAdjustMentNo As Long
    Public lPluNo As Long
    Public lPriority As Long
    Public lReasonCode As Long
    Public lCanUpgradeTo As Long
    Public dValue As Double
    Public dValueAtTimeOfAdjustment As Double
    Public dPoints As Double
    Public iQty As Integer
    Public iUseItemQty As Integer
    Public bCorrected As Boolean
    Public bIgnoreTax As Boolean
    Public bServiceCharge As Boolean
    Public PluDiscLineGUID As String = String.Empty
    ' The voucher system of the adjustment line, so a line's discount can be told by system.
    Public iVoucherSystem As Integer

End Class
