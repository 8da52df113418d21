''' <summary>
''' A running total: value and quantity, with the media offset and media type it is kept for.
''' </summary>
Public Class cTotals
    Public dValue As Double
    Public dQty As Double
    Public lOffset As Long
    Public eMediaType As cMediaRec.eNumMediaTypes
End Class
