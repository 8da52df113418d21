Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports PosLink.EngineEnums

''' <summary>
''' Result of a media or card payment step. Most strings start empty, but m_szVoucherCode and
''' m_szJournalText start as Nothing.
''' </summary>
Public Class cMediaCardResult
    Public m_szCardRedeemedOn As String = String.Empty
    Public m_eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem
    Public m_szVoucherCode As String
    Public m_eAdjustmentRewardType As cTransItem.enumAdjustmentRewardType
    ''' <summary>
    ''' Created with each instance, so it is never Nothing unless it is reassigned.
    ''' </summary>
    Public m_arrApplyItems As New ArrayList
    Public m_dtExpireDate As Date
    Public m_dtAuthDateTime As Date
    Public m_szEFTCurrencyCode As String = ""
    Public m_szCardIssueCode As String = ""    'Issue Code - Web/File Lookup Claimed Vouchers, Gift Cards, Loyalty Vouchers, basically linked to promotions
    Public m_szCardIssueCodeDesc As String = "" 'Description of Issue Code
    Public m_szCardType As String = ""    'Used for Vouchers and Gift Cards - specifies the type.
    Public m_dCardBalance As Double = 0 ' Balance of Card after payment
    Public m_iRetCode As eNumRetCode = eNumRetCode.ResultOK
    Public m_szText As String = String.Empty
    Public m_szMsgBoxTitleText As String = String.Empty ' Optional title
    Public m_dValue As Double = 0
    Public m_iOriginalLineNum As Long
    Public m_szGuestName As String = String.Empty
    Public m_iRoomExtraPrinter As Integer ' Extra Printer
    Public m_lSchemeNoUsed As Long
    Public m_bMakeFormFocus As Boolean
    Public m_lSwapMedia As Long = 0
    Public m_dForceExchangeRate As Double = 0
    Public m_szCardToken As String = String.Empty
    Public m_szCardNumberHash As String = String.Empty
    Public m_szGivexReplyData As String = String.Empty
    Public m_szStringData1 As String = String.Empty
    Public m_iPointsUsed As Integer
    Public m_dCashUsed As Double
    Public m_lCustomerNo As Long
    Public m_lTransID As Long
    Public m_szJournalText As String
    ' For Pepper
    Public m_szPepperLocationId As String = ""
    Public m_objEFTDeviceUsed As cEFTDeviceRec ' This is needed to build a reconcilation label for journaling when cashing out EFTPOS
    Public m_szTransRef As String = String.Empty ' So we can add the transaction reference to the transaction journal for Loke transactions
    Public m_szReference As String = String.Empty
    Public m_szLinkedReference As String = String.Empty
    Public m_szEmailAddress As String = String.Empty
    Public m_bMerchantPrinted As Boolean ' If true don't print merchant slip (Or force popup in fastcash mode)
    Public m_bCustomerPrinted As Boolean  ' If true don't print customer slip (Or force popup in fastcash mode)
    Public m_eEFTType As cEFTDevices.eEFTSystem ' From cEFTDevices class (since ECRRecord.TerminalSystem returns 0)
    Public m_iEmployeePoints As Integer
    Public m_eReaderType As cKeyboardWedge.ReaderTypes
    Public m_szAuthCode As String = String.Empty ' Optional authorisation code
    Public m_szPepperLineKey As String = String.Empty ' Optional reference to the generated pepper line 
    Public m_szPepperReference As String = String.Empty ' Optional reference to the generated pepper reference (held by the pos)
    ' Patch 4.1811 Added Extra Media
    Public m_arrEXMedias() As cExMedia
    Public m_lRoomsSiteIdOffset As Long 'blank if not rooms interfacxe

    Public Class cExMedia
        Public m_lMediaNo As Long
        Public m_objMediaRec As cMediaRec
        Public m_szDesc As String = String.Empty
        Public m_dVal As Decimal
    End Class

    ''' <summary>
    ''' Appends one extra media entry. The array grows by one element on each call, copying the
    ''' existing entries every time.
    ''' </summary>
    Public Sub AddExMedia(objMediaRec As cMediaRec, ByVal szDesc As String, ByVal dVal As Decimal, ByVal eMediaType As cMediaRec.eNumMediaTypes)
        Dim objEx As New cExMedia
        ' objMediaRec must not be Nothing, because its number is read directly.
        objEx.m_lMediaNo = objMediaRec.m_lMediaNo
        objEx.m_objMediaRec = DirectCast(objMediaRec.Clone, cMediaRec)
        objEx.m_objMediaRec.MediaType = eMediaType
        objEx.m_szDesc = szDesc
        objEx.m_dVal = dVal
        Dim iArray As Integer = 0

        ' Nothing means there is no extra media yet, and ReDim to index 0 then makes a one-element
        ' array. For example, with 2 entries Length is 2, so the new item lands at index 2.
        If m_arrEXMedias Is Nothing Then
            iArray = 0
        Else
            iArray = m_arrEXMedias.Length
        End If
        ReDim Preserve m_arrEXMedias(iArray)
        m_arrEXMedias(iArray) = objEx
    End Sub
End Class
