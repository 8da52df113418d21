''' <summary>What is posted to a room: the sale's details and its items, by posting code.</summary>
Partial Public Class cPostToRoomData

    ''' <summary>
    ''' One posted line as AddItem stores it; it only holds values and computes nothing itself.
    ''' </summary>
    Public Class cPostItem
        Public m_eLineType As cTransItem.eLineTypes
        Public m_szPostingCode As String
        Public m_szDescription As String
        Public m_dQuantity As Double
        Public m_dValue As Double
        Public m_dTax As Double
        Public m_bAddToTotal As Boolean
        Public m_dDiscount As Double
        Public m_dAddOnTax As Double
        Public m_dServiceCharge As Double
    End Class

    ''' <summary>The room the sale is posted to.</summary>
    Public ReadOnly m_szRoomNo As String

    ''' <summary>
    ''' A Nothing room number becomes an empty string, so m_szRoomNo is never Nothing; being
    ''' ReadOnly, it can be set only here.
    ''' </summary>
    Public Sub New(ByVal szRoomNo As String)
        m_szRoomNo = If(szRoomNo, String.Empty)
    End Sub

    Public Property SiteID As String
    Public Property AreaID As String
    Public m_dTipTotal As Double
    Public m_dDiscTotal As Double
    Public m_dCalcServiceCharge As Double
    ''' <summary>
    ''' The list is never replaced, only added to, and keeps its items in the order AddItem was
    ''' called.
    ''' </summary>
    Public ReadOnly m_arrItems As New List(Of cPostItem)

    ''' <summary>Takes the rooms interface's settings for the posting: its profit centre and time out.</summary>
    Public Sub Init(ByVal objRoomsInterface As cRoomSiteIdsDetailRec)
        ' These two fields are declared in the other part of this partial class; before Init runs
        ' they hold zero.
        m_iProfitCenter = objRoomsInterface.ProfitCentre
        m_iPosTimeout = objRoomsInterface.TimeOut
    End Sub

    ''' <summary>
    ''' Appends one item each call; it does not check for a posting code already in the list, so the
    ''' same code can appear in several items.
    ''' </summary>
    Public Sub AddItem(ByVal eLineType As cTransItem.eLineTypes, ByVal szPostingCode As String, ByVal szDescription As String, ByVal dQuantity As Double, ByVal dValue As Double, ByVal dTax As Double,
                       ByVal bAddToTotal As Boolean, ByVal objRoomsInterface As cRoomSiteIdsDetailRec, ByVal dDiscount As Double, ByVal dAddOnTax As Double, ByVal dServiceCharge As Double)
        m_arrItems.Add(New cPostItem With {.m_eLineType = eLineType, .m_szPostingCode = cUtilities.StringtoString(szPostingCode), .m_szDescription = cUtilities.StringtoString(szDescription),
            .m_dQuantity = dQuantity, .m_dValue = dValue, .m_dTax = dTax, .m_bAddToTotal = bAddToTotal, .m_dDiscount = dDiscount, .m_dAddOnTax = dAddOnTax, .m_dServiceCharge = dServiceCharge})
    End Sub

End Class
